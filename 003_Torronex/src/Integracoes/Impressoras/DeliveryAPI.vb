' Drives receipt printers in two ways. EpsonNF wraps functions from two Epson interface DLLs in
' thin public methods that either pass their arguments straight through or fill in fixed
' formatting values. Spooler writes raw ESC/POS bytes to a printer shared on the local machine.
' EpsonNF keeps no state of its own, so any port or report session lives inside the DLLs and is
' opened and closed through the matching pairs of methods. Spooler.Imprimir turns a list of
' Impressao items into text lines, dash rules and paper feeds, framed by an init sequence and a
' cut command.
Imports System.IO
Imports Microsoft.Win32.SafeHandles
Imports Torronex.Models.Delivery

Namespace Integracoes.Impressoras

    ''' <summary>
    ''' Each public method forwards to a DLL function and returns its integer result unchanged,
    ''' except Epson_AvancarLinhas, which discards the results of its repeated calls.
    ''' </summary>
    Public Class EpsonNF

        ''' <summary>
        ''' Declare statements with no charset modifier marshal String arguments as ANSI.
        ''' </summary>
        Private Declare Function IniciaPorta Lib "InterfaceEpsonNF.dll" (ByVal pszPorta As String) As Integer

        Private Declare Function FechaPorta Lib "InterfaceEpsonNF.dll" () As Integer

        Private Declare Function ImprimeTexto Lib "InterfaceEpsonNF.dll" (ByVal pszTexto As String) As Integer

        Private Declare Function ImprimeTextoTag Lib "InterfaceEpsonNF.dll" (ByVal pszTexto As String) As Integer

        Private Declare Function FormataTX Lib "InterfaceEpsonNF.dll" (ByVal pszTexto As String, ByVal dwTipoLetra As Integer, ByVal dwItalico As Integer, ByVal dwFunctionlinhado As Integer, ByVal dwExpandido As Integer, ByVal dwEnfatizado As Integer) As Integer

        Private Declare Function ImprimeCodigoQRCODE Lib "InterfaceEpsonNF.dll" (ByVal dwRestauracao As Integer, ByVal dwModulo As Integer, ByVal dwTipo As Integer, ByVal dwVersao As Integer, ByVal dwModo As Integer, ByVal pszCodigo As String) As Integer

        Private Declare Function ComandoTX Lib "InterfaceEpsonNF.dll" (ByVal pszComando As String, ByVal dwTamanho As Integer) As Integer

        Private Declare Function AcionaGuilhotina Lib "InterfaceEpsonNF.dll" (ByVal dwTipoCorte As Integer) As Integer

        Private Declare Function ConfiguraCodigoBarras Lib "InterfaceEpsonNF.dll" (ByVal dwAltura As Integer, ByVal dwLargura As Integer, ByVal dwHRI As Integer, ByVal dwFonte As Integer, ByVal dwMargem As Integer) As Integer

        Private Declare Function ImprimeCodigoBarrasCODE39 Lib "InterfaceEpsonNF.dll" (ByVal pszCodigo As String) As Integer

        Private Declare Function ImprimeCodigoBarrasEAN13 Lib "InterfaceEpsonNF.dll" (ByVal pszCodigo As String) As Integer

        Private Declare Function ImprimeBmpEspecial Lib "InterfaceEpsonNF.dll" (ByVal pszFileName As String, ByVal dwX As Integer, ByVal dwY As Integer, ByVal dwAngulo As Integer) As Integer

        Private Declare Function GerarQRCodeArquivo Lib "InterfaceEpsonNF.dll" (ByVal pszFileName As String, ByVal pszDados As String) As Integer


        ''' <summary>
        ''' These report and barcode functions come from a separate library, InterfaceEpson.dll,
        ''' rather than InterfaceEpsonNF.dll.
        ''' </summary>
        Private Declare Function EPSON_NaoFiscal_Abrir_Relatorio_Gerencial Lib "InterfaceEpson.dll" (ByVal pszNumeroRelatorio As String) As Integer

        Private Declare Function EPSON_NaoFiscal_Fechar_Relatorio_Gerencial Lib "InterfaceEpson.dll" (ByVal bCortarPapel As Boolean) As Integer

        Private Declare Function EPSON_NaoFiscal_Imprimir_Linha Lib "InterfaceEpson.dll" (ByVal pszLinha As String) As Integer

        Private Declare Function EPSON_NaoFiscal_Imprimir_Codigo_Barras Lib "InterfaceEpson.dll" (ByVal dwTipo As Integer, ByVal dwAltura As Integer, ByVal dwLargura As Integer, ByVal dwPosicao As Integer, ByVal dwCaracter As Integer, ByVal pszCodigo As String) As Integer

        Public Function Epson_IniciaPorta(ByVal Porta As String) As Integer
            Return IniciaPorta(Porta)
        End Function

        Public Function Epson_FechaPorta() As Integer
            Return FechaPorta()
        End Function

        ''' <summary>
        ''' A CRLF is appended so each call prints one line. FontBold reaches the emphasis argument
        ''' through CInt, so True arrives as -1 and False as 0, with every other format argument at
        ''' 0.
        ''' </summary>
        Public Function Epson_ImprimirTexto(ByVal Texto As String, Optional ByVal FontBold As Boolean = False) As Integer
            Return FormataTX(Texto & vbCrLf, 0, 0, 0, 0, CInt(FontBold))
        End Function

        Public Function Epson_ImprimirTextoTag(ByVal Texto As String) As Integer
            Return ImprimeTextoTag(Texto)
        End Function

        ''' <summary>
        ''' Unlike Epson_ImprimirTexto, this passes 1 as dwTipoLetra and adds no line break, so the
        ''' caller controls line endings.
        ''' </summary>
        Public Function Epson_FormataTX(ByVal pszTexto As String, ByVal dwExpandido As Integer, ByVal dwEnfatizado As Integer) As Integer
            Return FormataTX(pszTexto, 1, 0, 0, dwExpandido, dwEnfatizado)
        End Function

        Public Function Epson_ComandoTX(ByVal Comando As String, ByVal Tamanho As Integer) As Integer
            Return ComandoTX(Comando, Tamanho)
        End Function

        ''' <summary>
        ''' The barcode settings are reapplied on every call, and their result is ignored. Codigo
        ''' "123" is sent as "*123*", the asterisks being the CODE39 start/stop character.
        ''' </summary>
        Public Function Epson_ImprimeCodBarras(ByVal Codigo As String) As Integer
            ConfiguraCodigoBarras(80, 1, 2, 0, 0)
            Return ImprimeCodigoBarrasCODE39("*" & Codigo & "*")
        End Function

        Public Function Epson_ImprimeCodBarrasFiscal(ByVal Codigo As String) As Integer
            ' Prints the barcode through the fiscal library, using fixed type and size values.
            Return EPSON_NaoFiscal_Imprimir_Codigo_Barras(4, 100, 4, 2, 1, Codigo)
        End Function

        Public Function Epson_ImprimirQRCode(ByVal QRCode As String) As Integer
            ' QRCode is placed between the opening qrcode tag and an lmodulo setting of 5, and the
            ' whole string goes to ImprimeTextoTag as one tagged command.
            Return ImprimeTextoTag("<ce><qrcode>" & QRCode & "<lmodulo>5</lmodulo></qrcode></ce>")
        End Function

        Public Function Epson_CortarPapel(ByVal TipoCorte As Integer) As Integer
            Return AcionaGuilhotina(TipoCorte)
        End Function

        ''' <summary>
        ''' Each iteration prints one space-plus-CRLF line. NumLinhas 3 gives three lines, while 0
        ''' or a negative count makes the loop run zero times.
        ''' </summary>
        Public Sub Epson_AvancarLinhas(ByVal NumLinhas As Long)
            For i As Integer = 0 To CInt(NumLinhas - 1)
                FormataTX(" " & vbCrLf, 0, 0, 0, 0, 0)
            Next
        End Sub

        Public Function Epson_AcionaGaveta() As Integer
            ' Sends only an empty g tag pair through ImprimeTextoTag, so no text is printed.
            Return ImprimeTextoTag("<g></g>")
        End Function

        Public Function Epson_AbreGerencial() As Integer
            ' Always opens report number "1".
            Return EPSON_NaoFiscal_Abrir_Relatorio_Gerencial("1")
        End Function

        Public Function Epson_UsaGerencial(ByVal Texto As String) As Integer
            Return EPSON_NaoFiscal_Imprimir_Linha(Texto)
        End Function

        Public Function Epson_FechaGerencial() As Integer
            ' Passes False as bCortarPapel; any cut is left to a separate Epson_CortarPapel call.
            Return EPSON_NaoFiscal_Fechar_Relatorio_Gerencial(False)
        End Function

    End Class

    Public Class Spooler

        ''' <summary>
        ''' Colunas sets the width used for two-column lines and dash rules, and LinhasFeed sets the
        ''' count used by every ESP item.
        ''' </summary>
        Public Sub Imprimir(ByVal objImpressao As List(Of Impressao), ByVal Impressora As String, ByVal Colunas As Integer, Optional ByVal LinhasFeed As Integer = 0)
            Dim ptrImpressora As IntPtr
            Dim hImpressora As SafeFileHandle
            Dim fsImpressora As FileStream
            Dim swImpressora As StreamWriter

            ptrImpressora = New IntPtr(Win32API.CreateFile("\\127.0.0.1\" & Impressora, Win32API.GENERIC_WRITE, 0, 0, Win32API.CREATE_ALWAYS, 0, 0))
            ' ownsHandle True means closing the SafeFileHandle also releases the Win32 handle.
            hImpressora = New SafeFileHandle(ptrImpressora, True)
            fsImpressora = New FileStream(hImpressora, FileAccess.Write)
            ' Windows-1252 writes one byte per character, so accented text and the feed count
            ' arrive unchanged; ESC t 16 selects the printer's matching WPC1252 table.
            swImpressora = New StreamWriter(fsImpressora, System.Text.Encoding.GetEncoding(1252))

            Try
                ' ESC @ resets the printer to its defaults before the code page and print mode are
                ' chosen.
                swImpressora.Write(Chr(27) & "@")
                swImpressora.Write(Chr(27) & "t" & Chr(16))
                ' ESC ! 1 selects the print mode with the smaller character font for the whole
                ' job.
                swImpressora.Write(Chr(27) & "!" & Chr(1))

                ' Items are handled in list order, and a Tipo other than TXT, LIN or ESP is
                ' skipped without output.
                For Each objItem As Impressao In objImpressao
                    If objItem.Tipo = "TXT" Then
                        ' When Texto2 is set, MontaLinha2 combines both texts using Colunas;
                        ' otherwise Texto1 is written as it is.
                        If objItem.Texto2 <> "" Then
                            ' "FB" anywhere in Parametros turns on emphasis with ESC E 1 for this
                            ' line only. ESC E 0 then switches it off so it does not carry into
                            ' later items.
                            If InStr(objItem.Parametros, "FB") <> 0 Then
                                swImpressora.Write(Chr(27) & "E" & Chr(1))
                                swImpressora.WriteLine(AppGlobals.objFuncoes.MontaLinha2(Colunas, objItem.Texto1, objItem.Texto2))
                                swImpressora.Write(Chr(27) & "E" & Chr(0))
                            Else
                                swImpressora.WriteLine(AppGlobals.objFuncoes.MontaLinha2(Colunas, objItem.Texto1, objItem.Texto2))
                            End If
                        Else
                            If InStr(objItem.Parametros, "FB") <> 0 Then
                                swImpressora.Write(Chr(27) & "E" & Chr(1))
                                swImpressora.WriteLine(objItem.Texto1)
                                swImpressora.Write(Chr(27) & "E" & Chr(0))
                            Else
                                swImpressora.WriteLine(objItem.Texto1)
                            End If
                        End If
                    ElseIf objItem.Tipo = "LIN" Then
                        ' A separator row that RepeatStr builds from "-" and Colunas.
                        swImpressora.WriteLine(AppGlobals.objFuncoes.RepeatStr("-", Colunas))
                    ElseIf objItem.Tipo = "ESP" Then
                        ' ESC d n prints and feeds n lines, so with LinhasFeed at its default of 0
                        ' an ESP item feeds nothing extra.
                        swImpressora.Write(Chr(27) & "d" & Chr(LinhasFeed))
                    End If
                Next

                ' ESC m requests a paper cut after the last item.
                swImpressora.Write(Chr(27) & "m")

                ' This flushes only the FileStream; text still buffered in the StreamWriter is
                ' written when the writer closes in the Finally block.
                fsImpressora.Flush()
            Finally
                ' Closing the writer flushes its buffer and closes the stream and handle, so the Close
                ' calls after it have nothing left to release; on an error they are released as well.
                swImpressora.Close()
                fsImpressora.Close()
                hImpressora.Close()
            End Try
        End Sub

        ''' <summary>
        ''' CreateFile is bound to the ANSI entry point CreateFileA, so the path is converted to
        ''' ANSI; the constants hold the Windows values for the write access right and the creation
        ''' modes.
        ''' </summary>
        Private Class Win32API

            Public Declare Function CreateFile Lib "kernel32" Alias "CreateFileA" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As Integer, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer
            Public Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Long) As Long

            Public Const GENERIC_WRITE As Integer = &H40000000

            Public Const CREATE_ALWAYS As Integer = 2

            Public Const OPEN_EXISTING As Integer = 3
        End Class
    End Class
End Namespace
