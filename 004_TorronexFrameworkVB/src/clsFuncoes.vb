Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.IO.FileStream
Imports System.Management
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Newtonsoft.Json

''' <summary>
''' Classe de funções comuns.
''' </summary>
''' <remarks>
''' Última atualização: 12/06/2024
''' Nota:
''' - Inclusão das Funções GravarLogEx e LinhaErroEx
''' - Inclusão das Funções GravarLogEx/Log com o Methodbase do processo executado, para gerar log com o DeclaringType e Nome do método.
''' </remarks>
Public Class clsFuncoes

  ''' <summary>
  ''' Win32 entry point in winspool.drv that makes the named printer the user's default; it returns
  ''' False on failure. Because SetLastError is on, Marshal.GetLastWin32Error can then read the
  ''' cause.
  ''' </summary>
  <DllImport("winspool.drv", CharSet:=CharSet.Auto, SetLastError:=True)>
  Public Shared Function SetDefaultPrinter(ByVal Name As String) As Boolean
  End Function

  ''' <summary>
  ''' Each new instance sets AppGlobals.Logs_Diretorio to the Temp folder under the application
  ''' directory, creating it if needed, and leaves the log file name as it was. Creating an instance
  ''' after SetarDadosAplicacao therefore sends logs back to that Temp folder.
  ''' </summary>
  Public Sub New()
    ConfigurarLogs("", My.Application.Info.DirectoryPath & "\Temp")
  End Sub

#Region "Configuração Aplicação|Logs"

  ''' <summary>
  ''' The name, version and path stored here go into the header of every line that GravarLog and
  ''' GravarLogEx write. Empty optional arguments keep the current log file and folder.
  ''' </summary>
  Public Sub SetarDadosAplicacao(ProductName As String, ProductVersion As String, StartupPath As String, Optional ArquivoLogs As String = "", Optional PastaLogs As String = "")
    AppGlobals.App_Name = ProductName
    AppGlobals.App_Version = ProductVersion
    AppGlobals.App_Path = StartupPath
    ConfigurarLogs(ArquivoLogs, PastaLogs)
  End Sub

  ''' <summary>
  ''' Each setting is changed only when a non-empty value is passed. The folder is created here so
  ''' that the StreamWriter calls in GravarLog and GravarLogEx can open files in it.
  ''' </summary>
  Public Sub ConfigurarLogs(ArquivoLogs As String, Optional PastaLogs As String = "")
    If ArquivoLogs <> "" Then
      AppGlobals.Logs_Arquivo = ArquivoLogs
    End If

    If PastaLogs <> "" Then
      ' The "{pf}" placeholder becomes the Program Files (x86) folder, so "{pf}\Logs" turns into
      ' that folder followed by \Logs.
      AppGlobals.Logs_Diretorio = Replace(PastaLogs, "{pf}", Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86))
      If Not Directory.Exists(AppGlobals.Logs_Diretorio) Then
        Directory.CreateDirectory(AppGlobals.Logs_Diretorio)
      End If
    End If

  End Sub

#End Region

#Region "Funções de Sistema"

  ''' <summary>
  ''' Thin wrapper over the winspool call; the result is the API's success flag.
  ''' </summary>
  Public Function SetarImpressoraPadrao(Nome As String) As Boolean
    Return SetDefaultPrinter(Nome)
  End Function

#End Region

#Region "Funções de String"

  ''' <summary>
  ''' Builds a criterion fragment with an optional LIKE wildcard and a leading separator. For
  ''' example, "abc" with Posicao "Contenha" and the default separator gives " AND %abc%". "x=1"
  ''' with no Posicao gives " AND x=1". If Criterio already starts with the separator
  ''' (case-insensitive), only a space is prepended. With both Posicao and Separador empty,
  ''' sCriterio is never assigned and the result is "".
  ''' </summary>
  Public Function AjustarCriterio(Criterio As String, Optional Posicao As String = "", Optional Separador As String = "AND") As String
    Dim sCriterio As String = ""

    If Criterio <> "" Then

      If Posicao <> "" Then
        ' InStr returns a position, and any non-zero position counts as True, so Posicao only
        ' needs to contain the keyword somewhere.
        If InStr(Posicao, "Comece") Then
          sCriterio = Criterio & "%"
        ElseIf InStr(Posicao, "Contenha") Then
          sCriterio = "%" & Criterio & "%"
        ElseIf InStr(Posicao, "Termine") Then
          sCriterio = "%" & Criterio
        Else
          sCriterio = Criterio
        End If
      End If

      If Separador <> "" Then
        ' Compares the first Len(Separador) characters of the trimmed criterion with the
        ' separator, ignoring case, so "and x=1" is not given a second AND.
        If LCase(Trim(Left(Trim(Criterio), Len(Separador)))) <> LCase(Trim(Separador)) Then
          sCriterio = Space(1) & Separador & Space(1) & If(sCriterio <> "", sCriterio, Criterio)
        Else
          sCriterio = Space(1) & If(sCriterio <> "", sCriterio, Criterio)
        End If
      End If
    End If

    Return sCriterio
  End Function

  ''' <summary>
  ''' Rounds to two decimals by inspecting the digits of a four-decimal string. It splits on the
  ''' comma, so it expects a culture that uses ',' as the decimal separator; CDbl("0,01") below
  ''' relies on the same thing. Example traces: 2.345 gives "3450", where the third digit is 5, the
  ''' second is even and the fourth is 0, so the result is 2.34. 2.355 has an odd second digit and
  ''' becomes 2.36. 2.3451 has a non-zero fourth digit and becomes 2.35.
  ''' </summary>
  Public Function ArredondaABNT(Valor As Decimal) As Decimal
    Dim sValor As String = Format(Valor, "0.0000")
    ' Position of the decimal comma; the digits after it are the four formatted decimals.
    Dim ip As Integer = InStr(1, sValor, ",")

    Dim Num As String = Mid(sValor, ip + 1, Len(sValor))
    ' When decimal digits three and four are both zero, the value already has two decimals and is
    ' only reformatted.
    If Mid(Num, 3, 2) = "00" Then
      Return Format(CDec(sValor), "0.00")
    End If

    Dim sValor2 As String = Format(Valor, "0.00")

    If CInt(Mid(Num, 3, 1)) < 5 Then 'Se o terceiro digito for menor que 5, só desconsidera
      sValor2 = Mid(sValor, 1, Len(sValor) - 2)
      Return Format(CDec(sValor2), "0.00")
    ElseIf CInt(Mid(Num, 3, 1)) > 5 Then 'Se o terceiro digito for maior que 5, acrescenta 1 ao segundo digito
      sValor2 = Mid(sValor, 1, Len(sValor) - 2)
      sValor2 = Convert.ToDouble(CDec(sValor2)) + CDbl("0,01")
      Return Format(CDec(sValor2), "0.00")
    ElseIf NumeroImpar(Mid(Num, 2, 1)) Then 'Se o terceiro digito for igual a 5, verifica o segundo digito: Se for impar, acrescenta 1
      sValor2 = Mid(sValor, 1, Len(sValor) - 2)
      sValor2 = Convert.ToDouble(CDec(sValor2)) + CDbl("0,01")
      Return Format(CDec(sValor2), "0.00")
    ElseIf CInt(Mid(Num, 4, 1)) = 0 Then 'Se o digito 4 for igual a 0 retorna apenas os 2 primeiros digitos
      sValor2 = Mid(sValor, 1, Len(sValor) - 2)
      Return Format(CDec(sValor2), "0.00")
    Else
      sValor2 = Mid(sValor, 1, Len(sValor) - 2)
      sValor2 = Convert.ToDouble(CDec(sValor2)) + CDbl("0,01")
      Return Format(CDec(sValor2), "0.00")
    End If
  End Function

  ''' <summary>
  ''' Any value whose remainder by 2 is non-zero is odd, including negative values, whose remainder
  ''' is -1. The string digit from Mid is converted to Long implicitly.
  ''' </summary>
  Private Function NumeroImpar(iNum As Long) As Boolean
    Return iNum Mod 2 <> 0
  End Function

  ''' <summary>
  ''' Approximates age from the total day count, using 365-day years and 30-day months and ignoring
  ''' leap days and real month lengths. For example, 400 days gives 1 year; the remaining 35 days
  ''' give 1 month; 5 days are left, so the result is "1 ano 1 mes 5 dias ". Zero parts are omitted,
  ''' so a birth date of today returns "". Abreviado gives "1a 1m 5d ", and QuebrarLinha puts a line
  ''' break after the year and month parts.
  ''' </summary>
  Public Function CalculaIdade(DataNascimento As Date, Optional Abreviado As Boolean = False, Optional QuebrarLinha As Boolean = False) As String
    Dim dias As Single, ano As Integer, mes As Integer
    Dim Str As String = ""

    dias = DateDiff("d", DataNascimento, Date.Now)
    ano = Int(dias / 365)
    Dim diasRestantes As Integer = dias Mod 365
    mes = Int((diasRestantes) / 30)
    dias = (diasRestantes) Mod 30

    If ano > 0 Then
      Str = Str & ano & IIf(Abreviado, "a ", IIf(ano > 1, "anos ", "ano ")) & IIf(QuebrarLinha, vbCrLf, "")
    End If

    If mes > 0 Then
      Str = Str & mes & IIf(Abreviado, "m ", IIf(mes > 1, "meses ", "mes ")) & IIf(QuebrarLinha, vbCrLf, "")
    End If

    If dias > 0 Then
      Str = Str & dias & IIf(Abreviado, "d ", IIf(dias > 1, "dias ", "dia "))
    End If

    CalculaIdade = Str
  End Function

  ''' <summary>
  ''' Returns True as soon as any value occurs in str. String.Contains is ordinal and
  ''' case-sensitive, an empty value always matches, and an empty ParamArray returns False.
  ''' </summary>
  Public Function Contains(str As String, ParamArray values As String()) As Boolean
    For Each s As String In values
      If str.Contains(s) Then
        Return True
      End If
    Next
    Return False
  End Function

  ''' <summary>
  ''' Joins with the separator only when Texto is not blank, so the first item in an accumulation
  ''' has no leading separator; LinhaErroEx relies on this. Whitespace-only Texto is dropped. No
  ''' return type is declared, so the result is an Object.
  ''' </summary>
  Public Function Concat(Texto As String, NovoTexto As String, Optional separador As String = ",")
    If Trim(Texto) <> "" Then
      Return Texto & separador & NovoTexto
    Else
      Return NovoTexto
    End If
  End Function

  ''' <summary>
  ''' The match is exact and case-sensitive: only "1" and "True" are True, so "true" or "yes" give
  ''' False.
  ''' </summary>
  Public Function ConvertToBool(Valor As String) As Boolean
    If Valor = "1" Or Valor = "True" Then
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Encodes to UTF-8 and decodes again. The BOM flag affects only the preamble and not GetBytes,
  ''' so the text comes back unchanged, except that unpaired surrogates are replaced by U+FFFD.
  ''' </summary>
  Public Function ConvertStrToUTF8(Texto As String) As String
    Dim Utf8 As New System.Text.UTF8Encoding(True)
    Dim Bytes() As Byte = Utf8.GetBytes(Texto)
    Return Utf8.GetString(Bytes)
  End Function

  ''' <summary>
  ''' Launches the file without waiting for it to finish; True means only that Process.Start was
  ''' called. Exceptions raised by Process.Start reach the caller. A missing file shows a modal
  ''' message and returns False.
  ''' </summary>
  Public Function ExecutarArquivo(PathFileName As String, Optional Parameters As String = "") As Boolean
    If File.Exists(PathFileName) Then
      Dim ps As ProcessStartInfo = New System.Diagnostics.ProcessStartInfo
      ps.FileName = PathFileName

      If Parameters <> "" Then
        ps.Arguments = Parameters
      End If

      ps.WindowStyle = ProcessWindowStyle.Normal
      System.Diagnostics.Process.Start(ps)

      Return True
    Else
      MsgBox("Arquivo não encontrado.", MsgBoxStyle.Critical)
      Return False
    End If
  End Function

  ''' <summary>
  ''' Scans character by character. Each start character clears the buffer, so the text after the
  ''' last start before the first end character wins. "a[b[cd]e]" with "[" and "]" gives "cd". If no
  ''' end character follows, the text runs to the end of Conteudo. If start and end are the same
  ''' character, the first branch always takes it, so the text after its last occurrence is
  ''' returned.
  ''' </summary>
  Public Function ExtrairTextoConteudo(Conteudo As String, CaracterInicio As String, CaracterFim As String) As String
    Dim Texto As String = ""
    Dim pegaTexto As Boolean
    Dim i, Tam As Integer

    Tam = Len(Conteudo)

    For i = 1 To Tam
      If Mid(Conteudo, i, 1) = CaracterInicio Then
        Texto = ""
        pegaTexto = True
      ElseIf Mid(Conteudo, i, 1) = CaracterFim Then
        Exit For
      Else
        If pegaTexto Then
          Texto = Texto & Mid(Conteudo, i, 1)
        End If
      End If
    Next

    Return Texto
  End Function

  Public Function FormataValor(Valor As Double, Optional CasasDecimais As Single = 2, Optional Tamanho As Integer = 0) As String
    ' Under a culture with '.' for thousands and ',' for decimals, 1234.5 with 2 decimals formats
    ' as "1.234,50" and is stripped to "1234,50". Tamanho 10 then left-pads it to "0001234,50".
    Dim Texto As String = Format(Valor, MontaDecimais(CasasDecimais)).Replace(".", "")

    If Tamanho > 0 And Tamanho > Len(Texto) Then
      Return RepeatStr("0", Tamanho - Len(Texto)) & Texto
    Else
      Return Texto
    End If
  End Function

  Public Function FormataValorTVP(Valor As Double, Optional CasasDecimais As Single = 2, Optional Tamanho As Integer = 0) As String
    ' Same as FormataValor, but the decimal comma becomes a dot, so 1234.5 gives "1234.50".
    Dim Texto As String = Format(Valor, MontaDecimais(CasasDecimais)).Replace(".", "").Replace(",", ".")


    If Tamanho > 0 And Tamanho > Len(Texto) Then
      Return RepeatStr("0", Tamanho - Len(Texto)) & Texto
    Else
      Return Texto
    End If
  End Function

  Public Function FormataValorSPV(Valor As Double, Optional CasasDecimais As Single = 2, Optional Tamanho As Integer = 0) As String
    ' Removes both separators, leaving implied decimals: 1234.5 with 2 decimals gives "123450",
    ' and Tamanho 8 gives "00123450".
    Dim Texto As String = Format(Valor, MontaDecimais(CasasDecimais)).Replace(".", "").Replace(",", "")

    If Tamanho > 0 And Tamanho > Len(Texto) Then
      Return RepeatStr("0", Tamanho - Len(Texto)) & Texto
    Else
      Return Texto
    End If
  End Function

  ''' <summary>
  ''' Date.Parse uses the current culture and throws FormatException on unparseable text. Empty
  ''' input, and Nothing, which VB compares as equal to "", is returned unchanged.
  ''' </summary>
  Public Function FormataData(Data As String, Optional Formato As String = "dd/MM/yyyy") As String
    If Data <> "" Then
      Return Format(Date.Parse(Data), Formato)
    Else
      Return Data
    End If
  End Function

  ''' <summary>
  ''' Same as FormataData with a compact default pattern and no separators.
  ''' </summary>
  Public Function FormataDataSB(Data As String, Optional Formato As String = "ddMMyyyy") As String
    If Data <> "" Then
      Return Format(Date.Parse(Data), Formato)
    Else
      Return Data
    End If
  End Function

  ''' <summary>
  ''' Same parse rules as FormataData, with a default pattern that includes seconds.
  ''' </summary>
  Public Function FormataDataHora(DataHora As String, Optional Formato As String = "dd/MM/yyyy HH:mm:ss") As String
    If DataHora <> "" Then
      Return Format(Date.Parse(DataHora), Formato)
    Else
      Return DataHora
    End If
  End Function

  ''' <summary>
  ''' Branches are tested in order and the first match wins. The N masks use CInt, so non-numeric
  ''' text throws and values beyond the Integer range overflow. N9 pads to nine digits as well. In
  ''' the C masks the extra '#' characters do not change the grouping size, which comes from the
  ''' culture. Date masks apply only when the text, without spaces, is long enough; shorter text
  ''' falls through and is returned unchanged.
  ''' </summary>
  Public Function FormataTexto(Texto As String, Optional Mascara As String = "") As String
    '=========================================================================
    ' Mascaras Númericas
    '=========================================================================
    'N2 ou ## -> Formata para 2 digitos com o Zero à esquerda
    'N3 ou ### -> Formata para 3 digitos com o Zero à esquerda
    'N4 ou #### -> Formata para 4 digitos com o Zero à esquerda
    'N5 ou ##### -> Formata para 5 digitos com o Zero à esquerda
    'N6 ou ###### -> Formata para 6 digitos com o Zero à esquerda
    'N7 ou ####### -> Formata para 7 digitos com o Zero à esquerda
    'N8 ou ######## -> Formata para 8 digitos com o Zero à esquerda
    '=========================================================================
    'C2 -> Formata para 2 casas decimais
    'C3 -> Formata para 3 casas decimais
    'C4 -> Formata para 4 casas decimais
    'C5 -> Formata para 5 casas decimais
    'C6 -> Formata para 6 casas decimais
    '=========================================================================
    'T -> Formata como DataHora
    'D -> Formata como Data dd/MM/yy
    'D4 -> Formata como Data dd/MM/yyyy
    'H -> Formata como Hora HH:mm
    '=========================================================================

    If Trim(Texto) = "" Then
      Return ""
    ElseIf Left(Mascara, 2) = "N2" Or Mascara = "##" Then
      Return Format(CInt(Texto), "00")
    ElseIf Left(Mascara, 2) = "N3" Or Mascara = "###" Then
      Return Format(CInt(Texto), "000")
    ElseIf Left(Mascara, 2) = "N4" Or Mascara = "####" Then
      Return Format(CInt(Texto), "0000")
    ElseIf Left(Mascara, 2) = "N5" Or Mascara = "#####" Then
      Return Format(CInt(Texto), "00000")
    ElseIf Left(Mascara, 2) = "N6" Or Mascara = "######" Then
      Return Format(CInt(Texto), "000000")
    ElseIf Left(Mascara, 2) = "N7" Or Mascara = "#######" Then
      Return Format(CInt(Texto), "0000000")
    ElseIf Left(Mascara, 2) = "N8" Or Mascara = "########" Then
      Return Format(CInt(Texto), "00000000")
    ElseIf Left(Mascara, 2) = "N9" Or Mascara = "#########" Then
      Return Format(CInt(Texto), "000000000")
    ElseIf Left(Mascara, 2) = "C2" Then 'Formata valor para, 2 casas decimais
      Return Format(CDbl(Texto), "#,##0.00")
    ElseIf Left(Mascara, 2) = "C3" Then 'Formata valor para, 3 casas decimais
      Return Format(CDbl(Texto), "#,###0.000")
    ElseIf Left(Mascara, 2) = "C4" Then 'Formata valor para, 4 casas decimais
      Return Format(CDbl(Texto), "#,####0.0000")
    ElseIf Left(Mascara, 2) = "C5" Then 'Formata valor para, 5 casas decimais
      Return Format(CDbl(Texto), "#,#####0.00000")
    ElseIf Left(Mascara, 2) = "C6" Then 'Formata valor para, 6 casas decimais
      Return Format(CDbl(Texto), "#,######0.000000")
    ElseIf Left(Mascara, 1) = "T" And Len(Replace(Texto, " ", "")) >= 8 Then 'Formata data como DataHora dd/MM/yy HH:mm
      Return Format(CDate(Texto), "dd/MM/yy HH:mm")
    ElseIf Left(Mascara, 2) = "D4" And Len(Replace(Texto, " ", "")) >= 10 Then 'Formata data como dd/MM/yyyy
      Return Format(CDate(Texto), "dd/MM/yyyy")
    ElseIf Left(Mascara, 1) = "D" And Len(Replace(Texto, " ", "")) >= 8 Then 'Formata data como dd/MM/yy
      ' Reached for "D4" masks as well when the text is shorter than 10 characters, because "D4"
      ' also starts with "D". Such text is then formatted with a two-digit year.
      Return Format(CDate(Texto), "dd/MM/yy")
    ElseIf Left(Mascara, 1) = "H" And Len(Replace(Texto, " ", "")) >= 8 Then 'Formata como hora HH:mm
      Return Format(CDate(Texto), "HH:mm")
    Else
      Return Texto
    End If
  End Function

#Region "FormatarCampos/Doc"

  ''' <summary>
  ''' Expects digits only. An 11-character value becomes ###.###.###-##, so "12345678901" gives
  ''' "123.456.789-01". A 14-character value becomes ##.###.###/####-##. Other lengths, including
  ''' text that is already formatted, are returned unchanged.
  ''' </summary>
  Public Function FormatarCPFCNPJ(Numero As String) As String
    If Not String.IsNullOrEmpty(Numero) Then

      If Len(Numero) = 11 Then
        Return Numero.Substring(0, 3) & "." & Numero.Substring(3, 3) & "." & Numero.Substring(6, 3) & "-" & Numero.Substring(9, 2)
      ElseIf Len(Numero) = 14 Then
        Return Numero.Substring(0, 2) & "." & Numero.Substring(2, 3) & "." & Numero.Substring(5, 3) & "/" & Numero.Substring(8, 4) & "-" & Numero.Substring(12, 2)
      Else
        Return Numero
      End If

    Else
      Return ""
    End If
  End Function

  ''' <summary>
  ''' Removes spaces and '+'. Then 10 digits become (AA)NNNN-NNNN, so "1234567890" gives
  ''' "(12)3456-7890", and 11 digits put five digits before the dash. For 12 and 13 digits the first
  ''' two are skipped before the same layout is applied. Other lengths come back only stripped. No
  ''' return type is declared, so the result is an Object.
  ''' </summary>
  Public Function FormataTelefone(Telefone As String)
    If Not String.IsNullOrEmpty(Telefone) Then
      Dim vsTelefone As String = Trim(Telefone.Replace(" ", "")).Replace("+", "")

      If Len(vsTelefone) = 10 Then
        vsTelefone = String.Format("({0}){1}-{2}", Left(vsTelefone, 2), Mid(vsTelefone, 3, 4), Right(vsTelefone, 4))
      ElseIf Len(vsTelefone) = 11 Then
        vsTelefone = String.Format("({0}){1}-{2}", Left(vsTelefone, 2), Mid(vsTelefone, 3, 5), Right(vsTelefone, 4))
      ElseIf Len(vsTelefone) = 12 Then
        vsTelefone = String.Format("({0}){1}-{2}", Mid(vsTelefone, 3, 2), Mid(vsTelefone, 5, 4), Right(vsTelefone, 4))
      ElseIf Len(vsTelefone) = 13 Then
        vsTelefone = String.Format("({0}){1}-{2}", Mid(vsTelefone, 3, 2), Mid(vsTelefone, 5, 5), Right(vsTelefone, 4))
      End If

      Return vsTelefone
    Else
      Return ""
    End If
  End Function

  ''' <summary>
  ''' A 13-character value such as "(12)3456-7890" gets a space after the fourth character: "(12)
  ''' 3456-7890". For 14 characters the Left and Mid parts rejoin into the same string.
  ''' </summary>
  Public Function FormataFone(Telefone As String) As String
    If Not String.IsNullOrEmpty(Telefone) Then
      If Len(Telefone) = 14 Then
        Return Left(Telefone, 4) & Mid(Telefone, 5)
      ElseIf Len(Telefone) = 13 Then
        Return Left(Telefone, 4) & " " & Mid(Telefone, 5)
      Else
        Return Telefone
      End If
    Else
      Return ""
    End If
  End Function

#End Region

  Public Function FirstLetterUpper(Texto As String) As String
    ' ToTitleCase leaves words that are entirely uppercase as they are. TitleCase below lowercases
    ' the text first to avoid that.
    Return CultureInfo.CurrentCulture.TextInfo.ToTitleCase(Texto)
  End Function

  ''' <summary>
  ''' Converte um Valor em Decimal para Extenso.
  ''' </summary>
  Private Function ExtensoNumero(number As Decimal) As String
    ' Spells the integer part recursively. Every piece ends in a space so that pieces can be
    ' chained, and 0 returns "" so that callers supply their own word for zero. For example, 1234
    ' becomes "Mil, " plus the words for 234, giving "Mil, Duzentos e Trinta e Quatro ", and 2100
    ' becomes "Dois Mil e Cem ". Int takes the floor before the sign is handled.
    Try
      number = Int(number)

      Select Case number
        Case Is < 0
          Return "-" & ExtensoNumero(Decimal.Negate(number))
        Case 0
          Return ""
        Case 1 To 19
          Dim vals = New String() {"Um", "Dois", "Três", "Quatro", "Cinco", "Seis", "Sete", "Oito", "Nove", "Dez", "Onze", "Doze", "Treze", "Quatorze", "Quinze", "Dezesseis", "Dezessete", "Dezoito", "Dezenove"}
          ' Values 1 to 19 index the table directly, so 7 maps to index 6.
          Return vals(Decimal.Subtract(number, 1)) & " "
        Case 20 To 99
          Dim vals = New String() {"Vinte", "Trinta", "Quarenta", "Cinquenta", "Sessenta", "Setenta", "Oitenta", "Noventa"}
          If number Mod 10 = 0 Then
            ' Integer division picks the tens word: 45\10-2 gives index 2, and the remainder 5 is
            ' spelled after " e ".
            Return vals(CLng(number) \ 10 - 2) & " "
          Else
            Return vals(CLng(number) \ 10 - 2) & " e " & ExtensoNumero(number Mod 10)
          End If
        Case 100
          ' Exactly 100 is a word of its own; 101 to 199 use "Cento" from the table below.
          Return "Cem "
        Case 101 To 999
          Dim vals = New String() {"Cento", "Duzentos", "Trezentos", "Quatrocentos", "Quinhentos", "Seiscentos", "Setecentos", "Oitocentos", "Novecentos"}
          If number Mod 100 = 0 Then
            Return vals(CLng(number) \ 100 - 1) & " "
          Else
            Return vals(CLng(number) \ 100 - 1) & " e " & ExtensoNumero(number Mod 100)
          End If
        Case 1000 To 1999
          ' Remainders of up to 100 are joined with " e " and larger ones with a comma, so 1050
          ' gives "Mil e Cinquenta " and 1234 gives "Mil, ...".
          Select Case number Mod 1000
            Case 0
              Return "Mil "
            Case Is <= 100
              Return "Mil e " & ExtensoNumero(number Mod 1000)
            Case Else
              Return "Mil, " & ExtensoNumero(number Mod 1000)
          End Select
        Case 2000 To 999999
          Select Case number Mod 1000
            Case 0
              ' The thousands count is spelled recursively before "Mil", so 25000 gives "Vinte e
              ' Cinco Mil ".
              Return ExtensoNumero(CLng(number) \ 1000) & "Mil "
            Case Is <= 100
              Return ExtensoNumero(CLng(number) \ 1000) & "Mil e " & ExtensoNumero(number Mod 1000)
            Case Else
              Return ExtensoNumero(CLng(number) \ 1000) & "Mil, " & ExtensoNumero(number Mod 1000)
          End Select
        Case 1000000 To 1999999
          Select Case number Mod 1000000
            Case 0
              Return "Um Milhão "
            Case Is <= 100
              ' Here the quotient is always 1, so the recursive call produces "Um " and matches
              ' the wording of the zero-remainder case.
              Return ExtensoNumero(CLng(number) \ 1000000) & "Milhão e " & ExtensoNumero(number Mod 1000000)
            Case Else
              Return ExtensoNumero(CLng(number) \ 1000000) & "Milhão, " & ExtensoNumero(number Mod 1000000)
          End Select
        Case 2000000 To 999999999
          Select Case number Mod 1000000
            Case 0
              Return ExtensoNumero(CLng(number) \ 1000000) & "Milhões "
            Case Is <= 100
              Return ExtensoNumero(CLng(number) \ 1000000) & "Milhões e " & ExtensoNumero(number Mod 1000000)
            Case Else
              Return ExtensoNumero(CLng(number) \ 1000000) & "Milhões, " & ExtensoNumero(number Mod 1000000)
          End Select
        Case 1000000000 To 1999999999
          Select Case number Mod 1000000000
            Case 0
              Return "Um Bilh" & ChrW(227) & "o "
            Case Is <= 100
              Return ExtensoNumero(CLng(number) \ 1000000000) & "Bilh" & ChrW(227) & "o e " & ExtensoNumero(number Mod 1000000000)
            Case Else
              Return ExtensoNumero(CLng(number) \ 1000000000) & "Bilh" & ChrW(227) & "o, " & ExtensoNumero(number Mod 1000000000)
          End Select
        ' Two billion and above. Values beyond the Long range make CLng throw, and the Catch then
        ' returns "".
        Case Else
          Select Case number Mod 1000000000
            Case 0
              Return ExtensoNumero(CLng(number) \ 1000000000) & "Bilh" & ChrW(245) & "es "
            Case Is <= 100
              Return ExtensoNumero(CLng(number) \ 1000000000) & "Bilh" & ChrW(245) & "es e " & ExtensoNumero(number Mod 1000000000)
            Case Else
              Return ExtensoNumero(CLng(number) \ 1000000000) & "Bilh" & ChrW(245) & "es, " & ExtensoNumero(number Mod 1000000000)
          End Select
      End Select
    Catch ex As Exception
      ' Any failure at any level of the recursion yields "" for that level.
      Return ""
    End Try
  End Function

  Public Function ExtensoValor(Valor As Double) As String
    ' Converts to Decimal so that the cents can be split off exactly in NumeroToExtenso.
    Return NumeroToExtenso(Convert.ToDecimal(Valor))
  End Function

  Public Function HTMLXmlEncode(ConteudoXML As String) As String
    ' "&" is escaped first so that the ampersands added by the later entities are not escaped
    ' again. "a<b & 'c'" becomes "a&lt;b &amp; &apos;c&apos;".
    If Not String.IsNullOrEmpty(ConteudoXML) Then

      ConteudoXML = ConteudoXML.Replace("&", "&amp;").Replace("""", "&quot;").Replace("'", "&apos;").Replace("<", "&lt;").Replace(">", "&gt;")

      Return ConteudoXML
    Else
      Return ""
    End If

  End Function

  ''' <summary>
  ''' Builds a numeric format mask with as many optional and required decimal digits as requested: 3
  ''' gives "#,###0.000" and 2 gives "#,##0.00". A count below MinDecimais is set to 2, whatever the
  ''' value of MinDecimais.
  ''' </summary>
  Public Function MontaDecimais(CasasDecimais As Integer, Optional MinDecimais As Integer = 2) As String
    If MinDecimais > 0 And CasasDecimais < MinDecimais Then
      CasasDecimais = 2
    End If

    Dim Decimais As String = New String("#", CasasDecimais)
    Dim Decimais2 As String = New String("0", CasasDecimais)

    Return "#," & Decimais & "0." & Decimais2
  End Function

  ''' <summary>
  ''' Fits trimmed text into a fixed width, truncating it to Tamanho. Alinhamento 0 pads on the
  ''' right and 2 pads on the left. Alinhamento 1 adds only half the spare space on the left; the
  ''' Double result is rounded when passed to Space, so width 10 with "abc" gets 4 spaces, and no
  ''' padding is added on the right. Other alignments, or a width of 0 or less, return the text
  ''' untrimmed.
  ''' </summary>
  Public Function MontaLinha(Tamanho As Single, Texto As String, Optional Alinhamento As Single = 0) As String
    If Alinhamento = 0 And Tamanho > 0 Then
      Return Left(Trim(Texto), Tamanho) & Space(Tamanho - Len(Left(Trim(Texto), Tamanho)))
    ElseIf Alinhamento = 1 And Tamanho > 0 Then
      Return Space((Tamanho - Len(Left(Trim(Texto), Tamanho))) / 2) & Left(Trim(Texto), Tamanho)
    ElseIf Alinhamento = 2 And Tamanho > 0 Then
      Return Space(Tamanho - Len(Left(Trim(Texto), Tamanho))) & Left(Trim(Texto), Tamanho)
    Else
      Return Texto
    End If
  End Function

  Public Function MontaLinha2(Tamanho As Single, Texto1 As String, Texto2 As String) As String

    If Tamanho > Len(Texto1) And Tamanho > 0 Then
      ' Texto2 is right-aligned in the width left after Texto1. Width 20 with "Total:" and "12,50"
      ' gives "Total:" followed by 9 spaces and "12,50".
      Return Texto1 & MontaLinha(Tamanho - Len(Texto1), Texto2, 2)
    Else
      ' When Texto1 already fills the width, the two texts are joined with one space and the line
      ' goes past Tamanho.
      Return Texto1 & " " & Texto2
    End If

  End Function

  ''' <summary>
  ''' Only joins the fragments with commas and wraps them in braces. Each argument must already be a
  ''' complete "key":value pair with its own quoting, so passing "\"a\":1" and "\"b\":2" gives
  ''' {"a":1,"b":2}.
  ''' </summary>
  Public Function MontarJson(ParamArray CamposValores As String()) As String
    Dim strBuilder As StringBuilder = New StringBuilder()

    For Each str As String In CamposValores
      If strBuilder.Length > 0 Then strBuilder.Append(",")
      strBuilder.Append(str)
    Next

    Return "{" & strBuilder.ToString() & "}"
  End Function

  Public Function NumeroToExtenso(number As Decimal) As String
    ' The cents are the fractional part times 100, rounded half-to-even. For 12.345 that is 34.5,
    ' which rounds to 34, giving "Doze Reais e Trinta e Quatro centavos". A whole value of 1 uses
    ' the singular "Um Real", and 0 reais with cents gives only the cents text.
    Try
      'Se valor for ZERO
      If number = 0 Then Return "Zero Reais"

      'Identifica quantos centavos
      Dim intCent = Convert.ToInt32(Decimal.Round(Decimal.Multiply(Decimal.Subtract(number, Int(number)), 100), MidpointRounding.ToEven))
      ' Truncated only after the cents were taken from the original value, so that ExtensoNumero
      ' spells just the reais.
      number = Int(number)

      If intCent > 0 Then
        If number = 1 Then
          Return "Um Real" & " e " & ExtensoNumero(intCent) & "centavos"
        ElseIf number = 0 Then
          Return ExtensoNumero(intCent) & "centavos"
        Else
          Return ExtensoNumero(Convert.ToDecimal(number)) & "Reais" & " e " & ExtensoNumero(intCent) & "centavos"
        End If
      Else
        If number = 1 Then
          Return "Um Real"
        Else
          Return ExtensoNumero(Convert.ToDecimal(number)) & "Reais"
        End If
      End If
    Catch ex As Exception
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' Returns the 1-based position of Caracter, or 0 when it is absent. For "a.b.c" and "." the
  ''' result is 2, or 4 with UltimaOcorrencia. The comparison is against one character at a time, so
  ''' a Caracter longer than one character never matches.
  ''' </summary>
  Public Function PosicaoString(Texto As String, Caracter As String, Optional UltimaOcorrencia As Boolean = False) As Single
    PosicaoString = 0
    If Len(Texto) > 0 Then
      Dim i As Integer
      For i = 1 To Len(Texto)
        If Mid(Texto, i, 1) = Caracter Then
          PosicaoString = i
          If Not UltimaOcorrencia Then Exit For
        End If
      Next
    End If
  End Function

  Public Function RetiraPontos(Texto As String, Optional RetirarEspacos As Boolean = False) As String
    ' Removes the punctuation used in document and phone masks, so "123.456.789-01" gives
    ' "12345678901". Spaces stay unless RetirarEspacos is set.
    RetiraPontos = Texto.Replace("(", "").Replace(")", "").Replace(".", "").Replace("/", "").Replace("-", "").Replace("_", "").Replace(",", "").Replace(";", "").Replace(":", "")

    If RetirarEspacos Then
      RetiraPontos = RetiraEspacos(RetiraPontos)
    End If
  End Function

  Public Function RetiraAcentos(Texto As String) As String
    ' The two constants are aligned position by position: the index InStr finds in Acento selects
    ' the replacement at the same index in SemAcento.
    Const Acento As String = "ÀÁÂÃÄÅÇÈÉÊËÌÍÎÏÒÓÔÕÖÙÚÛÜàáâãäåçèéêëìíîïòóôõöùúûü" 'Caracteres com acento
    Const SemAcento As String = "AAAAAACEEEEIIIIOOOOOUUUUaaaaaaceeeeiiiiooooouuuu" 'Caracteres sem acento
    Dim x As Integer, Tam As Integer, ch As Byte

    Try
      If Trim(Texto) <> "" Then
        Tam = Len(Texto)

        For x = 1 To Tam
          ch = InStr(1, Acento, Mid(Texto, x, 1))
          If ch > 0 Then
            ' The Mid statement replaces the character in place in the local ByVal copy, so "Ação"
            ' becomes "Acao" without affecting the caller's variable.
            Mid(Texto, x, 1) = Mid(SemAcento, ch, 1)
          End If
        Next
      End If
    Catch ex As IO.IOException
      GravarLogEx("logFuncoes", "RetiraAcentos", ex)
    End Try

    Return Texto
  End Function

  ''' <summary>
  ''' Retira espaços de qualquer lado da String |usando TRIM| e espaços internos.
  ''' </summary>
  Public Function RetiraEspacos(Texto As String) As String
    ' Removes only the space character; tabs and line breaks are kept.
    RetiraEspacos = Replace(Trim(Texto), " ", "")
  End Function

  ''' <summary>
  ''' Retira todos os Zeros esquerda da String.
  ''' </summary>
  Public Function RemoveZerosEsquerda(Texto As String) As String
    ' Returns the text from the first character that is not '0'. "000120" gives "120", while "000"
    ' and "" both give "", not "0".
    Dim Retorno As String = ""
    For i As Integer = 1 To Len(Texto)
      If Mid(Texto, i, 1) <> "0" Then
        Retorno = Mid(Texto, i)
        Exit For
      End If
    Next

    Return Retorno
  End Function

  Public Function RepeatStr(Texto As String, Qtde As Integer) As String
    ' The String argument is converted to a Char, so only its first character is repeated. A
    ' negative Qtde throws, which is why the FormataValor functions pad only when the target width
    ' is larger than the text.
    Return New String(Texto, Qtde)
  End Function

  ''' <summary>
  ''' Stretches the image to exactly width by height without keeping the aspect ratio, using
  ''' high-quality bicubic sampling. The source image is not changed; the caller owns the new Bitmap
  ''' and should dispose it.
  ''' </summary>
  Public Function ResizeImage(img As Image, width As Integer, height As Integer) As Image
    Dim Bitmap = New Bitmap(width, height)

    Using g As Graphics = Graphics.FromImage(Bitmap)
      g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
      g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
      g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality

      g.DrawImage(img, New Rectangle(0, 0, width, height))
    End Using

    Return Bitmap
  End Function

  Public Function ReplaceVariaveisData(Texto As String) As String
    ' Values are not zero-padded, so day 5 becomes "5". The VB Replace used here compares
    ' case-sensitively, so "[dia]" is left alone.
    Texto = Replace(Texto, "[DIA]", Date.Now.Day)
    Texto = Replace(Texto, "[MES]", Date.Now.Month)
    Texto = Replace(Texto, "[ANO]", Date.Now.Year)
    Return Texto
  End Function

  Public Function ReplaceMySQLFieldTypes(Texto As String) As String
    ' Replaces substrings in order, so anything that contains "Int32", such as "UInt32", is
    ' changed as well.
    Return Texto.Replace("String", "VarChar").Replace("SByte", "TinyInt").Replace("Int32", "Int")
  End Function

  Public Function ConverterUTCToLocal(DataHora As String) As String
    Dim data As DateTime
    Dim dia As DateTime
    Dim valor As String

    ' Removing "Z" makes DateTime.Parse return an Unspecified kind, which ToLocalTime treats as
    ' UTC; the result is therefore shifted to local time. The Date is turned into a String with
    ' the current culture's general format.
    data = DateTime.Parse(DataHora.Replace("Z", ""))
    dia = data.ToLocalTime()
    valor = dia

    Return valor
  End Function

  Public Function ConverteSegundos(Segundos As Integer) As String
    ' Builds a TimeSpan from ticks (10,000,000 per second). Only the hour and minute components
    ' are shown and the seconds are dropped. 3725 gives "1:02" and 125 gives "02". Because
    ' ts.Hours excludes whole days, 90000 seconds gives "1:00".
    Dim ts As New TimeSpan(10000000L * Segundos)
    Dim Horas As String = ts.Hours.ToString("0")
    Dim Minutos As String = ts.Minutes.ToString("00")
    Dim segun As String = ts.Seconds.ToString("00")

    If Horas > 0 Then
      Return Horas & ":" & Minutos
    Else
      Return Minutos
    End If
  End Function

  ''' <summary>
  ''' Produces a quoted yyyyMMdd literal or the unquoted word Null. CDate parses with the current
  ''' culture.
  ''' </summary>
  Public Function sqlDate(Data As String) As String
    If Trim(Data) <> "" Then

      ' Removing '/' and '_' detects an empty masked input such as "__/__/____" and treats it as
      ' Null.
      If Trim(Replace(Replace(Data, "/", ""), "_", "")) = "" Then
        Return "Null"
      Else
        If InStr(Data, "'") Then
          Return "" & Format(CDate(Data), "yyyyMMdd") & ""
        Else
          Return "'" & Format(CDate(Data), "yyyyMMdd") & "'"
        End If
      End If

    End If
    Return "Null"
  End Function

  ''' <summary>
  ''' Modifica a string da Expression do Campo para o Valor de Data 
  ''' Isso ocorre porque o 'sqlDate()' retorna uma data já formatada 'yyyyMMdd' porém o Campo pode não ser de Data. Com esse método, o Campo é modificado para '%Y%m%d' também, garantindo o correto funcionamento da Expression com Datas 
  ''' </summary>
  Public Function sqlDateExp(Field As String, Expression As String, Data As String) As String
    ' The field is formatted with the same yyyyMMdd layout so that the comparison is between
    ' strings in the same layout. Field "dt" with Expression ">=" gives
    ' "date_format(dt,'%Y%m%d')>=" followed by the sqlDate result, or ">=Null" when Data is blank.
    Return "date_format(" & Field & ",'%Y%m%d')" & Expression & sqlDate(Data)
  End Function

  Public Function sqlDateTime(DataHora As Object) As String
    ' Accepts a Date or any text that IsDate recognises; everything else, including Nothing, gives
    ' Null.
    If IsDate(DataHora) Then
      If InStr(DataHora, "'") Then
        Return "" & Format(CDate(DataHora), "yyyy-MM-dd HH:mm:ss") & ""
      Else
        Return "'" & Format(CDate(DataHora), "yyyy-MM-dd HH:mm:ss") & "'"
      End If
    End If
    Return "Null"
  End Function
  Public Function sqlDateTime2(Data As Object, HoraMinuto As String) As String
    If IsDate(Data) Then
      ' The date part comes from Data and the time is taken verbatim from HoraMinuto, which is
      ' expected as "HH:mm", so "08:30" becomes "08:30:00". HoraMinuto is not checked.
      Return "'" & Format(CDate(Data), "yyyy-MM-dd") & " " & HoraMinuto & ":00'"
    End If
    Return "Null"
  End Function

  Public Function sqlDateTimeTMZ(DataHoraTMZ As String) As String
    'Converte data para o padrão SQL de Banco de Dados
    Return Replace(Left(DataHoraTMZ, 10), "-", "") & Replace(Mid(DataHoraTMZ, 12, 8), ":", "")
  End Function

  ''' <summary>
  ''' With a comma present, the input is read as ',' for decimals and '.' for thousands, so
  ''' "1.234,56" gives "'1234.56'". Without a comma the text is quoted as it is. Blank input gives
  ''' the unquoted literal 0.00.
  ''' </summary>
  Public Function sqlDecimal(Valor As String) As String
    If Trim(Valor) <> "" Then

      If InStr(Valor, ",") Then
        If InStr(Valor, "'") Then
          Return "" & Valor.Replace(".", "").Replace(",", ".") & ""
        End If
        Return "'" & Valor.Replace(".", "").Replace(",", ".") & "'"
      Else
        If InStr(Valor, "'") Then
          Return "" & Valor & ""
        End If
        Return "'" & Valor & "'"
      End If

    End If
    Return "0.00"
  End Function

  Public Function sqlDecimalJson(Valor As String) As String
    If Trim(Valor) <> "" Then
      ' Unquoted variant for JSON numbers. Every '.' is dropped, so the input is expected in
      ' comma-decimal form.
      Return Valor.Replace(".", "").Replace(",", ".")
    End If
    Return "0.00"
  End Function

  ''' <summary>
  ''' With the default "," separator, dots become commas ("1234.56" gives "1234,56"). With any other
  ''' separator, the comma-decimal form is converted to dot-decimal as in sqlDecimalJson. Blank
  ''' input gives "0".
  ''' </summary>
  Public Function sqlDecimalXML(Valor As String, Optional Separator As String = ",") As String
    If Trim(Valor) <> "" Then
      If Separator = "," Then
        Return Valor.Replace(".", ",")
      Else
        Return Valor.Replace(".", "").Replace(",", ".")
      End If
    End If
    Return "0"
  End Function

  ''' <summary>
  ''' Instrução para somente a Data da Var Data em formato yyyy-MM-dd para JSON.
  ''' </summary>
  Public Function sqlDateJson(Data As Object) As String
    ' Gated by IsDate; anything that is not a date gives an empty string rather than Null.
    If IsDate(Data) Then
      Return Format(Data, "yyyy-MM-dd")
    End If
    Return ""
  End Function

  ''' <summary>
  ''' Instrução de Data e Hora para JSON.
  ''' </summary>
  ''' <param name="DataHora">Conteúdo de data para formatar.</param>
  Public Function sqlDateTimeJson(DataHora As Object) As String
    If IsDate(DataHora) Then
      ' 'T' is not a date format specifier, so it is copied as a literal separator between date
      ' and time.
      Return Format(DataHora, "yyyy-MM-ddTHH:mm:ss")
    End If
    Return ""
  End Function

  Public Function sqlString(Texto As String) As String
    ' Wraps the text in single quotes without escaping, so embedded quotes must already be
    ' handled, for example by TrataTextoSQL. Whitespace-only text becomes '' and its spaces are
    ' lost.
    If Trim(Texto) = "" Then
      Return "''"
    Else
      Return "'" & Texto & "'"
    End If
  End Function

  ''' <summary>
  ''' String arguments bind to the overload above. This one serves other objects and turns them into
  ''' text through the &amp; operator.
  ''' </summary>
  Public Function sqlString(Texto As Object) As String
    If IsNothing(Texto) Then
      Return "''"
    Else
      Return "'" & Texto & "'"
    End If
  End Function

  ''' <summary>
  ''' All-digit text is taken whole. Otherwise the text up to the first space is kept, so "123 kg"
  ''' gives 123. The String result is converted to Double when returned. ValidarNumero accepts blank
  ''' input, so the blank check below supplies DefaultIfNull.
  ''' </summary>
  Public Function sqlNumber(Texto As String, Optional DefaultIfNull As Double = 0) As Double
    Dim tam As Integer

    If ValidarNumero(Texto) Then
      tam = Len(Texto)
    Else
      tam = Len(Trim(Left(Texto, InStr(1, Texto, " "))))
    End If

    If Trim(Texto) <> "" Then
      Return Left(Texto, tam)
    Else
      Return DefaultIfNull
    End If
  End Function

  ''' <summary>
  ''' Keeps only ASCII digits, so "(12) 3456-7890" gives "1234567890". When no digits remain,
  ''' DefaultIfNull is returned if it is non-empty.
  ''' </summary>
  Public Function SoNumeros(Texto As String, Optional DefaultIfNull As String = "") As String
    Dim Retorno As String = ""

    For i = 1 To Len(Texto)
      If InStr("0123456789", Mid(Texto, i, 1)) > 0 Then
        Retorno = Retorno & Mid(Texto, i, 1)
      End If
    Next

    If Trim(Retorno) = "" And DefaultIfNull <> "" Then
      Retorno = DefaultIfNull
    End If

    Return Retorno
  End Function

  Public Function TrataTextoSQL(Texto As Object, Optional TamanhoMax As Integer = 0, Optional Upper As Boolean = False) As String
    'Não pode retirar os acentos salvar diretamente o conteúdo em UTF8
    'Retirar os caracteres de controle \ e '

    Dim Retorno As String = Replace(Replace(Replace(Texto, "\", "\\"), "'", "\'"), "*", "\*")

    If TamanhoMax > 0 Then
      Retorno = Left(Retorno, TamanhoMax)
    End If

    If Upper Then
      Return UCase(Retorno)
    Else
      Return Retorno
    End If
  End Function

  Public Function TrataTextoXML(Texto As Object, Optional TamanhoMax As Integer = 0, Optional Upper As Boolean = False) As String
    ' The order is trim, strip accents, turn each CRLF pair into ";", then encode the XML
    ' entities. A lone LF or CR is kept. Truncation counts the characters of the encoded entities.
    Dim Retorno As String = HTMLXmlEncode(Replace(RetiraAcentos(Trim(Texto)), vbCrLf, ";"))

    If TamanhoMax > 0 Then
      Retorno = Left(Retorno, TamanhoMax)
    End If

    If Upper Then
      Return UCase(Retorno)
    Else
      Return Retorno
    End If
  End Function

  Public Function TrataTextoJson(Texto As Object, Optional TamanhoMax As Integer = 0, Optional Upper As Boolean = False) As String
    ' Removes double quotes, commas, '=' and backslashes instead of escaping them, so a value such
    ' as a "b", c becomes a b c.
    Dim Retorno As String = Replace(Replace(Replace(Replace(Texto, """", ""), ",", ""), "=", ""), "\", "")

    If TamanhoMax > 0 Then
      Retorno = Left(Retorno, TamanhoMax)
    End If

    If Upper Then
      Return UCase(Retorno)
    Else
      Return Retorno
    End If
  End Function

  ''' <summary>
  ''' Nothing and DBNull, as read from data rows, map to ValorIfNull. Any other object is converted
  ''' to a String implicitly on return.
  ''' </summary>
  Public Function TratarObjeto(Objeto As Object, Optional ValorIfNull As String = "") As String
    Try
      If IsNothing(Objeto) OrElse IsDBNull(Objeto) Then Return ValorIfNull
      Return Objeto
    Catch ex As NullReferenceException
      Return ValorIfNull
    End Try
  End Function

  ''' <summary>
  ''' Case-insensitive membership test on delimited text. An entry of the form key=value is compared
  ''' by its key, so "a=1,b,c=3" contains "c" but not "1". Entries are not trimmed, so "a, b" does
  ''' not contain "b". Empty input gives False.
  ''' </summary>
  Public Function InArray(TextoArray As String, Valor As String, Optional Delimitador As String = ",") As Boolean
    If TextoArray <> "" Then
      Dim Values() As String = Split(TextoArray, Delimitador)

      For i As Integer = 0 To UBound(Values)

        If InStr(1, Values(i), "=") > 0 Then
          If LCase(Left(Values(i), InStr(1, Values(i), "=") - 1)) = LCase(Valor) Then
            Return True
          End If
        ElseIf LCase(Values(i)) = LCase(Valor) Then
          Return True
        End If

      Next

    End If

    Return False
  End Function

  ''' <summary>
  ''' Returns the 0-based index of a case-insensitive match. 0 is returned both for a match in the
  ''' first position and for no match, and also when an exception occurs, such as a Nothing Texto.
  ''' </summary>
  Public Function ArrayIndice(TextoArray As String, Texto As String, Optional Delimitador As String = ";") As Integer
    Try
      Dim Values() As String = Split(TextoArray, Delimitador)

      For i As Integer = 0 To UBound(Values)
        If Values(i).ToLower = Texto.ToLower Then
          Return i
        End If
      Next

      Return 0
    Catch ex As Exception
      Return 0
    End Try
  End Function

  ''' <summary>
  ''' Returns the item at the 0-based index, or "" when the index is beyond the last item. A
  ''' negative index throws and is caught, also giving "".
  ''' </summary>
  Public Function ArrayTexto(TextoArray As String, Indice As Integer, Optional Delimitador As String = ";") As String
    Try
      Dim Values() As String = Split(TextoArray, Delimitador)

      If Indice <= UBound(Values) Then
        Return Values(Indice)
      End If

      Return ""
    Catch ex As Exception
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' True when any value equals Texto, ignoring case; an empty list gives False.
  ''' </summary>
  Public Function VerificaTextoArray(Texto As String, ParamArray Valores As String()) As Boolean
    For Each valor In Valores
      If LCase(valor.ToString) = LCase(Texto) Then
        Return True
      End If
    Next

    Return False
  End Function

  ''' <summary>
  ''' Truncates instead of rounding, and uses at least 2 decimals. 3.14159 formats as "3,141590000";
  ''' the comma is at 2, so the first 4 characters "3,14" are kept and converted back to 3.14. This
  ''' depends on a culture with ',' as the decimal separator.
  ''' </summary>
  Public Function TruncarValor(Valor As Double, Optional CasasDecimais As Integer = 2) As Double
    If CasasDecimais < 2 Then
      CasasDecimais = 2
    End If

    Dim Retorno As String = Format(Valor, "#########0.000000000").Replace(".", "")

    Return Left(Retorno, InStr(1, Retorno, ",") + CasasDecimais)
  End Function

  ''' <summary>
  ''' Returns the item at the 0-based index; an index beyond the last item throws. Text without the
  ''' separator is treated as a single item, so index 0 returns it whole and any other index returns
  ''' "".
  ''' </summary>
  Public Function SplitaTexto(Texto As String, Separador As String, Indice As Single) As String
    If InStr(Texto, Separador) > 0 Then
      Return Split(Texto, Separador)(Indice)
    Else
      If Indice = 0 Then
        Return Texto
      Else
        Return ""
      End If
    End If
  End Function

  Public Function RoundValor(Valor As Double, Optional CasasDecimais As Integer = 2) As Double
    If CasasDecimais < 2 Then
      CasasDecimais = 2
    End If

    ' Rounds half away from zero with at least 2 decimals, so 1.125 gives 1.13. Half-to-even
    ' rounding would give 1.12.
    Return Math.Round(Valor, CasasDecimais, MidpointRounding.AwayFromZero)
  End Function

#Region "Números"

  ''' <summary>
  ''' True for blank text or ASCII digits only; signs, separators and decimals fail.
  ''' </summary>
  Public Function ValidarNumero(Numero As String) As Boolean
    If Trim(Numero) = "" Then
      Return True
    End If

    Dim RegexInt As New Regex("^[0-9]+$")
    If RegexInt.IsMatch(Numero) Then
      Return True
    End If

    Return False
  End Function

#End Region

#End Region

#Region "Funções de Sistema"

  Public Sub GravarLog(methodbase As MethodBase, Textolog As String, Optional ExibeMsg As Boolean = False)
    ' Uses the declaring type's name as Origem, so the same routing rules apply to it, and the
    ' method name as Funcao. It is meant to be called with MethodBase.GetCurrentMethod().
    GravarLog(methodbase.DeclaringType.Name, methodbase.Name, Textolog, ExibeMsg)
  End Sub

  ''' <summary>
  ''' Grava Log de Mensagem de Erro de Desenvolvimento.
  ''' </summary>
  ''' <param name="Origem">Origem do Log de erro, se tiver '\' grava no caminho e nome do arquivo passado.</param>
  ''' <param name="Funcao">Função onde ocorreu o erro.</param>
  ''' <param name="Textolog">Texto de descrição do erro.</param>
  ''' <param name="ExibeMsg">Variável para exibir Msg modal para usuário.</param>
  Public Sub GravarLog(Origem As String, Funcao As String, Textolog As String, Optional ExibeMsg As Boolean = False)
    ' An Origem containing '\' is used as a full path with ".txt" appended; a single-element
    ' Path.Combine returns it unchanged. Otherwise the file goes in Logs_Diretorio, which must
    ' already exist. An Origem starting with "log" (any case) names the file unless Logs_Arquivo
    ' is set; any other Origem goes to Logs_Arquivo or logSistema.txt and is written in the line.
    ' StreamWriter in append mode creates a missing file.
    If InStr(Origem, "\") > 0 Then
      Using sw As StreamWriter = New StreamWriter(Path.Combine({Origem & ".txt"}), True)
        sw.WriteLine($"{DateTime.Now.ToString("dd/MM/yy HH:mm:ss")} | Log | {AppGlobals.App_Name} {AppGlobals.App_Version} | {Funcao} | {Textolog}")
        sw.Close()
      End Using

    ElseIf LCase(Left(Origem, 3)) = "log" Then
      Using sw As StreamWriter = New StreamWriter(Path.Combine(AppGlobals.Logs_Diretorio, IIf(AppGlobals.Logs_Arquivo <> "", AppGlobals.Logs_Arquivo & ".txt", Origem & ".txt")), True)
        sw.WriteLine($"{DateTime.Now.ToString("dd/MM/yy HH:mm:ss")} | Log | {AppGlobals.App_Name} {AppGlobals.App_Version} | {Funcao} | {Textolog}")
        sw.Close()
      End Using

    ElseIf Origem <> "" Then
      Using sw As StreamWriter = New StreamWriter(Path.Combine(AppGlobals.Logs_Diretorio, IIf(AppGlobals.Logs_Arquivo <> "", AppGlobals.Logs_Arquivo & ".txt", "logSistema.txt")), True)
        sw.WriteLine($"{DateTime.Now.ToString("dd/MM/yy HH:mm:ss")} | Log | {AppGlobals.App_Name} {AppGlobals.App_Version} | {Origem} | {Funcao} | {Textolog}")
        sw.Close()
      End Using
    Else
      Using sw As StreamWriter = New StreamWriter(Path.Combine(AppGlobals.Logs_Diretorio, IIf(AppGlobals.Logs_Arquivo <> "", AppGlobals.Logs_Arquivo & ".txt", "logSistema.txt")), True)
        sw.WriteLine($"{DateTime.Now.ToString("dd/MM/yy HH:mm:ss")} | Log | {AppGlobals.App_Name} {AppGlobals.App_Version} | {Funcao} | {Textolog}")
        sw.Close()
      End Using
    End If

    ' The in-memory list is filled after the file write, so a write that throws leaves no entry in
    ' it.
    AppGlobals.ListaLogs.Add(New AppGlobals.LogsDTO With {
                             .DataHora = DateTime.Now,
                             .Origem = Origem,
                             .Funcao = Funcao,
                             .TextoLog = Textolog})

    ' The modal box blocks the calling thread until the user closes it.
    If ExibeMsg Then
      MsgBox("Erro | " & Textolog, vbCritical, Origem & " (" & Funcao & ")")
    End If
  End Sub

  Public Sub GravarLogEx(methodbase As MethodBase, ex As Exception, Optional ExibeMsg As Boolean = False)
    ' MethodBase overload; it routes the same way as the string overload below.
    GravarLogEx(methodbase.DeclaringType.Name, methodbase.Name, ex, ExibeMsg)
  End Sub

  ''' <summary>
  ''' Grava Log de Mensagem de Erro de Desenvolvimento.
  ''' </summary>
  ''' <param name="Origem">Origem do Log de erro, se tiver '\' grava no caminho e nome do arquivo passado.</param>
  ''' <param name="Funcao">Função onde ocorreu o erro.</param>
  ''' <param name="ex">Texto ou Exception da exceção.</param>
  ''' <param name="ExibeMsg">Variável para exibir Msg modal para usuário.</param>
  Public Sub GravarLogEx(Origem As String, Funcao As String, ex As Exception, Optional ExibeMsg As Boolean = False)
    ' Same routing as GravarLog, with an "Err" tag and logErros.txt as the default file. The text
    ' is the chain of line numbers from LinhaErroEx, then " # " and the exception message.
    If InStr(Origem, "\") > 0 Then
      Using sw As StreamWriter = New StreamWriter(Path.Combine({Origem & ".txt"}), True)
        sw.WriteLine($"{DateTime.Now.ToString("dd/MM/yy HH:mm:ss")} | Err | {AppGlobals.App_Name} {AppGlobals.App_Version} | {Funcao} | {LinhaErroEx(ex)} # {ex.Message}")
        sw.Close()
      End Using

    ElseIf LCase(Left(Origem, 3)) = "log" Then
      Using sw As StreamWriter = New StreamWriter(Path.Combine(AppGlobals.Logs_Diretorio, IIf(AppGlobals.Logs_Arquivo <> "", AppGlobals.Logs_Arquivo & ".txt", Origem & ".txt")), True)
        sw.WriteLine($"{DateTime.Now.ToString("dd/MM/yy HH:mm:ss")} | Err | {AppGlobals.App_Name} {AppGlobals.App_Version} | {Funcao} | {LinhaErroEx(ex)} # {ex.Message}")
        sw.Close()
      End Using

    ElseIf Origem <> "" Then
      Using sw As StreamWriter = New StreamWriter(Path.Combine(AppGlobals.Logs_Diretorio, IIf(AppGlobals.Logs_Arquivo <> "", AppGlobals.Logs_Arquivo & ".txt", "logErros.txt")), True)
        sw.WriteLine($"{DateTime.Now.ToString("dd/MM/yy HH:mm:ss")} | Err | {AppGlobals.App_Name} {AppGlobals.App_Version} | {Origem} | {Funcao} | {LinhaErroEx(ex)} # {ex.Message}")
        sw.Close()
      End Using
    Else
      Using sw As StreamWriter = New StreamWriter(Path.Combine(AppGlobals.Logs_Diretorio, IIf(AppGlobals.Logs_Arquivo <> "", AppGlobals.Logs_Arquivo & ".txt", "logErros.txt")), True)
        sw.WriteLine($"{DateTime.Now.ToString("dd/MM/yy HH:mm:ss")} | Err | {AppGlobals.App_Name} {AppGlobals.App_Version} | {Origem} | {LinhaErroEx(ex)} # {ex.Message}")
        sw.Close()
      End Using
    End If

    ' The stored text is the message followed by the line-number chain, in the reverse of the
    ' order used in the file line.
    AppGlobals.ListaLogs.Add(New AppGlobals.LogsDTO With {
                             .DataHora = DateTime.Now,
                             .Origem = Origem,
                             .Funcao = Funcao,
                             .TextoLog = ex.Message & " " & LinhaErroEx(ex)})

    If ExibeMsg Then
      MsgBox("Erro | " & ex.Message, vbCritical, Origem & " (" & Funcao & ")")
    End If
  End Sub

  Public Function LinhaErroEx(ex As Exception) As String
    Dim st As System.Diagnostics.StackTrace = New System.Diagnostics.StackTrace(ex, True)
    Dim sf() As System.Diagnostics.StackFrame = st.GetFrames()
    Dim LinhaErro As String = ""

    For Each s As StackFrame In sf
      LinhaErro = Concat(LinhaErro, s.GetFileLineNumber.ToString(), "<")
    Next

    Return LinhaErro
  End Function

  ''' <summary>
  ''' Inserts a CRLF after every Tamanho characters. "abcdefg" with 3 gives "abc", break, "def",
  ''' break, "g", and LinhasTotal grows by 2. That is the number of breaks added to whatever the
  ''' caller passed in. A length that is an exact multiple ends with a break. Text no longer than
  ''' Tamanho is returned unchanged and the counter is not touched.
  ''' </summary>
  Public Function QuebrarTexto(Texto As String, Tamanho As Integer, Optional ByRef LinhasTotal As Integer = 0)
    Dim i, it As Integer
    Dim Retorno As String = ""

    If Len(Texto) > Tamanho Then

      For i = 1 To Len(Texto)
        Retorno = Retorno & Mid(Texto, i, 1)
        If it >= Tamanho - 1 Then
          it = 0
          Retorno = Retorno & vbCrLf
          LinhasTotal = LinhasTotal + 1
        Else
          it = it + 1
        End If
      Next

    Else

      Retorno = Texto

    End If

    Return Retorno
  End Function

  ''' <summary>
  ''' Seconds since the Unix epoch. ToUniversalTime treats Local and Unspecified values as local
  ''' time. The tick division gives a Double that the implicit Long conversion rounds to the nearest
  ''' second.
  ''' </summary>
  Public Function ConvertToUnixTime(data As DateTime) As Long
    Dim sTime = New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
    Dim unixTime = data.ToUniversalTime() - sTime
    Return unixTime.Ticks / TimeSpan.TicksPerSecond
  End Function

  ''' <summary>
  ''' For "code: name" text the trimmed part before the first ':' is returned, so "12: Item" gives
  ''' "12". Colon-free numeric text is returned whole, and anything else gives ValorIfNull.
  ''' </summary>
  Public Function GetCodigo(Valor As String, Optional ValorIfNull As String = "") As String
    Dim Retorno As String = ValorIfNull

    If InStr(Valor, ":") > 0 Then
      Retorno = Trim(Valor.Split(":")(0))
    ElseIf IsNumeric(Valor) Then
      Retorno = Valor
    End If

    Return Retorno
  End Function

  ''' <summary>
  ''' Returns only the second ':' segment, trimmed: "12: Item" gives "Item" and "a:b:c" gives "b".
  ''' </summary>
  Public Function GetNome(Valor As String, Optional ValorIfNull As String = "") As String
    Dim Retorno As String = ValorIfNull

    If InStr(Valor, ":") > 0 Then
      Retorno = Trim(Valor.Split(":")(1))
    End If

    Return Retorno
  End Function

  ''' <summary>
  ''' Scans linearly so that keys match regardless of case, which the dictionary's own indexer would
  ''' not do. A missing key gives "".
  ''' </summary>
  Public Function GetDictionaryValue(dicionario As Dictionary(Of String, String), Key As String) As String
    For Each Elemento As System.Collections.Generic.KeyValuePair(Of String, String) In dicionario
      If LCase(Elemento.Key) = LCase(Key) Then
        Return Elemento.Value
      End If
    Next

    Return ""
  End Function

  ''' <summary>
  ''' Pesquisa o Valor de uma Key no Dicionario e retorna o Valor correspondente.
  ''' </summary>
  ''' <param name="Dicionario">Dicionário | Lista de Items.</param>
  ''' <param name="Key">String da Key para pesquisar o Value dela.</param>
  ''' <param name="SplitIndex">Posição da Split caso o Value tenha Pipe '|' no Texto.</param>
  Public Function BuscarValorDicionario(Dicionario As Dictionary(Of String, String), Key As String, Optional SplitIndex As Integer = 0) As String
    ' For a value containing '|', "A|B|C" with SplitIndex 1 gives "B", and an index past the last
    ' part throws. A value without '|' is returned whole, whatever SplitIndex is.
    For Each linha As KeyValuePair(Of String, String) In Dicionario
      If LCase(linha.Key) = LCase(Key) Then
        If InStr(linha.Value, "|") Then
          Return linha.Value.Split("|")(SplitIndex)
        Else
          Return linha.Value
        End If
      End If
    Next

    Return ""
  End Function

  ''' <summary>
  ''' Modulo 11 check digit. The weights run from 2 to 9, starting at the rightmost digit and
  ''' restarting at 2. For "123": 3×2 + 2×3 + 1×4 = 16, 16 mod 11 = 5, and 11 − 5 = 6. Remainders 0
  ''' and 1 give 0. The function name is the accumulator and starts at 0. Text that is not numeric
  ''' returns 99 as a marker.
  ''' </summary>
  Public Function CalculoDV11(chave As String) As Integer
    Dim i, pondera, mult As Integer

    If Not IsNumeric(chave) Then
      Return 99
    End If

    pondera = 2
    For i = Len(chave) To 1 Step -1
      mult = Val(Mid(chave, i, 1)) * pondera
      pondera = pondera + 1
      If pondera > 9 Then
        pondera = 2
      End If
      CalculoDV11 = CalculoDV11 + mult
    Next i

    Dim resto As Integer = CalculoDV11 Mod 11

    Dim digverif As Integer = 11 - resto

    If resto = 0 Or resto = 1 Or digverif > 9 Then
      Return 0
    Else
      Return digverif
    End If
  End Function
  ''' <summary>
  ''' The text is lowercased before ToTitleCase so that all-caps words are converted too: "CASA
  ''' NOVA" becomes "Casa Nova". The culture is fixed to pt-BR. The length limit is checked against
  ''' the original text and the result is then trimmed. Nothing or "" is returned unchanged.
  ''' </summary>
  Public Function TitleCase(text As String, Optional maxlenght As Integer = 0) As String
    If Not String.IsNullOrEmpty(text) Then
      Dim culture = New CultureInfo("pt-BR")
      Dim textInfo As TextInfo = culture.TextInfo

      Dim ret = textInfo.ToTitleCase(text.ToLower)

      If maxlenght > 0 AndAlso text.Length > maxlenght Then
        ret = ret.Substring(0, maxlenght)
      End If

      Return ret.Trim()
    End If
    Return text
  End Function

  Public Function RetiraQuebraLinha(Texto As String, Optional Caracter As String = "\n")
    ' CRLF is replaced first so that a pair becomes one Caracter, not two. The default "\n" is a
    ' literal backslash followed by n, because VB strings have no escapes. Tabs become spaces and
    ' the result is trimmed.
    Return Trim(Replace(Replace(Replace(Replace(Replace(Texto, vbCrLf, Caracter), vbLf, Caracter), vbCr, Caracter), vbCrLf, Caracter), vbTab, " "))
  End Function

  Public Function CalcularDigitoEAN13(barcode As String) As Integer

    ' Only the first 12 characters are used: odd positions have weight 1 and even positions weight
    ' 3. Each must be a digit, or Int32.Parse throws; fewer than 12 characters throws an index
    ' error. Extra characters, such as an existing check digit, are ignored.
    Dim tabela_peso_eCommerce() As Integer = {Int32.Parse(barcode(0)), Int32.Parse(barcode(1)) * 3, Int32.Parse(barcode(2)), Int32.Parse(barcode(3)) * 3, Int32.Parse(barcode(4)), Int32.Parse(barcode(5)) * 3, Int32.Parse(barcode(6)), Int32.Parse(barcode(7)) * 3, Int32.Parse(barcode(8)), Int32.Parse(barcode(9)) * 3, Int32.Parse(barcode(10)), Int32.Parse(barcode(11)) * 3}

    Dim soma_calculo As Integer = tabela_peso_eCommerce(0) + tabela_peso_eCommerce(1) + tabela_peso_eCommerce(2) + tabela_peso_eCommerce(3) + tabela_peso_eCommerce(4) + tabela_peso_eCommerce(5) + tabela_peso_eCommerce(6) + tabela_peso_eCommerce(7) + tabela_peso_eCommerce(8) + tabela_peso_eCommerce(9) + tabela_peso_eCommerce(10) + tabela_peso_eCommerce(11)

    ' The check digit is 10 minus the last digit of the sum, or 0 when that digit is 0. For
    ' "123456789012" the sum is 92, so the result is 8.
    Dim resultado_calculo As Integer = IIf(Right(soma_calculo, 1) = 0, 0, 10 - Int32.Parse(Right(soma_calculo, 1)))

    Return resultado_calculo

  End Function

#End Region

End Class
