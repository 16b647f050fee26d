Namespace Integracoes.Impressoras
    Public Class BematechNF

        ''' <summary>
        ''' Declare binds each function by name to an export of the named DLL, resolved at the first
        ''' call, and by default marshals String arguments as ANSI text.
        ''' </summary>
        Private Declare Function IniciaPorta Lib "MP2032.DLL" (ByVal iPorta As String) As Integer
        Private Declare Function FechaPorta Lib "MP2032.DLL" () As Integer
        Private Declare Function FormataTX Lib "MP2032.DLL" (ByVal BufTras As String, ByVal TpoLtra As Integer, ByVal Italic As Integer, ByVal Sublin As Integer, ByVal expand As Integer, ByVal enfat As Integer) As Integer
        Private Declare Function ConfiguraModeloImpressora Lib "MP2032.DLL" (ByVal ModeloImpressora As Integer) As Integer
        Private Declare Function ImprimeCodigoBarrasCODE93 Lib "MP2032.DLL" (ByVal Codigo As String) As Integer
        Private Declare Function ComandoTX Lib "MP2032.DLL" (ByVal BufTrans As String, ByVal TamBufTrans As Integer) As Integer
        Private Declare Function ImprimeBitmap Lib "MP2032.DLL" (ByVal Name As String, ByVal mode As Integer) As Integer
        Private Declare Function AcionaGuilhotina Lib "MP2032.DLL" (ByVal Modo As Integer) As Integer
        Private Declare Function ConfiguraCodigoBarras Lib "MP2032.DLL" (ByVal Altura As Integer, ByVal Largura As Integer, ByVal PosicaoCaracteres As Integer, ByVal Fonte As Integer, ByVal Margem As Integer) As Integer
        Private Declare Function ImprimeCodigoQRCODE Lib "MP2032.DLL" (ByVal errorCorrectionLevel As Integer, ByVal moduleSize As Integer, ByVal codeType As Integer, ByVal QRCodeVersion As Integer, ByVal encodingModes As Integer, ByVal codeQr As String) As Integer
        Private Declare Function ImprimeCodigoBarrasCODE39 Lib "MP2032.DLL" (ByVal Codigo As String) As Integer
        Private Declare Function ImprimeCodigoBarrasEAN13 Lib "MP2032.DLL" (ByVal Codigo As String) As Integer
        Private Declare Function PrinterReset Lib "MP2032.DLL" () As Integer
        Private Declare Function DefineDLBitmap Lib "MP2032.DLL" (ByVal filename As String) As Integer
        Private Declare Function PrintDLBitmap Lib "MP2032.DLL" (ByVal mode As Integer) As Integer
        Private Declare Function Bematech_FI_RelatorioGerencial Lib "BEMAFI32.DLL" (ByVal cTexto As String) As Integer
        Private Declare Function Bematech_FI_FechaRelatorioGerencial Lib "BEMAFI32.DLL" () As Integer
        Private Declare Function Bematech_FI_ConfiguraCodigoBarrasMFD Lib "BEMAFI32.DLL" (ByVal Altura As Integer, ByVal Largura As Integer, ByVal PosicaoCaracteres As Integer, ByVal Fonte As Integer, ByVal Margem As Integer) As Integer
        Private Declare Function Bematech_FI_CodigoBarrasCODE39MFD Lib "BEMAFI32.DLL" (ByVal Codigo As String) As Integer

        Function Bematech_IniciaPorta(ByVal Modelo As String, ByVal Porta As String) As Integer

            ' InStr returns the 1-based position of the match or 0, and any non-zero position
            ' counts as True. So "MP-2500 TH" matches at 4 and selects 8. A name holding both
            ' "2500" and "4000" takes this first branch, and any other name falls through to 7.
            If InStr(Modelo, "2500") Then
                ConfiguraModeloImpressora(8)
            ElseIf InStr(Modelo, "4000") Then
                ConfiguraModeloImpressora(5)
            Else
                ConfiguraModeloImpressora(7)
            End If

            ' The model is configured before the port is opened, and the result of that
            ' configuration call is discarded, so only IniciaPorta's status is returned.
            Bematech_IniciaPorta = IniciaPorta(Porta)


        End Function

        Function Bematech_FechaPorta() As Integer
            Bematech_FechaPorta = FechaPorta

        End Function

        Function Bematech_ImprimirTexto(ByVal Texto As String, Optional FontBold As Boolean = False) As Integer

            Dim ret As Integer
            ' The single byte Chr(2) is sent as a raw command before every text line, and its
            ' result is ignored.
            Dim Buffer As String = Chr(2)
            Call ComandoTX(Buffer, Len(Buffer))

            Buffer = Texto & vbCrLf
            ' CRLF is always appended so that each call prints one whole line. FontBold is
            ' converted implicitly for the enfat argument, True becoming -1 and False 0, and the
            ' letter type is fixed at 2.
            ret = FormataTX(Buffer, 2, 0, 0, 0, FontBold)
            Bematech_ImprimirTexto = ret
        End Function

        Function Bematech_ImprimirBitmap(ByVal pszFileName As String) As Integer
            Bematech_ImprimirBitmap = ImprimeBitmap(pszFileName, 0)
        End Function

        Function Bematech_ImprimeCodBarras(ByVal Codigo As String) As Integer
            ' Height 80, width 1, text position 2, font 0 and margin 0 (by the declared parameter
            ' names) are reapplied before every print, so earlier settings never carry over.
            Call ConfiguraCodigoBarras(80, 1, 2, 0, 0)
            ' Code 39 uses the asterisk as its start and stop character, so "123" is sent as
            ' "*123*".
            Codigo = "*" & Codigo & "*"
            Bematech_ImprimeCodBarras = ImprimeCodigoBarrasCODE39(Codigo)
        End Function

        Function Bematech_ImprimeCodBarrasFiscal(ByVal Codigo As String) As Integer
            ' The fiscal path uses BEMAFI32's MFD functions with height 100 and margin 5, and,
            ' unlike Bematech_ImprimeCodBarras, it sends the code without adding asterisks.
            Call Bematech_FI_ConfiguraCodigoBarrasMFD(100, 1, 2, 0, 5)
            Bematech_ImprimeCodBarrasFiscal = Bematech_FI_CodigoBarrasCODE39MFD(Codigo)
        End Function

        Function Bematech_AcionaGaveta() As Integer
            Dim Comando As String = Chr(27) & "v" & Chr(140)       'manda abrir gaveta
            Bematech_AcionaGaveta = ComandoTX(Comando, Len(Comando))
        End Function

        Function Bematech_ImprimirQRCode(ByVal QRCode As String) As Integer
            Dim Buffer As String

            ' Selecionar o alinhamento centralizado
            Buffer = Chr(27) & "a" & Chr(1)
            Call ComandoTX(Buffer, Len(Buffer))

            ' The QR code is printed between the two alignment commands so that it comes out
            ' centred. By declared name the arguments are error correction 1, module size 5, type
            ' 0, version 10 and encoding mode 1. The status of this call is discarded.
            Call ImprimeCodigoQRCODE(1, 5, 0, 10, 1, QRCode)

            ' Retorna o alinhamento a esquerda
            Buffer = Chr(27) & "a" & Chr(0)
            ' The value returned is the status of this alignment reset, not of the QR print
            ' itself.
            Bematech_ImprimirQRCode = ComandoTX(Buffer, Len(Buffer))
        End Function

        Function Bematech_CortarPapel(ByVal TipoCorte As Integer) As Integer
            Bematech_CortarPapel = AcionaGuilhotina(TipoCorte)
        End Function

        Sub Bematech_AvancarLinhas(ByVal NumLinhas As Long)
            Dim Linhas As Integer
            Dim Texto As String

            ' The loop runs NumLinhas times, so 3 sends three lines and zero or a negative count
            ' sends none. Each pass prints a space followed by CRLF rather than a feed command,
            ' and no result is checked.
            For Linhas = 0 To NumLinhas - 1
                Texto = " " & vbCrLf
                FormataTX(Texto, 0, 0, 0, 0, 0)
            Next Linhas

        End Sub

        Function Bematech_UsaGerencial(ByVal Texto As String) As Integer
            'usar função da dll correspondente Bematech_FI_RelatorioGerencial
            Bematech_UsaGerencial = Bematech_FI_RelatorioGerencial(Texto)
        End Function

        Function Bematech_FechaGerencial() As Integer
            'usar função da dll Bematech_FI_FechaRelatorioGerencial
            Bematech_FechaGerencial = Bematech_FI_FechaRelatorioGerencial()
        End Function

    End Class
End Namespace
