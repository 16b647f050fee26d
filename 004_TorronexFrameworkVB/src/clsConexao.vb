Imports System.Data
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text
Imports System.Xml
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json

''' <summary>
''' Wraps one MySQL connection (MyConn) and its settings (DadosConexao), with helpers for queries,
''' commands, schema changes, file and image blobs, and turning objects into SQL text. Settings come
''' from direct arguments, a JSON file, an XML file or a connection string. Each Abrir* method
''' builds a fresh MySqlConnection and opens it, and all but AbrirConexaoWeb keep the values used in
''' DadosConexao. AbrirSQL and ExecutarSQL reopen from DadosConexao when MyConn is closed, but most
''' other helpers use MyConn as it is and need it already open. Errors are mostly logged through
''' clsFuncoes and recorded in UltimoErro and an error buffer, except that ExecutarSQL and the
''' Inserir/Atualizar methods rethrow them.
''' </summary>
Public Class clsConexao
    ''' <summary>
    ''' Used for every log entry and for formatting dates, decimals and JSON text from values.
    ''' </summary>
    Dim objFuncoes As New clsFuncoes
    ''' <summary>
    ''' Decrypts the stored passwords read by the JSON and XML loaders.
    ''' </summary>
    Dim objCripto As New clsCriptografia

    ''' <summary>
    ''' Message of the most recent error passed to AdicionarErro; LimparErros resets it to an empty
    ''' string.
    ''' </summary>
    Public Property UltimoErro As String
    ''' <summary>
    ''' Set by AbrirSQL and GerarJson to a row count, and by ExecutarSQL, ExecutarSQLParam,
    ''' ExecutarComando and InserirValores to the affected-row count of the last command.
    ''' </summary>
    Public Property Registros As Integer

    ''' <summary>
    ''' Current connection settings. SetarDadosConexaoJson replaces the whole object, while the
    ''' other setters overwrite single fields. AbrirSQL and ExecutarSQL read these fields to
    ''' reconnect.
    ''' </summary>
    Public DadosConexao As New ConexaoDTO
    ''' <summary>
    ''' Public and shared by every query helper; each Abrir* call assigns a new instance here.
    ''' </summary>
    Public MyConn As New MySqlConnection
    ''' <summary>
    ''' Error messages appended in order with nothing between them; MostrarErros shows the whole
    ''' buffer.
    ''' </summary>
    Private listaErros As New StringBuilder

    ''' <summary>
    ''' Only copies the values into DadosConexao. It neither builds StrConnection nor opens
    ''' anything, and the Integer port is stored in the String ServerPort property.
    ''' </summary>
    Public Sub SetarDadosConexao(Server As String, Port As Integer, Database As String, UserName As String, UserPass As String)
        DadosConexao.ServerName = Server
        DadosConexao.ServerPort = Port
        DadosConexao.DbName = Database
        DadosConexao.DbUserName = UserName
        DadosConexao.DbUserPass = UserPass
    End Sub

    ''' <summary>
    ''' Reads the whole file, deserializes it into ConexaoRootDTO and picks the entry named
    ''' NomeConexao. Returns False when the file is missing, no entry matches, or any exception
    ''' occurs (logged). Nothing is opened here.
    ''' </summary>
    Public Function SetarDadosConexaoJson(PathFileName As String, NomeConexao As String, Optional Database As String = "") As Boolean
        Try
            If File.Exists(PathFileName) Then
                Dim configuracoesJson As New ConexaoRootDTO
                Dim DadosArquivoJson As String = File.ReadAllText(PathFileName)
                configuracoesJson = JsonConvert.DeserializeObject(Of ConexaoRootDTO)(DadosArquivoJson)
                ' List.Find returns the first entry whose Nome is exactly equal, case included;
                ' the XML loader instead compares in lower case.
                Dim conexaoEncontrada As ConexaoDTO = configuracoesJson.Conexoes.Find(Function(x) x.Nome = NomeConexao)
                If Not IsNothing(conexaoEncontrada) Then
                    ' The matched object itself becomes DadosConexao, so every field the JSON
                    ' entry lacks is back at its default, e.g. LimitSQL 0.
                    Me.DadosConexao = conexaoEncontrada
                    ' The file holds the password encrypted; it is decrypted once and stored in
                    ' plain form on the same object.
                    Me.DadosConexao.DbUserPass = Me.objCripto.DecryptAes(conexaoEncontrada.DbUserPass, "AES_KEY_PLACEHOLDER")
                    ' A non-empty Database argument overrides the DbName from the file.
                    If Database <> "" Then Me.DadosConexao.DbName = Database
                    Return True
                End If
            End If
        Catch ex As Exception
            objFuncoes.GravarLogEx("logConexoes", "SetarDadosConexaoJson", ex, True)
        End Try
        Return False
    End Function


    ''' <summary>
    ''' Finds the first TorronexSoftware/Conexao node whose first attribute equals Conexao, ignoring
    ''' case, and copies its child elements into the existing DadosConexao. Fields without a
    ''' matching child keep their previous values. Returns False when no node matches or an
    ''' exception is logged.
    ''' </summary>
    Public Function SetarDadosConexaoXml(PathFileName As String, Conexao As String, Optional Database As String = "") As Boolean

        Dim tmp As New Xml.XmlDocument

        Try
            tmp.Load(PathFileName)
            ' The path is relative to the document node, so the root element must be
            ' TorronexSoftware.
            Dim fields As XmlNodeList = tmp.SelectNodes("TorronexSoftware/Conexao")
            For Each iNode As XmlNode In fields
                ' Only the first attribute is compared, whatever its name; a node without
                ' attributes raises an exception, which is caught below and gives False.
                If LCase(iNode.Attributes.Item(0).InnerText) = LCase(Conexao) Then
                    ' The override is applied before the children are read, and the Database child
                    ' is then skipped, so the argument wins regardless of element order.
                    If Database <> "" Then Me.DadosConexao.DbName = Database
                    For Each iData As XmlElement In iNode.ChildNodes
                        Select Case iData.Name
                            Case "ServerName"
                                Me.DadosConexao.ServerName = iData.InnerText
                            Case "ServerPort"
                                Me.DadosConexao.ServerPort = iData.InnerText
                            Case "Database"
                                If Database = "" Then Me.DadosConexao.DbName = iData.InnerText
                            Case "Usuario"
                                Me.DadosConexao.DbUserName = iData.InnerText
                            Case "Senha"
                                ' The password element is stored encrypted and decrypted with the
                                ' same key as the JSON loader.
                                Me.DadosConexao.DbUserPass = Me.objCripto.DecryptAes(iData.InnerText, "AES_KEY_PLACEHOLDER")
                        End Select
                    Next
                    ' Stops at the first matching node and reports success even if some child
                    ' elements were absent.
                    Return True
                End If
            Next
        Catch ex As Exception
            objFuncoes.GravarLogEx("logConexoes", "SetarDadosConexaoXml", ex, True)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Builds a connection string from the arguments, records them in DadosConexao and opens
    ''' MyConn. Only MySqlException is caught, so other exceptions reach the caller. False means the
    ''' open failed or the state did not become Open.
    ''' </summary>
    Public Function AbrirConexao(Server As String, Port As Integer, Database As String, UserName As String, UserPass As String, Optional IsCloud As Boolean = False) As Boolean
        Try
            ' A newly created connection is Closed, so the state check below always passes.
            MyConn = New MySqlConnection
            If MyConn.State = ConnectionState.Closed Then
                ' Example: Server "db", Port 3306, Database "app" gives
                ' "server=db;port=3306;database=app;...". It uses a 10-second connect timeout and
                ' a 60-second command timeout, and persistsecurityinfo=True keeps the password in
                ' ConnectionString after opening.
                Me.DadosConexao.StrConnection = $"server={Server};port={Port};database={Database};user id={UserName};pwd={UserPass};persistsecurityinfo=True;Connect Timeout=10;default command timeout=60"
                ' Cloud connections require SSL and turn on compression; the others explicitly
                ' disable SSL.
                If IsCloud Then
                    Me.DadosConexao.StrConnection &= ";SslMode=Required;UseCompression=True"
                Else
                    Me.DadosConexao.StrConnection &= ";SslMode=None"
                End If

                ' Stores the arguments so that a later automatic reopen in AbrirSQL or ExecutarSQL
                ' reconnects to the same server and database.
                SetarDadosConexao(Server, Port, Database, UserName, UserPass)

                MyConn.ConnectionString = Me.DadosConexao.StrConnection
                MyConn.Open()
                If MyConn.State = ConnectionState.Open Then
                    ' The log entry has the form DbName-ServerName:ServerPort.
                    objFuncoes.GravarLog("logConexoes", "AbrirConexao", Me.DadosConexao.DbName & "-" & Me.DadosConexao.ServerName & ":" & Me.DadosConexao.ServerPort, False)
                    Return True
                End If
            End If
        Catch ex As MySqlException
            ' Logged and recorded through AdicionarErro, so UltimoErro carries the driver's
            ' message.
            objFuncoes.GravarLogEx("logConexoes", "AbrirConexao", ex, True)
            AdicionarErro(ex.Message)
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Loads the named XML entry and then opens it. The connection string has the same timeouts as
    ''' AbrirConexao but no SslMode clause, so the driver's default SSL behaviour applies.
    ''' </summary>
    Public Function AbrirConexaoXml(PathFileName As String, Conexao As String, Optional Database As String = "") As Boolean
        Try
            If SetarDadosConexaoXml(PathFileName, Conexao, Database) Then
                MyConn = New MySqlConnection
                If MyConn.State = ConnectionState.Closed Then
                    ' Built from DadosConexao, which now holds the decrypted password and any
                    ' Database override.
                    Me.DadosConexao.StrConnection = $"server={Me.DadosConexao.ServerName};port={Me.DadosConexao.ServerPort};database={Me.DadosConexao.DbName};user id={Me.DadosConexao.DbUserName};pwd={Me.DadosConexao.DbUserPass};persistsecurityinfo=True;Connect Timeout=10;default command timeout=60"
                    MyConn.ConnectionString = Me.DadosConexao.StrConnection
                    MyConn.Open()
                    If MyConn.State = ConnectionState.Open Then
                        objFuncoes.GravarLog("logConexoes", "AbrirConexaoXml", Me.DadosConexao.DbName & "-" & Me.DadosConexao.ServerName & ":" & Me.DadosConexao.ServerPort, False)
                        Return True
                    End If
                End If
            Else
                Return False
            End If
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "AbrirConexaoXml", ex, True)
            AdicionarErro(ex.Message)
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Same flow as AbrirConexaoXml, but the settings come from the JSON file, and DadosConexao is
    ''' replaced by the matched entry.
    ''' </summary>
    Public Function AbrirConexaoJson(PathFileName As String, Conexao As String, Optional Database As String = "") As Boolean
        Try
            If SetarDadosConexaoJson(PathFileName, Conexao, Database) Then
                MyConn = New MySqlConnection
                If MyConn.State = ConnectionState.Closed Then
                    ' Identical to the XML variant's string, with no SslMode or compression
                    ' options.
                    Me.DadosConexao.StrConnection = $"server={Me.DadosConexao.ServerName};port={Me.DadosConexao.ServerPort};database={Me.DadosConexao.DbName};user id={Me.DadosConexao.DbUserName};pwd={Me.DadosConexao.DbUserPass};persistsecurityinfo=True;Connect Timeout=10;default command timeout=60"
                    MyConn.ConnectionString = Me.DadosConexao.StrConnection
                    MyConn.Open()
                    If MyConn.State = ConnectionState.Open Then
                        objFuncoes.GravarLog("logConexoes", "AbrirConexaoJson", Me.DadosConexao.DbName & "-" & Me.DadosConexao.ServerName & ":" & Me.DadosConexao.ServerPort, False)
                        Return True
                    End If
                End If
            Else
                Return False
            End If
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "AbrirConexaoJson", ex, True)
            AdicionarErro(ex.Message)
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Opens from a raw connection string, and then parses it back into DadosConexao fields so that
    ''' AbrirSQL and ExecutarSQL can reconnect later.
    ''' </summary>
    Public Function AbrirConexaoStr(strConexao As String) As Boolean
        Dim strConn As New MySqlConnectionStringBuilder
        ' Parsing happens before the Try, so an exception from a malformed string reaches the
        ' caller.
        strConn.ConnectionString = strConexao

        Try
            MyConn = New MySqlConnection
            If MyConn.State = ConnectionState.Closed Then
                ' Stored before opening, so a failed open still leaves this new string in
                ' DadosConexao.
                Me.DadosConexao.StrConnection = strConexao
                MyConn.ConnectionString = Me.DadosConexao.StrConnection
                MyConn.Open()
                If MyConn.State = ConnectionState.Open Then
                    ' Runs only after a successful open, so a failure leaves the other
                    ' DadosConexao fields as they were.
                    SetarDadosConexao(strConn.Server, strConn.Port, strConn.Database, strConn.UserID, strConn.Password)
                    objFuncoes.GravarLog("logConexoes", "AbrirConexaoStr", Me.DadosConexao.DbName & "-" & Me.DadosConexao.ServerName & ":" & Me.DadosConexao.ServerPort, False)
                    Return True
                End If
            End If
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "AbrirConexaoStr", ex, True)
            AdicionarErro(ex.Message)
            Return False
        End Try
        Return False
    End Function


    ''' <summary>Servidor de AbrirConexaoWeb.</summary>
    Public Property ServidorWeb As String = "mysql.servidor.example"

    ''' <summary>
    ''' Opens a fixed connection to ServidorWeb with its own port, database and user. DadosConexao
    ''' is not changed, so the log line and any automatic reopen by AbrirSQL use the previously
    ''' stored settings, not this server.
    ''' </summary>
    Public Function AbrirConexaoWeb() As Boolean
        Try
            MyConn = New MySqlConnection

            If MyConn.State = ConnectionState.Closed Then
                MyConn.ConnectionString = "server=" & ServidorWeb & ";port=3306;database=banco_web;user id=usuario_web;pwd=PASSWORD_PLACEHOLDER;persistsecurityinfo=True"
                MyConn.Open()
                If MyConn.State = ConnectionState.Open Then
                    objFuncoes.GravarLog("logConexoes", "AbrirConexaoWeb", Me.DadosConexao.DbName & "-" & Me.DadosConexao.ServerName & ":" & Me.DadosConexao.ServerPort, False)
                    Return True
                End If
            End If
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "AbrirConexaoWeb", ex, True)
            AdicionarErro(ex.Message)
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' True only when MyConn exists and is Open.
    ''' </summary>
    Public Function StatusConn() As Boolean
        If Not IsNothing(MyConn) Then
            If MyConn.State = ConnectionState.Open Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Closes only an open connection and logs before closing. The MyConn instance is kept, so
    ''' AbrirSQL and ExecutarSQL can reopen it from DadosConexao.
    ''' </summary>
    Public Sub FecharConexao()
        Try
            If Not IsNothing(MyConn) Then
                If MyConn.State = ConnectionState.Open Then
                    objFuncoes.GravarLog("logConexoes", "FecharConexao", "Ok", False)
                    MyConn.Close()
                End If
            End If
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "FecharConexao", ex, True)
            AdicionarErro(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Optionally adds a LIMIT, reopens the connection if needed, fills a DataTable, optionally
    ''' replaces NULLs and sets Registros. Returns Nothing when reconnecting fails or a
    ''' MySqlException occurs; other exception types propagate.
    ''' </summary>
    Public Function AbrirSQL(SQLQuery As String, Optional TratarNull As Boolean = True, Optional VerificaLimitSQL As Boolean = False) As DataTable
        Dim MyDT As DataTable = New DataTable
        Dim MyCmd As MySqlCommand = New MySqlCommand
        Dim MyDA As MySqlDataAdapter = New MySqlDataAdapter

        ' Adds " LIMIT 1000" only when asked and LimitSQL is 0. "select * from t" becomes "select
        ' * from t LIMIT 1000". Leading spaces, or the letters LIMIT anywhere in the text (even
        ' inside a column name), prevent it.
        If VerificaLimitSQL And Me.DadosConexao.LimitSQL = 0 Then
            If Left(UCase(SQLQuery), 6) = "SELECT" And InStr(UCase(SQLQuery), "LIMIT") = 0 Then
                SQLQuery += " LIMIT 1000"
            End If
        End If

        ' Needs a non-null MyConn, which the field initializer provides. The reopen passes IsCloud
        ' False, so the new connection uses SslMode=None even if the first one required SSL.
        If MyConn.State = ConnectionState.Closed Then
            If Not AbrirConexao(Me.DadosConexao.ServerName, Me.DadosConexao.ServerPort, Me.DadosConexao.DbName, Me.DadosConexao.DbUserName, Me.DadosConexao.DbUserPass, False) Then
                ' Shows a message box, so this path assumes a desktop UI.
                MsgBox("Não foi possível estabelecer Conexão com o servidor.", MsgBoxStyle.Critical)
                Return Nothing
            End If
        End If

        Try

            MyCmd.Connection = MyConn
            MyCmd.CommandText = SQLQuery
            MyCmd.CommandType = CommandType.Text
            MyDA.SelectCommand = MyCmd
            MyDA.Fill(MyDT)

            '------------------------------------------------------------
            'Objetivo : Evitar o erro { Nullable object must have a value } no DataTable ao executar uma consulta
            'Data     : 01-10-2015 
            '------------------------------------------------------------
            For Each row As DataRow In MyDT.Rows
                ' With TratarNull, a NULL in an integer, Decimal or Single column becomes 0, in a
                ' String column "", and in a Boolean column False. Date, DateTime, Double, Byte
                ' and blob columns keep DBNull. Assigning values marks those rows as Modified.
                For Each column As DataColumn In MyDT.Columns
                    If IsDBNull(row(column)) And TratarNull Then
                        Select Case column.DataType.Name.ToString
                            Case "Decimal", "Single", "SByte", "Int16", "Int32", "UInt32", "Int64", "UInt64"
                                row(column) = 0
                            Case "String"
                                row(column) = String.Empty
                            Case "Boolean"
                                row(column) = False
                            Case "Date", "DateTime"
                        End Select
                    End If
                Next
            Next
            '------------------------------------------------------------
            MyDA = Nothing
            ' Row count of the last query, also read by callers after ProcurarValor or NovoID.
            Me.Registros = MyDT.Rows.Count
            Return MyDT
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "AbrirSQL", ex, True) 'msg erro no log
            objFuncoes.GravarLog("logConexoes", "AbrirSQL", SQLQuery, False) 'msg erro no log

            AdicionarErro(ex.Message)
            Return Nothing
        Finally
            MyDT.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Assembles SELECT Campos FROM Tabela with an optional WHERE and ORDER BY. Example:
    ''' "clientes", "Id,Nome", no condition or order, LimitSQL 0 gives "SELECT Id,Nome FROM clientes
    ''' ORDER BY Id,Nome LIMIT 9999".
    ''' </summary>
    Public Function AbrirDataTable(Tabela As String, Optional Campos As String = "*", Optional Condicao As String = "", Optional Order As String = "") As DataTable
        Try
            Dim SQLQuery As String = "SELECT " & Campos & " FROM " & Tabela

            'ADICIONAR CONDIÇÃO
            If Condicao <> "" Then
                SQLQuery = SQLQuery & " WHERE " & Condicao
            End If

            ' When specific fields are requested without an explicit order, the result is sorted
            ' by those same fields.
            If Campos <> "*" And Order = "" Then
                SQLQuery = SQLQuery & " ORDER BY " & Campos
            End If

            If Order <> "" Then
                SQLQuery += " ORDER BY " & Order
            End If

            ' Uses a limit of 9999 here; AbrirSQL is then called without VerificaLimitSQL, so its
            ' 1000-row limit is not added as well.
            If Me.DadosConexao.LimitSQL = 0 Then
                If Left(UCase(SQLQuery), 6) = "SELECT" And InStr(UCase(SQLQuery), "LIMIT") = 0 Then
                    SQLQuery += " LIMIT 9999"
                End If
            End If


            Return AbrirSQL(SQLQuery)

        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "AbrirDataTable", ex, True)
            AdicionarErro(ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reopens the connection like AbrirSQL, runs the statement and stores the affected-row count
    ''' in Registros. A MySqlException is wrapped in a plain Exception with the original as inner
    ''' exception. It is not logged or recorded, and callers that catch only MySqlException do not
    ''' intercept it.
    ''' </summary>
    Public Function ExecutarSQL(SQLQuery As String, Optional MsgErro As Boolean = False) As Boolean
        Dim MyCmd As MySqlCommand = New MySqlCommand

        If MyConn.State = ConnectionState.Closed Then
            If Not AbrirConexao(Me.DadosConexao.ServerName, Me.DadosConexao.ServerPort, Me.DadosConexao.DbName, Me.DadosConexao.DbUserName, Me.DadosConexao.DbUserPass) Then
                MsgBox("Não foi possível estabelecer Conexão com o servidor.", MsgBoxStyle.Critical)
                Return False
            End If
        End If


        Try
            MyCmd.Connection = MyConn
            MyCmd.CommandText = SQLQuery
            MyCmd.CommandType = CommandType.Text
            Me.Registros = MyCmd.ExecuteNonQuery()
            MyCmd = Nothing
            Return True
        Catch ex As MySqlException
            Throw New Exception(ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Forwards straight to ExecutarSQL, with the same rethrowing behaviour.
    ''' </summary>
    Public Function ExecutarSQLEx(SQL As String, Optional MsgErro As Boolean = True) As Boolean
        '----------------------------------------------------------------------------------------
        'Objetivo    : Executar comandos SQL com parametros para garantir a compatibilidade com o MySql
        'Parametros  : SQL = Query a ser executada
        'Parametros  : MsgErro = Exibir msg erro
        '----------------------------------------------------------------------------------------
        Return Me.ExecutarSQL(SQL, MsgErro)
    End Function

    Public Function ExecutarSQLParam(SQLQuery As String, ParamArray Parametros() As String) As Boolean
        Dim MyCmd As MySqlCommand = New MySqlCommand

        Try
            MyCmd.Connection = MyConn
            MyCmd.CommandText = SQLQuery
            MyCmd.CommandType = CommandType.Text
            For Each param As String In Parametros
                ' A parameter without a comma has no second element, and the resulting exception
                ' is not a MySqlException, so it reaches the caller.
                Dim contentsSplit As String() = Split(param, ",")
                '@imagem, @caminho
                If Len(contentsSplit(1)) > 5 And (InStr(contentsSplit(1), "gif") Or InStr(contentsSplit(1), "jpg") Or InStr(contentsSplit(1), "png")) Then
                    Dim imagem() As Byte = System.IO.File.ReadAllBytes(contentsSplit(1))
                    MyCmd.Parameters.AddWithValue(contentsSplit(0), imagem)
                Else
                    MyCmd.Parameters.AddWithValue(contentsSplit(0), contentsSplit(1))
                End If
            Next
            Me.Registros = MyCmd.ExecuteNonQuery()
            MyCmd = Nothing
            Return True
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "ExecutarComando", ex, True)
            objFuncoes.GravarLog("logConexoes", "ExecutarComando", SQLQuery, False)
            AdicionarErro(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The caller builds the command and its parameters; only the connection is attached here.
    ''' MsgErro is passed on as GravarLog's last argument.
    ''' </summary>
    Public Function ExecutarComando(MyCmd As MySqlCommand, Optional MsgErro As Boolean = False) As Boolean
        Try
            MyCmd.Connection = MyConn
            Me.Registros = MyCmd.ExecuteNonQuery()
            Return True
        Catch ex As MySqlException
            objFuncoes.GravarLog("logConexoes", "ExecutarComando", ex.Message & vbNewLine & MyCmd.CommandText, MsgErro)
            AdicionarErro(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' LAST_INSERT_ID is tracked per connection, so this must run on the same MyConn as the insert
    ''' with no reconnect in between. Returns 0 when AbrirSQL gave Nothing or no row.
    ''' </summary>
    Public Function UltimoID() As Long
        'Não dá pra usar quando existe uma Trigger ativa na Inserção

        Dim MyDT As DataTable = AbrirSQL("SELECT LAST_INSERT_ID()")
        ' With a Nothing table the comparison yields Nothing, which If treats as False, so the 0
        ' branch is taken.
        If MyDT?.Rows.Count > 0 Then
            Return MyDT.Rows(0).ItemArray(0)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Highest value of Campo, or 0 for an empty table through ifnull; Ids 1, 5 and 7 give 7.
    ''' </summary>
    Public Function UltimoIDTabela(Tabela As String, Optional Campo As String = "Id") As Long
        Dim MyDT As DataTable = AbrirSQL("SELECT ifnull(Max(" & Campo & "),0) FROM " & Tabela & "")
        If MyDT?.Rows.Count > 0 Then
            Return MyDT.Rows(0).ItemArray(0)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns the first column of the first row as text. ValorIfNull is used only when there is no
    ''' row or the query failed. A NULL in the first row comes back already replaced by AbrirSQL,
    ''' e.g. "0" for numeric columns.
    ''' </summary>
    Public Function ProcurarValor(Tabela As String, CampoRetorno As String, Optional Condicao As String = "", Optional ValorIfNull As String = "") As String
        Try
            Dim MyDT As DataTable = AbrirSQL("SELECT " & CampoRetorno & " FROM " & Tabela & VerificaCondicao(Condicao) & "")
            If MyDT?.Rows.Count > 0 Then
                Return MyDT.Rows(0).ItemArray(0) & ""
            Else
                Return ValorIfNull
            End If
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "ProcuraValor", ex, True)
            AdicionarErro(ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Same first-cell lookup, but over a complete SQL statement supplied by the caller.
    ''' </summary>
    Public Function ProcurarValorSQL(SQL As String, Optional ValorIfNull As String = "") As String
        Try
            Dim MyDT As DataTable = AbrirSQL(SQL)
            If MyDT?.Rows.Count > 0 Then
                Return MyDT.Rows(0).ItemArray(0) & ""
            Else
                Return ValorIfNull
            End If
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "ProcuraValorSQL", ex, True)
            AdicionarErro(ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Next value as Max+1, optionally within Condicao (e.g. per group): Max 41 gives 42 and an
    ''' empty set gives 1. The result is converted to Integer.
    ''' </summary>
    Public Function NovoID(Tabela As String, Campo As String, Optional Condicao As String = "") As Integer
        Try
            Dim MyDT As DataTable = AbrirSQL("SELECT ifnull(Max(" & Campo & "),0)+1 FROM " & Tabela & VerificaCondicao(Condicao) & "")
            If MyDT?.Rows.Count > 0 Then
                Return MyDT.Rows(0).ItemArray(0)
            Else
                Return 0
            End If
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "NovoID", ex, True)
            AdicionarErro(ex.Message)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Counts only when the connection is already open; otherwise it returns 0 without
    ''' reconnecting, so 0 can mean empty or closed.
    ''' </summary>
    Public Function ContaRegistros(Tabela As String, Optional Condicao As String = "") As Integer
        Try
            If MyConn.State = ConnectionState.Open Then
                Dim MyDT As DataTable = AbrirSQL("SELECT ifnull(Count(*),0) FROM " & Tabela & VerificaCondicao(Condicao) & "")
                If MyDT?.Rows.Count > 0 Then
                    Return MyDT.Rows(0).ItemArray(0)
                Else
                    Return 0
                End If
            End If
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "ContaRegistros", ex, True)
            AdicionarErro(ex.Message)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Joins the first column of every row, each followed by a comma: rows 3, 7, 9 give "3,7,9,".
    ''' Returns "" when the connection is closed or there are no rows.
    ''' </summary>
    Public Function DataToArray(Tabela As String, CampoRetorno As String, Optional Condicao As String = "") As String
        Dim Str As String = ""
        Try
            If MyConn.State = ConnectionState.Open Then
                Dim MyDT As DataTable = AbrirSQL("SELECT " & CampoRetorno & " FROM " & Tabela & VerificaCondicao(Condicao) & "")
                If MyDT?.Rows.Count > 0 Then
                    For Each linha As DataRow In MyDT.Rows
                        Str &= linha.ItemArray(0) & ","
                    Next
                End If
                MyDT?.Dispose()
            End If
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "ContaRegistros", ex, True)
            AdicionarErro(ex.Message)
        End Try
        Return Str
    End Function

    ''' <summary>
    ''' Number of rows returned by SHOW TABLES for DadosConexao.DbName; 0 covers both an empty
    ''' database and a failed query.
    ''' </summary>
    Public Function ContarTabelas() As Integer
        'Objetivo : Verificar se o Banco de Dados possui Tabelas
        Try
            Dim MyDT As DataTable = AbrirSQL("SHOW TABLES FROM " & Me.DadosConexao.DbName & "")
            If MyDT?.Rows.Count > 0 Then
                Return MyDT.Rows.Count
            Else
                Return 0
            End If
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "ContaTabelas", ex, True)
            AdicionarErro(ex.Message)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' A blank or whitespace-only condition adds nothing, and "Id=5" becomes " WHERE Id=5".
    ''' Condicao must not be Nothing, because Trim is called on it.
    ''' </summary>
    Private Function VerificaCondicao(ByRef Condicao As String) As String
        'ADICIONAR CONDIÇÃO
        If Condicao.Trim <> "" Then
            Return " WHERE " & Condicao
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' The text goes in as a parameter named after the column, so RTF quotes and backslashes need
    ''' no escaping. Returns True even when no row matches, and Registros is not updated.
    ''' </summary>
    Public Function SalvarRTF(Tabela As String, Campo As String, Condicao As String, TextoRtf As String) As Boolean
        Dim MyCmd As MySqlCommand = New MySqlCommand
        Try
            MyCmd.Connection = MyConn
            MyCmd.CommandType = CommandType.Text
            MyCmd.Parameters.AddWithValue("@" & Campo, TextoRtf)
            MyCmd.CommandText = "UPDATE " & Tabela & " SET " & Campo & "=@" & Campo & " WHERE " & Condicao
            MyCmd.ExecuteNonQuery()
            MyCmd = Nothing
            Return True
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "SalvarRTF", ex, True)
            AdicionarErro(ex.Message)
        End Try
        Return False
    End Function

    '''<summary>Carrega uma Imagem ou Arquivo do MySql</summary>
    Public Function BuscarImagemMySQL(Tabela As String, Campo As String, Condicao As String) As System.Drawing.Image
        Dim MyCmd As MySqlCommand = New MySqlCommand
        Dim MyDA As MySqlDataAdapter = New MySqlDataAdapter
        Dim MyDT As DataTable = New DataTable
        Try
            MyCmd.Connection = MyConn
            MyCmd.CommandType = CommandType.Text
            MyCmd.CommandText = "SELECT * FROM " & Tabela & " WHERE " & Condicao
            MyDA.SelectCommand = MyCmd
            MyDA.Fill(MyDT)

            ' Takes the named column of the first row as bytes. No row, or a non-binary value,
            ' raises an exception that is shown in a message box, and Nothing is returned.
            Dim blob() As Byte = MyDT.Rows(0).Item(Campo)
            Dim ms As MemoryStream = New MemoryStream(blob)
            ' The MemoryStream is left open because an Image created from a stream needs that
            ' stream for its whole lifetime.
            Return Image.FromStream(ms)

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            MyDT = Nothing
            MyCmd = Nothing
        End Try
        Return Nothing

    End Function

    '''<summary>Salvar uma Imagem ou Arquivo no MySql</summary>
    Public Function SalvarImagemMySQL(PathFileName As String, Tabela As String, Campo As String, Condicao As String) As Boolean
        Dim MyCmd As MySqlCommand = New MySqlCommand
        Dim MyDR As MySqlDataReader

        Try
            Dim ms As MemoryStream
            Dim MyImage As Image
            Dim imgbytes() As Byte
            Dim MyImageSize As UInt32
            ms = New MemoryStream
            MyImage = Image.FromFile(PathFileName)
            ' The format is chosen by a case-insensitive substring search in the whole path,
            ' checked in the order jpg, png, gif. "C:\jpg\x.png" is therefore saved as JPEG. A
            ' path containing none of them writes no image data into the stream.
            If InStr(PathFileName, "jpg", CompareMethod.Text) Then
                MyImage.Save(ms, Imaging.ImageFormat.Jpeg)
            ElseIf InStr(PathFileName, "png", CompareMethod.Text) Then
                MyImage.Save(ms, Imaging.ImageFormat.Png)
            ElseIf InStr(PathFileName, "gif", CompareMethod.Text) Then
                MyImage.Save(ms, Imaging.ImageFormat.Gif)
            End If
            imgbytes = ms.GetBuffer
            MyImageSize = ms.Length
            MyCmd.Connection = MyConn
            MyCmd.CommandType = CommandType.Text
            MyCmd.Parameters.AddWithValue("@filename", imgbytes)
            MyCmd.CommandText = "UPDATE " & Tabela & " SET " & Campo & "=@filename WHERE " & Condicao
            ' Only MySqlException is caught; errors loading the image file propagate to the
            ' caller.
            MyCmd.ExecuteNonQuery()
            Return True
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "SalvarImagemMySQL", ex, True)
            AdicionarErro(ex.Message)
        Finally
            MyDR = Nothing
            MyCmd = Nothing
        End Try
        Return False

    End Function

    '''<summary>Salvar uma Imagem ou Arquivo no MySql</summary>
    Public Function SalvarArquivoMySQL(PathFileName As String, Tabela As String, Condicao As String) As Boolean

        Dim MyCmd As MySqlCommand = New MySqlCommand
        ' The file is read before the Try, so a missing or locked file raises its exception to the
        ' caller.
        Dim MyStream As FileStream = New FileStream(PathFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        Dim MyImageSize As UInt32 = MyStream.Length
        ' The VB array bound is the last index, so Length - 1 gives exactly Length bytes; a
        ' 1024-byte file fills indices 0 to 1023.
        Dim FileBytes(CInt(MyImageSize) - 1) As Byte
        MyStream.Read(FileBytes, 0, MyImageSize)
        MyStream.Close()

        Try
            MyCmd.Connection = MyConn
            MyCmd.CommandType = CommandType.Text
            MyCmd.Parameters.AddWithValue("@FileSize", MyImageSize)
            MyCmd.Parameters.AddWithValue("@FileBytes", FileBytes)
            ' The target table must have FileBytes and FileSize columns.
            MyCmd.CommandText = "UPDATE " & Tabela & " SET FileBytes=@FileBytes,FileSize=@FileSize WHERE " & Condicao
            MyCmd.ExecuteNonQuery()
            MyCmd = Nothing
            Return True
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "SalvarArquivoMySQL", ex, True)
            AdicionarErro(ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Reads FileBytes from the first matching row and writes it to PathFileName, creating or
    ''' overwriting the file. Returns False when no row matches, in which case no file is written.
    ''' </summary>
    Public Function CarregarArquivoMySQL(PathFileName As String, Tabela As String, Condicao As String) As Boolean
        Dim MyCmd As MySqlCommand = New MySqlCommand
        Try
            MyCmd.Connection = MyConn
            MyCmd.CommandType = CommandType.Text
            ' OCTET_LENGTH gives the blob's size in bytes, which sets how many bytes are copied
            ' out.
            MyCmd.CommandText = "SELECT FileBytes, OCTET_LENGTH(FileBytes) as FileSize FROM " & Tabela & " WHERE " & Condicao
            Dim MyDR As MySqlDataReader = MyCmd.ExecuteReader
            If MyDR.HasRows Then
                MyDR.Read()
                Dim MyImageSize As UInt32 = MyDR.GetUInt32(MyDR.GetOrdinal("FileSize"))
                ' The bound (MyImageSize) gives one element more than the data, but only
                ' MyImageSize bytes are read and written.
                Dim FileBytes((MyImageSize)) As Byte
                MyDR.GetBytes(MyDR.GetOrdinal("FileBytes"), 0, FileBytes, 0, MyImageSize)
                Dim MyStream As FileStream = New FileStream(PathFileName, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                MyStream.Write(FileBytes, 0, MyImageSize)
                MyStream.Close()
                ' A connection allows only one open data reader, so it must be closed before
                ' MyConn runs another command.
                MyDR.Close()
                Return True
            End If
            MyDR.Close()
            MyDR = Nothing
            MyCmd = Nothing
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "CarregarArquivoMySQL", ex, True)
            AdicionarErro(ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Builds JSON text by hand from the AbrirSQL result. Rows become objects separated by commas,
    ''' wrapped in brackets when IsArray is set: two rows with Id 1 and 2 give [{"Id": 1},{"Id":
    ''' 2}]. An empty result gives "" even with IsArray. A failed query ends in a caught exception
    ''' and also gives "".
    ''' </summary>
    Public Function GerarJson(Query As String, Optional IsArray As Boolean = False) As String

        Dim SBJson As New StringBuilder
        Dim TAB As String = ""

        Try
            Using dt As DataTable = AbrirSQL(Query)
                If dt.Rows.Count > 0 Then
                    ' Overwrites the count AbrirSQL already stored.
                    Registros = dt.Rows.Count
                    If IsArray Then SBJson.Append(TAB & "[")
                    For Each linha As DataRow In dt.Rows
                        SBJson.Append(TAB & "{")
                        ' After an object opens, the separator is cleared so the first field has
                        ' no leading comma; it becomes "," after each column.
                        TAB = ""
                        For Each Coluna As DataColumn In dt.Columns
                            '---------------------------------------------------
                            Select Case Coluna.DataType.Name.ToString
                                ' Only integer, Single, String, Decimal, Date and DateTime columns
                                ' are written; Boolean, Double and blob columns are omitted.
                                ' Numbers are appended as their plain text form.
                                Case "SByte", "Int16", "Int32", "UInt32", "Int64", "UInt64", "Single"
                                    SBJson.Append(TAB & """" & Coluna.ColumnName & """: " & linha(Coluna))
                                Case "String"
                                    SBJson.Append(TAB & """" & Coluna.ColumnName & """: """ & objFuncoes.TrataTextoJson(linha(Coluna), 0, False) & """")
                                Case "Decimal"
                                    SBJson.Append(TAB & """" & Coluna.ColumnName & """: " & objFuncoes.sqlDecimalJson(linha(Coluna)))
                                Case "Date"
                                    ' NULL dates are skipped, because AbrirSQL leaves them as
                                    ' DBNull.
                                    If Not IsDBNull(linha(Coluna)) Then SBJson.Append(TAB & """" & Coluna.ColumnName & """: """ & objFuncoes.sqlDateJson(linha(Coluna)) & """")
                                Case "DateTime"
                                    If Not IsDBNull(linha(Coluna)) Then SBJson.Append(TAB & """" & Coluna.ColumnName & """: """ & objFuncoes.sqlDateTimeJson(linha(Coluna)) & """")
                            End Select
                            '---------------------------------------------------
                            TAB = ","
                        Next
                        SBJson.Append("}")
                    Next
                    TAB = ""
                    If IsArray Then SBJson.Append(TAB & "]")
                End If
            End Using
        Catch ex As Exception
            objFuncoes.GravarLogEx("logConexoes", "GerarJson", ex, False)
        End Try
        Return SBJson.ToString
    End Function

    ''' <summary>
    ''' Each argument is "campo=valor", split at the first "="; "Idade=30" gives field Idade and
    ''' value 30. Values go into the SQL as written, so text values must carry their own quotes.
    ''' Returns the new id, or 0 when no row was inserted.
    ''' </summary>
    Public Function InserirValores(Tabela As String, ParamArray CamposValores() As String) As Integer
        Dim MyCmd As MySqlCommand = New MySqlCommand
        Dim sCampos As String = ""
        Dim sValores As String = ""

        LimparErros()

        For i As Integer = 0 To UBound(CamposValores)
            '-------------------------------------------
            sCampos = objFuncoes.Concat(sCampos, Left(CamposValores(i), InStr(CamposValores(i), "=") - 1), ",")
            sValores = objFuncoes.Concat(sValores, Mid(CamposValores(i), InStr(CamposValores(i), "=") + 1), ",")
        Next

        Try
            MyCmd.Connection = MyConn
            ' INSERT IGNORE skips rows that would break a unique key, leaving Registros 0 and the
            ' result 0.
            MyCmd.CommandText = $"INSERT IGNORE INTO {Tabela}({sCampos}) VALUES ({sValores})"
            MyCmd.CommandType = CommandType.Text
            Me.Registros = MyCmd.ExecuteNonQuery()
            If Me.Registros <> 0 Then
                Return UltimoID()
            End If
        Catch ex As MySqlException
            ' Rethrown as a plain Exception that keeps only the message.
            Throw New Exception(ex.Message)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' CamposValores is used as the raw SET clause, e.g. "Nome='Ana',Idade=30". The affected-row
    ''' count is converted to Boolean, so 0 rows give False and 3 give True.
    ''' </summary>
    Public Function AtualizarValores(Tabela As String, CamposValores As String, Condicao As String) As Boolean
        Dim MyCmd As MySqlCommand = New MySqlCommand

        LimparErros()

        Try
            MyCmd.Connection = MyConn
            MyCmd.CommandText = $"UPDATE {Tabela} SET {CamposValores} WHERE {Condicao}"
            MyCmd.CommandType = CommandType.Text
            If MyCmd.ExecuteNonQuery Then
                Return True
            End If
        Catch ex As MySqlException
            Throw New Exception(ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Calls ObjetoToSQLFieldsExc twice with the same filters, once for names and once for values,
    ''' so both lists keep the same property order. Returns LAST_INSERT_ID when a row was inserted,
    ''' otherwise 0.
    ''' </summary>
    Public Function InserirObjeto(Tabela As String, Objeto As Object, Optional CamposInclude As String = "") As Integer
        Dim MyCmd As MySqlCommand = New MySqlCommand
        LimparErros()

        Try
            MyCmd.Connection = MyConn
            MyCmd.CommandType = CommandType.Text

            '--------------------------------------------------------------------------------------------------
            'Estrutura do Insert. Primeiro espaço são os campos. Segundo os valores
            Dim sCamposForm As String = Me.ObjetoToSQLFieldsExc("Insert", Objeto, "F", CamposInclude)
            Dim sValoresForm As String = Me.ObjetoToSQLFieldsExc("Insert", Objeto, "V", CamposInclude)
            MyCmd.CommandText = $"INSERT IGNORE INTO {Tabela}({sCamposForm}) VALUES ({sValoresForm})"
            '--------------------------------------------------------------------------------------------------

            If MyCmd.ExecuteNonQuery Then
                Return UltimoID()
            End If
        Catch ex As MySqlException
            Throw New Exception(ex.Message)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Builds the SET clause from the object's non-empty properties, so properties that are Nothing
    ''' or empty are left unchanged in the row.
    ''' </summary>
    Public Function AtualizarObjeto(Tabela As String, Objeto As Object, Condicao As String, Optional CamposInclude As String = "") As Boolean
        Dim MyCmd As MySqlCommand = New MySqlCommand
        LimparErros()
        Try
            MyCmd.Connection = MyConn
            MyCmd.CommandType = CommandType.Text

            '--------------------------------------------------------------------------------------------------
            '--Para o comando Update retorna somente Campo="Valor", 
            '--campo1="valor1",campo2="valor2",campo3="valor3".... etc
            '--atribuindo todos os valores das propriedades da classe, apenas verificando se existe valor na propriedade.
            Dim sCamposValoresForm As String = Me.ObjetoToSQLFieldsExc("Update", Objeto, "FV", CamposInclude)
            MyCmd.CommandText = $"UPDATE {Tabela} SET {sCamposValoresForm} WHERE {Condicao}"
            '--------------------------------------------------------------------------------------------------

            If MyCmd.ExecuteNonQuery Then Return True

        Catch ex As MySqlException
            Throw New Exception(ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Walks the object's properties by reflection and emits names (F), values (V) or name=value
    ''' pairs (FV). It skips NotMapped properties, virtual getters, and attributes named
    ''' DapperIgnore, DapperUpdateOnly on Insert or DapperInsertOnly on Update. With an object
    ''' {Id=5, Nome="Ana"}, "Update" and "FV" give "Id=5,Nome='Ana'".
    ''' </summary>
    Public Function ObjetoToSQLFieldsExc(comando As String,
                                         objeto As Object,
                                         Tipo As String,
                                         Optional CamposInclude As String = "") As String

        Dim MyString As String = ""
        Dim Valor As String

        For Each propriedade In objeto.GetType().GetProperties()

            'Mapped não aceita campo None Mapeaveis do Dapper
            Dim FieldNotMapped As Object() = propriedade.GetCustomAttributes(GetType(NotMappedAttribute), False)

            'Ignora campos não mapeados e propriedades virtuais
            If FieldNotMapped.Length = 0 AndAlso Not propriedade.GetMethod.IsVirtual Then

                'Retorna as Anotações OnlyUpdate ou OnlyInsert
                Dim Attributes As Object() = propriedade.GetCustomAttributes(True)

                'Específica de qual ação será usada no campo [Insert, Update]
                Dim FieldInvalid As Boolean = False

                'Anotações que invalidam o campo conforme o comando
                For Each Attr In Attributes
                    'Se o campo tem anotações somente para Update
                    If Attr.GetType.Name.Contains("DapperIgnore") Then
                        FieldInvalid = True
                    ElseIf comando = "Insert" And Attr.GetType.Name.Contains("DapperUpdateOnly") Then
                        FieldInvalid = True
                    ElseIf comando = "Update" And Attr.GetType.Name.Contains("DapperInsertOnly") Then
                        'Se o campo tem anotações somente para Insert
                        FieldInvalid = True
                    End If
                Next

                '---------------------------------------------------------
                'Caso esteja na construção de uma Query Inclusiva 
                'Invalida os campos que não estão no Array do parametro InSide
                '---------------------------------------------------------
                If Not String.IsNullOrEmpty(CamposInclude) Then
                    Dim contagemAchados As Boolean = False
                    ' Names in CamposInclude are compared exactly and are not trimmed, so "Id,
                    ' Nome" does not match Nome.
                    For Each Campo As String In CamposInclude.Split(",")
                        If Campo = propriedade.Name Then contagemAchados = True
                    Next
                    If Not contagemAchados Then FieldInvalid = True
                End If
                '---------------------------------------------------------

                If Not FieldInvalid Then
                    ' Empty or Nothing values are left out, so this cannot write NULL or an empty
                    ' string. A numeric 0 becomes "0" and is kept.
                    If Not String.IsNullOrEmpty(propriedade.GetValue(objeto)) Then
                        If MyString <> "" Then MyString &= ","

                        Select Case propriedade.PropertyType.Name
                            Case "String"
                                '---------------------------------------------------
                                'Monta os blocos String aspas simples
                                '---------------------------------------------------
                                Valor = "'" & MySqlHelper.EscapeString(CStr(propriedade.GetValue(objeto))) & "'"
                            Case "Date"
                                '---------------------------------------------------
                                'Monta os blocos Date convertido para SQL
                                '---------------------------------------------------
                                Valor = objFuncoes.sqlDate(propriedade.GetValue(objeto))
                            Case "DateTime"
                                '---------------------------------------------------
                                'Monta os blocos DateTime convertido para SQL
                                '---------------------------------------------------
                                If Not IsDBNull(propriedade.GetValue(objeto)) Then
                                    Valor = objFuncoes.sqlDateTime(propriedade.GetValue(objeto))
                                Else
                                    Valor = 1
                                End If
                            Case "Decimal"
                                '---------------------------------------------------
                                'Monta os blocos Decimal convertido para SQL
                                '---------------------------------------------------
                                Valor = objFuncoes.sqlDecimal(propriedade.GetValue(objeto))
                            ' Other types use their text form without quotes, which suits numbers;
                            ' a Boolean becomes True or False, which MySQL accepts as keywords.
                            Case Else
                                '---------------------------------------------------
                                'Outros tipos de variaveis
                                '---------------------------------------------------
                                Valor = propriedade.GetValue(objeto)
                        End Select
                        Select Case Tipo
                            Case "F" 'Retornar Campos
                                MyString &= propriedade.Name
                            Case "FV" 'Retornar Campos e Valores
                                MyString &= propriedade.Name & "=" & Valor
                            Case "V" 'Retornar Valores
                                MyString &= Valor
                        End Select
                    End If
                End If
            End If
        Next

        Return MyString

    End Function

    ''' <summary>
    ''' Like ObjetoToSQLFieldsExc, but it checks no Dapper attributes or virtual getters and
    ''' requires a readable property. It also formats String properties whose name contains Data as
    ''' dates.
    ''' </summary>
    Public Function ObjetoToSQLFieldsInc(objeto As Object,
                                         Tipo As String,
                                         Optional CamposInclude As String = "") As String

        Dim MyString As String = ""
        Dim Valor As String

        For Each propriedade In objeto.GetType().GetProperties()

            'Mapped não aceita campo None Mapeaveis do Dapper
            Dim FieldNotMapped As Object() = propriedade.GetCustomAttributes(GetType(NotMappedAttribute), False)

            ' An empty CamposInclude selects every property; otherwise the name must equal one
            ' comma-separated entry exactly.
            If CamposInclude = "" Or Split(CamposInclude, ",").Contains(propriedade.Name) Then
                If propriedade.CanRead And Not String.IsNullOrEmpty(propriedade.GetValue(objeto)) And FieldNotMapped.Length = 0 Then
                    If MyString <> "" Then MyString &= ","

                    Select Case propriedade.PropertyType.Name
                        Case "String"
                            '---------------------------------------------------
                            'Monta os blocos de Texto se for um nome de variavel Data pula para tratar como data
                            '---------------------------------------------------
                            If InStr(propriedade.Name, "Data") Then
                                Valor = objFuncoes.sqlDate(propriedade.GetValue(objeto))
                            Else
                                Valor = "'" & MySqlHelper.EscapeString(CStr(propriedade.GetValue(objeto))) & "'"
                            End If

                        Case "Date"
                            '---------------------------------------------------
                            'Monta os blocos de Data convertido para SQL
                            '---------------------------------------------------
                            Valor = objFuncoes.sqlDate(propriedade.GetValue(objeto))

                        Case "DateTime"
                            '---------------------------------------------------
                            'Monta os blocos de Data Hora convertido para SQL
                            '---------------------------------------------------
                            Valor = objFuncoes.sqlDateTime(propriedade.GetValue(objeto))

                        Case "Decimal"
                            '---------------------------------------------------
                            'Monta os blocos Decimal convertido para SQL
                            '---------------------------------------------------
                            Valor = objFuncoes.sqlDecimal(propriedade.GetValue(objeto))

                        Case Else
                            '---------------------------------------------------
                            'Outros tipos de variaveis
                            '---------------------------------------------------
                            Valor = propriedade.GetValue(objeto)
                    End Select

                    Select Case Tipo
                        Case "F" 'Retornar Campos
                            MyString &= propriedade.Name
                        Case "FV" 'Retornar Campos e Valores
                            MyString &= propriedade.Name & "=" & Valor
                        Case "V" 'Retornar Valores
                            MyString &= Valor
                    End Select
                End If
            End If
        Next

        Return MyString

    End Function

    '''<summary>
    '''Objetivo : Substituir Variaveis em uma String com valores do Banco de Dados
    '''Parametro: dt = Datatable
    '''Parametro: Texto = String com variaveis no formado {campo}
    '''Parametro: ArrayVariaveis= Array de variaveis divididas por virgulas 'NomeCliente, CNPJ, Id'
    '''</summary>
    Public Function SubstituirVariaveis(ByRef Texto As String, dt As DataTable, ArrayVariaveis As String) As String
        ' Replaces each {NAME} in Texto, ignoring case, with that column's value from the first
        ' row. "Olá {nomecliente}" with ArrayVariaveis "NomeCliente" gets the client name. Texto
        ' is ByRef, so the caller's variable changes too. Names without a matching column are left
        ' in place.
        If dt.Rows.Count > 0 Then
            For Each Variavel In ArrayVariaveis.Split(",").Select(Function(v) Trim(v))
                If dt.Rows(0).Table.Columns.Contains(Variavel) And UCase(Texto).Contains("{" & UCase(Variavel) & "}") Then
                    Texto = Replace(Texto, "{" & UCase(Variavel) & "}", dt.Rows(0).Item(Variavel), Compare:=CompareMethod.Text)
                End If
            Next
        End If
        Return Texto
    End Function

    ''' <summary>
    ''' Creates the database only when SHOW DATABASES LIKE finds nothing. In LIKE, _ and % act as
    ''' wildcards, so a name containing them can match another database.
    ''' </summary>
    Public Sub CriarBanco(NomeBanco As String)
        'Objetivo  : Verificar se existe o banco de dados caso não exista criar
        If ProcurarValorSQL("SHOW DATABASES LIKE '" & MySqlHelper.EscapeString(NomeBanco) & "'") = "" Then
            ExecutarSQL("CREATE DATABASE IF NOT EXISTS " & NomeBanco)
        End If
    End Sub
    ''' <summary>
    ''' SHOW TABLES LIKE also treats _ and % as wildcards. It reopens the connection through
    ''' AbrirSQL if needed.
    ''' </summary>
    Public Function VerificarTabela(Tabela As String) As Boolean
        'Objetivo : Verificar se a Tabela Existe
        Try
            Dim MyDT As DataTable = AbrirSQL("SHOW TABLES FROM " & DadosConexao.DbName & " LIKE '" & MySqlHelper.EscapeString(Tabela) & "'")
            If MyDT?.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "VerificarTabela", ex, True)
            AdicionarErro(ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' When VerificaRegistros is False the table is dropped whether or not it has rows; when True,
    ''' only an empty table is dropped. An error from ExecutarSQL propagates as a plain Exception.
    ''' </summary>
    Public Function ExcluirTabela(Tabela As String, Optional VerificaRegistros As Boolean = False) As Boolean
        'Objetivo : Excluir uma tabela se ela não possuir registros
        Try
            If VerificarTabela(Tabela) Then
                If ContaRegistros(Tabela) = 0 Or Not VerificaRegistros Then
                    ExecutarSQL("DROP TABLE IF EXISTS " & Tabela & "")
                    Return True
                End If
            End If
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "ExcluirTabela", ex, True)
            AdicionarErro(ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Without ExclusaoFisica, rows are only marked Status=9 with DataAlt set to the current time,
    ''' so the table needs both columns.
    ''' </summary>
    Public Function ExcluirDadosTabela(Tabela As String, Condicao As String, Optional ExclusaoFisica As Boolean = False) As Boolean
        Try
            If ExclusaoFisica Then
                Return ExecutarSQL("DELETE FROM " & Tabela & " WHERE " & Condicao)
            Else
                'Exclusão lógica: marca o registro com Status = 9
                Return ExecutarSQL("UPDATE " & Tabela & " SET Status=9, DataAlt=Now() WHERE " & Condicao)
            End If
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "ExcluirItemTabela", ex, True)
            AdicionarErro(ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Renames only when the source exists and the target name is free.
    ''' </summary>
    Public Function RenomearTabela(TabelaOrig As String, TabelaDest As String) As Boolean
        If VerificarTabela(TabelaOrig) And Not VerificarTabela(TabelaDest) Then
            Return ExecutarSQL("RENAME TABLE " & TabelaOrig & " TO " & TabelaDest & "")
        End If
        Return False
    End Function

    ''' <summary>
    ''' Looks the column up in DadosConexao.DbName; _ and % in Campo act as LIKE wildcards.
    ''' </summary>
    Public Function VerificarCampo(Tabela As String, Campo As String) As Boolean
        'Objetivo : Verificar se o Campo existe na Tabela
        If VerificarTabela(Tabela) Then
            Dim MyDT As DataTable = AbrirSQL("SHOW COLUMNS FROM " & Tabela & " FROM " & DadosConexao.DbName & " LIKE '" & MySqlHelper.EscapeString(Campo) & "'")
            If MyDT?.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' For every table of NomeBanco, sets NULL decimal and integer columns to 0 and NULL or zero
    ''' timestamp columns to Now(). Type matching is by substring, so tinyint, smallint and bigint
    ''' count as int. An error from ExecutarSQL is a plain Exception, so it is not caught here and
    ''' stops the loop.
    ''' </summary>
    Public Sub ValidarValoresCampos(NomeBanco As String)
        'Objetivo : Foi criada para corrigir um BUG que apareceu nos campos com default : Now() e 0, Null
        'Quando estes valores são alterados em um Banco de destino os registros não são atualizados com a alteração default
        'Criado para corrigir um possivel problema com Updates dos Bancos. 02-05-2015

        Try

            Using dt As DataTable = AbrirSQL("SHOW TABLES FROM " & NomeBanco)
                If dt.Rows.Count > 0 Then
                    For Each linha As DataRow In dt.Rows
                        'Tratamento Para visões
                        If InStr(linha(0), "view") = 0 Then
                            Using dt2 As DataTable = AbrirSQL("SHOW COLUMNS FROM " & linha(0))
                                For Each linha2 As DataRow In dt2.Rows
                                    If InStr(linha2("Type"), "decimal") Then
                                        ExecutarSQL("UPDATE " & linha(0) & " SET " & linha2("Field") & "=0 WHERE " & linha2("Field") & " Is Null")
                                    ElseIf InStr(linha2("Type"), "int") Then
                                        ExecutarSQL("UPDATE " & linha(0) & " SET " & linha2("Field") & "=0 WHERE " & linha2("Field") & " Is Null")
                                    ElseIf InStr(linha2("Type"), "timestamp") Then
                                        'Verifica os campos TimeStamp ULTIMA MODIFICAÇÃO
                                        ExecutarSQL("UPDATE " & linha(0) & " SET " & linha2("Field") & "=Now() WHERE " & linha2("Field") & " Is Null OR " & linha2("Field") & "='00-00-000'")
                                    End If
                                Next
                            End Using
                        End If
                    Next
                End If
            End Using
        Catch ex As MySqlException
            objFuncoes.GravarLogEx("logConexoes", "ValidarValoresCampos", ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the column only when the table exists and the column does not. A VARCHAR definition
    ''' without COLLATE gets latin1_swedish_ci, e.g. "VARCHAR(60)" becomes "VARCHAR(60) COLLATE
    ''' latin1_swedish_ci".
    ''' </summary>
    Public Function CriarCampo(Tabela As String, Campo As String, Optional DefinicaoSQL As String = "") As Boolean
        If VerificarTabela(Tabela) Then
            If Not VerificarCampo(Tabela, Campo) Then
                If (DefinicaoSQL.ToUpper.Contains("VARCHAR")) And Not DefinicaoSQL.ToUpper.Contains("COLLATE") Then DefinicaoSQL &= " COLLATE latin1_swedish_ci"
                Return ExecutarSQL("ALTER TABLE " & Tabela & " ADD COLUMN " & Campo & " " & DefinicaoSQL & "")
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Drops the column only when both the table and the column exist; otherwise returns False.
    ''' </summary>
    Public Function ExcluirCampo(Tabela As String, Campo As String) As Boolean
        'Objetivo  : Excluir o Campo se a Tabela e o Campo existirem
        If VerificarTabela(Tabela) Then
            If VerificarCampo(Tabela, Campo) = True Then
                Return ExecutarSQL("ALTER TABLE " & Tabela & " DROP COLUMN " & Campo & "")
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Names are split on commas without trimming, and the result is True whenever the table
    ''' exists, however many columns were actually dropped.
    ''' </summary>
    Public Function ExcluirCampos(Tabela As String, Campos As String) As Boolean
        'Objetivo  : Excluir os Campos existentes se a Tabela existir
        If VerificarTabela(Tabela) Then
            Dim CamposExcluir() As String = Split(Campos, ",")
            For icont As Integer = 0 To UBound(CamposExcluir)
                If VerificarCampo(Tabela, CamposExcluir(icont)) = True Then
                    ExecutarSQL("ALTER TABLE " & Tabela & " DROP COLUMN " & CamposExcluir(icont) & "")
                End If
            Next
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' CHANGE COLUMN needs the full new definition, so DefinicaoSQL must repeat the type, e.g.
    ''' VARCHAR(60).
    ''' </summary>
    Public Function RenomearCampo(Tabela As String, CampoOrig As String, CampoDest As String, DefinicaoSQL As String) As Boolean
        'exemplo : ALTER TABLE tabela CHANGE COLUMN op_nome nome VARCHAR(60)

        If VerificarTabela(Tabela) Then
            If VerificarCampo(Tabela, CampoOrig) Then
                Return ExecutarSQL("ALTER TABLE " & Tabela & " CHANGE COLUMN " & CampoOrig & " " & CampoDest & " " & DefinicaoSQL & "")
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' MODIFY replaces the whole definition of an existing column; returns False when the table or
    ''' column is missing.
    ''' </summary>
    Public Function AlterarCampo(Tabela As String, NomeCampo As String, DefinicaoSQL As String) As Boolean
        If VerificarTabela(Tabela) Then
            If VerificarCampo(Tabela, NomeCampo) Then
                Return ExecutarSQL("ALTER TABLE " & Tabela & " MODIFY " & NomeCampo & " " & DefinicaoSQL & "")
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Both DBNull and Nothing become "", and anything else becomes its ToString text.
    ''' </summary>
    Public Function TratarDbNull(Valor As Object) As String
        If IsDBNull(Valor) Or IsNothing(Valor) Then
            Return ""
        Else
            Return Valor.ToString
        End If
    End Function

    ''' <summary>
    ''' Appends to the buffer and also sets UltimoErro to this message.
    ''' </summary>
    Private Sub AdicionarErro(Erro As String)
        listaErros.Append(Erro)
        UltimoErro = Erro
    End Sub

    ''' <summary>
    ''' Called at the start of the Inserir/Atualizar methods, so MostrarErros afterwards covers only
    ''' that operation.
    ''' </summary>
    Public Sub LimparErros()
        UltimoErro = ""
        listaErros.Clear()
    End Sub

    ''' <summary>
    ''' Shows all collected messages in one critical message box, and nothing when the buffer is
    ''' empty.
    ''' </summary>
    Public Sub MostrarErros()
        If listaErros.Length > 0 Then
            MsgBox(listaErros.ToString(), MsgBoxStyle.Critical)
        End If
    End Sub

    ''' <summary>
    ''' Root shape of the JSON file, an object with a Conexoes array; the constructor starts with an
    ''' empty list rather than Nothing.
    ''' </summary>
    Public Class ConexaoRootDTO
        Public Property Conexoes As List(Of ConexaoDTO)

        Public Sub New()
            MyBase.New()
            Me.Conexoes = New List(Of ConexaoDTO)
        End Sub
    End Class

    ''' <summary>
    ''' ServerPort is a String, so it holds both the text from files and ports converted from
    ''' numbers. LimitSQL 0 turns on the automatic LIMIT in AbrirSQL and AbrirDataTable.
    ''' </summary>
    Public Class ConexaoDTO
        Public Property Nome As String
        Public Property ServerName As String
        Public Property ServerPort As String
        Public Property DbName As String
        Public Property DbUserName As String
        Public Property DbUserPass As String
        Public Property PathUpdate As String
        Public Property LimitSQL As Integer
        Public Property UpdateTime As Integer
        Public Property StrConnection As String
        Public Property Status As Integer
    End Class


End Class
