' Wraps DarumaFrameWork.dll for a DUAL non-fiscal printer and for ECF fiscal functions.
' Daruma_IniciaPorta must run first: it selects the DUAL product, enables the guillotine and looks
' up the port and speed, and Daruma_FechaPorta closes the serial link afterwards. Most DUAL output
' goes through a single text function, with bold, centring, cuts, line feeds, QR codes and
' barcodes written as tags inside the string. Fiscal barcodes, the drawer and the gerencial report
' use ECF functions instead, the report being opened at index 1, written to and then closed.
Namespace Integracoes.Impressoras
    Public Class DarumaNF
#Region " Functions Fiscais "

        ''' <summary>
        ''' These Declare bindings resolve each export from DarumaFrameWork.dll by name on first use
        ''' and pass strings as ANSI text.
        ''' </summary>
        Private Declare Function eDefinirProduto_Daruma Lib "DarumaFrameWork.dll" (ByVal sProduto As String) As Integer
        Private Declare Function eBuscarPortaVelocidade_DUAL_DarumaFramework Lib "DarumaFrameWork.dll" () As Integer
        Private Declare Function iImprimirTexto_DUAL_DarumaFramework Lib "DarumaFrameWork.dll" (ByVal stTexto As String, ByVal iTam As Integer) As Integer
        Private Declare Function iAcionarGaveta_DUAL_DarumaFramework Lib "DarumaFrameWork.dll" () As Integer
        Private Declare Function iConfigurarGuilhotina_DUAL_DarumaFramework Lib "DarumaFrameWork.dll" (ByVal iHabilitar As Integer, ByVal iQtdeLinha As Integer) As Integer
        Private Declare Function iImprimirBMP_DUAL_DarumaFramework Lib "DarumaFrameWork.dll" (ByVal stPath As String) As Integer

        Private Declare Function eFecharSerial_Daruma Lib "DarumaFrameWork.dll" () As Integer
        Private Declare Function eAbrirGaveta_ECF_Daruma Lib "DarumaFrameWork.dll" () As Integer
        Private Declare Function iRGAbrirIndice_ECF_Daruma Lib "DarumaFrameWork.dll" (ByVal iIndiceRG As Integer) As Integer
        Private Declare Function iRGImprimirTexto_ECF_Daruma Lib "DarumaFrameWork.dll" (ByVal pszTexto As String) As Integer
        Private Declare Function iRGFechar_ECF_Daruma Lib "DarumaFrameWork.dll" () As Integer

        Private Declare Function iImprimirCodigoBarras_ECF_Daruma Lib "DarumaFrameWork.dll" (ByVal pszTipo As String, ByVal pszLargura As String, ByVal pszAltura As String,
            ByVal pszImprTexto As String, ByVal pszCodigo As String, ByVal pszOrientacao As String,
            ByVal pszTextoLivre As String) As Integer

#End Region

        Function Daruma_IniciaPorta(ByVal Porta As String) As Integer
            'As Daruma possui apenas um modelo

            eDefinirProduto_Daruma("DUAL")
            ' The guillotine is enabled (1) with a line quantity of 2, by its declared parameters,
            ' before the port lookup. Its status is discarded, so the function returns only the
            ' result of the port and speed search.
            Call iConfigurarGuilhotina_DUAL_DarumaFramework(1, 2)

            Daruma_IniciaPorta = eBuscarPortaVelocidade_DUAL_DarumaFramework

        End Function

        Function Daruma_FechaPorta() As Integer

            Daruma_FechaPorta = eFecharSerial_Daruma()
        End Function

        Function Daruma_ImprimirBitmap(ByVal pszFileName As String) As Integer
            Daruma_ImprimirBitmap = iImprimirBMP_DUAL_DarumaFramework(pszFileName)
        End Function

        Function Daruma_ImprimirTexto(ByVal Texto As String, Optional FontBold As Boolean = False) As Integer

            ' Bold is expressed as a tag pair, and the length passed is that of the tagged string,
            ' so "Total" becomes "<b>Total</b>" with length 12.
            If FontBold Then Texto = "<b>" & Texto & "</b>"

            Daruma_ImprimirTexto = iImprimirTexto_DUAL_DarumaFramework(Texto, Len(Texto))
        End Function

        Function Daruma_CortarPapel(ByVal TipoCorte As Integer) As Integer

            ' The cut is requested by a tag sent through the text function with size 0, the same
            ' form used below for line feeds, QR codes and barcodes.
            Dim Comando As String = "<gui></gui>"

            Daruma_CortarPapel = iImprimirTexto_DUAL_DarumaFramework(Comando, 0)
        End Function

        Sub Daruma_AvancarLinhas(ByVal NumLinhas As Long)
            Dim i As Integer

            Dim Comando As String = "<l></l>"
            ' One line-feed tag is sent per pass, so 3 sends three tags and 0 or less sends none.
            ' The text call results are ignored.
            For i = 0 To NumLinhas - 1
                iImprimirTexto_DUAL_DarumaFramework(Comando, 0)
            Next i
        End Sub

        Function Daruma_ImprimirQRCode(ByVal QRCode As String) As Integer

            'Começamos selecionando o código qrcode, centralizando,
            'Logo depois enviamos para impressão o código a ser mostrado 
            'Lembrando que caso queira fazer a impressão de um outro qrcode
            'Você ira precisar fechar a tag 'QRCODE' utilizando o seguinte comando </QRCODE>
            Dim Comando As String = ("<ce><qrcode>" &
                                       QRCode &
                                       "<lmodulo>4</lmodulo></qrcode></ce>")

            ' The module-size tag sits inside the qrcode pair after the data, and the centring tag
            ' wraps everything, so "ABC" is sent as
            ' "<ce><qrcode>ABC<lmodulo>4</lmodulo></qrcode></ce>".
            Daruma_ImprimirQRCode = iImprimirTexto_DUAL_DarumaFramework(Comando, 0)
        End Function

        Function Daruma_ImprimeCodBarras(ByVal Codigo As String) As Integer
            'Começamos selecionando o código de barras, centralizando,
            'Logo depois enviamos para impressão o código a ser mostrado 
            'Lembrando que caso queira fazer a impressão de um outro código de barras
            'Você ira precisar fechar a tag 'CODE39' utilizando o seguinte comando </CODE39>
            Dim Comando As String = "<ce><code39>" & Codigo & "</code39></ce>"

            ' For "789" the string sent is "<ce><code39>789</code39></ce>", and no asterisks are
            ' added around the code.
            Daruma_ImprimeCodBarras = iImprimirTexto_DUAL_DarumaFramework(Comando, 0)
        End Function

        Function Daruma_ImprimeCodBarrasFiscal(ByVal Codigo As String) As Integer

            'iImprimirCodigoBarras_ECF_Daruma recebe como parâmetros:
            Dim pszTipo As String = "CODE39"
            ' pszLargura and pszAltura are declared String but assigned numbers, which VB converts
            ' to "2" and "50", so every argument of the ECF barcode call is text.
            Dim pszLargura As String = 2
            Dim pszAltura As String = 50
            Dim pszImprTexto As String = "1"
            Dim pszCodigo As String = Codigo
            Dim pszOrientacao As String = "H"
            ' The type CODE39, human-readable flag "1", orientation "H" and empty free text are
            ' fixed, so only the code varies between calls.
            Dim pszTextoLivre As String = ""

            Daruma_ImprimeCodBarrasFiscal = iImprimirCodigoBarras_ECF_Daruma(pszTipo,
                                            pszLargura,
                                            pszAltura,
                                            pszImprTexto,
                                            pszCodigo,
                                            pszOrientacao,
                                            pszTextoLivre)

        End Function

        Function Daruma_AcionaGaveta() As Integer
            Daruma_AcionaGaveta = eAbrirGaveta_ECF_Daruma()
        End Function

        Function Daruma_AbreGerencial() As Integer
            ' The gerencial report is always opened at index 1. Daruma_UsaGerencial then prints
            ' into it, and Daruma_FechaGerencial closes it.
            Daruma_AbreGerencial = iRGAbrirIndice_ECF_Daruma(1)
        End Function

        Function Daruma_UsaGerencial(ByVal Texto As String) As Integer
            Daruma_UsaGerencial = iRGImprimirTexto_ECF_Daruma(Texto)
        End Function

        Function Daruma_FechaGerencial() As Integer
            Daruma_FechaGerencial = iRGFechar_ECF_Daruma()
        End Function
    End Class
End Namespace
