' Stand-in for Oracle.ManagedDataAccess.Client (not served for net48): only what RenbeRel calls.
' The connect descriptor (HOST, PORT, SERVICE_NAME) with User Id and Password opens a PostgreSQL
' connection through Npgsql: SERVICE_NAME is the database, the schema is named in the SQL.
Imports System.Text.RegularExpressions
Imports Npgsql

Public Class OracleConnection
    Implements IDisposable

    Friend ReadOnly Conexao As NpgsqlConnection

    Public Sub New(connectionString As String)
        Dim valor = Function(nome As String) Regex.Match(connectionString, "\b" & nome & "\s*=\s*([^();]*)", RegexOptions.IgnoreCase).Groups(1).Value.Trim()
        Dim builder As New NpgsqlConnectionStringBuilder With {
            .Host = valor("HOST"), .Database = valor("SERVICE_NAME"),
            .Username = valor("User Id"), .Password = valor("Password")}
        If valor("PORT") <> "" Then builder.Port = CInt(valor("PORT"))
        Conexao = New NpgsqlConnection(builder.ConnectionString)
    End Sub

    Public ReadOnly Property State As ConnectionState
        Get
            Return Conexao.State
        End Get
    End Property

    Public Sub Open()
        Conexao.Open()
    End Sub

    Public Sub Close()
        Conexao.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Conexao.Dispose()
    End Sub
End Class

Public Class OracleCommand
    Private ReadOnly Comando As NpgsqlCommand

    Public Sub New(commandText As String, connection As OracleConnection)
        Comando = New NpgsqlCommand(commandText, connection.Conexao)
    End Sub

    Public Function ExecuteReader() As OracleDataReader
        Return New OracleDataReader(Comando.ExecuteReader())
    End Function
End Class

Public Class OracleDataReader
    Private ReadOnly Leitor As NpgsqlDataReader

    Friend Sub New(leitor As NpgsqlDataReader)
        Me.Leitor = leitor
    End Sub

    Public Function Read() As Boolean
        Return Leitor.Read()
    End Function

    Default Public ReadOnly Property Item(name As String) As Object
        Get
            Return Leitor(name)
        End Get
    End Property
End Class
