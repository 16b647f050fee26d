' Drives an Elgin printer through HprtPrinter.dll by P/Invoke and keeps the native printer handle
' in an instance field. AbrirPorta creates that handle for the model and opens the port. Every
' later method passes the same handle, so AbrirPorta must run first on the same instance, and
' Elgin_FecharPorta closes the port at the end. Unlike the Bematech and Daruma classes, the
' printing methods here are Subs that discard the native return codes; only AbrirPorta reports a
' status.
Imports System.Runtime.InteropServices

Namespace Integracoes.Impressoras
    Public Class ElginNF

        ''' <summary>
        ''' Each import names its exact export and uses Cdecl, which must match how the DLL exports
        ''' it or the stack is left unbalanced. Strings go out as wide text to the W-suffixed entry
        ''' points.
        ''' </summary>
        <DllImport("HprtPrinter.dll", EntryPoint:="PrtPrinterCreatorW", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function PrtPrinterCreatorW(ByRef handle As IntPtr, <[In], MarshalAs(UnmanagedType.LPTStr)> ByVal model As String) As Integer
        End Function
        <DllImport("HprtPrinter.dll", EntryPoint:="PrtPrinterDestroy", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function PrtPrinterDestroy(ByVal handle As IntPtr) As Integer
        End Function
        <DllImport("HprtPrinter.dll", EntryPoint:="PrtPortOpenW", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function PrtPortOpenW(ByVal handle As IntPtr, <[In], MarshalAs(UnmanagedType.LPTStr)> ByVal ioSettings As String) As Integer
        End Function
        <DllImport("HprtPrinter.dll", EntryPoint:="PrtPortClose", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function PrtPortClose(ByVal handle As IntPtr) As Integer
        End Function
        <DllImport("HprtPrinter.dll", EntryPoint:="PrtPrintBarCodeW", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function PrtPrintBarCodeW(ByVal handle As IntPtr, ByVal bcType As Integer, <[In], MarshalAs(UnmanagedType.LPTStr)> ByVal data As String, ByVal width As Integer, ByVal height As Integer, ByVal aligment As Integer, ByVal hriposition As Integer) As Integer
        End Function

        <DllImport("HprtPrinter.dll", EntryPoint:="PrtCutPaper", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function PrtCutPaper(ByVal handle As IntPtr, ByVal cutMode As Integer, ByVal distance As Integer) As Integer
        End Function
        <DllImport("HprtPrinter.dll", EntryPoint:="PrtSetTextBold", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function PrtSetTextBold(ByVal handle As IntPtr, ByVal bold As Integer) As Integer
        End Function
        <DllImport("HprtPrinter.dll", EntryPoint:="PrtPrintTextW", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function PrtPrintTextW(ByVal handle As IntPtr, <[In], MarshalAs(UnmanagedType.LPTStr)> ByVal data As String, ByVal alignment As Integer, ByVal attribute As Integer, ByVal textsize As Integer) As Integer
        End Function
        <DllImport("HprtPrinter.dll", EntryPoint:="PrtSetTextPosition", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function PrtSetTextPosition(ByVal handle As IntPtr, ByVal position As Integer) As Integer
        End Function
        <DllImport("HprtPrinter.dll", EntryPoint:="PrtDirectIO", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function PrtDirectIO(ByVal handle As IntPtr, ByVal writeData As Byte(), ByVal writeNum As Integer, ByVal readData As Byte(), ByVal readNum As Integer, ByRef preadedNum As Integer) As Integer
        End Function
        <DllImport("HprtPrinter.dll", EntryPoint:="PrtSetTextFont", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function PrtSetTextFont(ByVal handle As IntPtr, ByVal font As Integer) As Integer
        End Function
        <DllImport("HprtPrinter.dll", EntryPoint:="PrtPrinterInitialize", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function PrtPrinterInitialize(ByVal handle As IntPtr) As Integer
        End Function
        <DllImport("HprtPrinter.dll", EntryPoint:="PrtPrintSymbolW", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function PrtPrintSymbolW(ByVal handle As IntPtr, ByVal symbolType As Integer, <[In], MarshalAs(UnmanagedType.LPTStr)> ByVal symbomData As String, ByVal errorLevel As Integer, ByVal width As Integer, ByVal heigth As Integer, ByVal alignment As Integer) As Integer
        End Function

        <DllImport("HprtPrinter.dll", EntryPoint:="PrtFeedLine", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function PrtFeedLine(ByVal handle As IntPtr, ByVal lines As Integer) As Integer
        End Function
        <DllImport("HprtPrinter.dll", EntryPoint:="PrtSetCharacterSet", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function PrtSetCharacterSet(ByVal handle As IntPtr, ByVal caracterSet As Integer) As Integer
        End Function

        ''' <summary>
        ''' This native handle is set by AbrirPorta and reused by every other method of the
        ''' instance.
        ''' </summary>
        Dim printer As IntPtr

        ''' <summary>
        ''' Holds the status of the last create or open step, which AbrirPorta returns.
        ''' </summary>
        Dim retorno As Integer

        Function AbrirPorta(ByVal Modelo As String, ByVal Porta As String) As Integer

            ' The handle is cleared before each create, so the DLL always receives a zero handle
            ' to fill.
            printer = 0

            ' Only the last two characters of Modelo identify the model, for example "Elgin I9"
            ' gives "I9". A string shorter than two characters is passed whole.
            retorno = PrtPrinterCreatorW(printer, Right(Modelo, 2))

            ' Zero counts as success. The port is opened only when the handle was created;
            ' otherwise the create error is returned unchanged.
            If retorno = 0 Then
                ' The character set is applied right after the open attempt, whatever its outcome,
                ' and its own status is discarded, so the value returned is the one from
                ' PrtPortOpenW.
                retorno = PrtPortOpenW(printer, Porta)

                'Atualização Print 911_SG de 02/08/24
                PrtSetCharacterSet(printer, 1252)
                'Fim Atualização Print 911_SG de 02/08/24
            End If
            Return retorno
        End Function

        Public Sub Elgin_ImprimirTexto(ByVal Texto As String, Optional FontBold As Boolean = False)
            ' Bold is selected through the attribute argument, 3 when FontBold is set and 0
            ' otherwise. Alignment and text size stay 0, and CRLF is appended so that each call
            ' ends its line.
            If FontBold Then
                PrtPrintTextW(printer, Texto & vbCrLf, 0, 3, 0)
            Else
                PrtPrintTextW(printer, Texto & vbCrLf, 0, 0, 0)
            End If
        End Sub

        Sub Elgin_CortarPapel(ByVal Tipo As Integer)
            ' Tipo is passed through as the cut mode, with a distance of 255 on every cut.
            PrtCutPaper(printer, Tipo, 255)
        End Sub

        Sub Elgin_AvancarLinhas(ByVal Linhas As Integer)
            ' The line count goes directly to the native feed in one call, instead of looping per
            ' line as the other printer classes do.
            PrtFeedLine(printer, Linhas)
        End Sub

        Sub Elgin_FecharPorta()
            PrtPortClose(printer)
        End Sub

        Sub Elgin_ImprimirQrCode(ByVal Texto As String)
            ' By declared name the arguments are symbol type 103, error level 48, width 4, height
            ' 0 and alignment 1, fixed for every QR code; only the text varies.
            PrtPrintSymbolW(printer, 103, Texto, 48, 4, 0, 1)
        End Sub

    End Class
End Namespace
