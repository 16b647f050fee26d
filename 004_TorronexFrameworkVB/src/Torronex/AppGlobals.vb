' Holds application-wide settings and shared state: app identity, log file location, a shared
' helper instance, and an in-memory list of log entries.
Imports Torronex.FrameworkVB
Namespace Global.Torronex
Public Module AppGlobals
    Property App_Path As String
    Property App_Name As String
    Property App_Version As String

    Property Logs_Arquivo As String
    Property Logs_Diretorio As String
    Public objFuncoes As New clsFuncoes
    ''' <summary>
    ''' Module members are shared, so one list serves the whole application.
    ''' </summary>
    Public ListaLogs As New List(Of LogsDTO)

    ''' <summary>
    ''' DataHora is a string, so timestamps keep whatever format the writer used.
    ''' </summary>
    Public Class LogsDTO
        Public Property DataHora As String
        Public Property Origem As String
        Public Property Funcao As String
        Public Property TextoLog As String
    End Class
End Module
End Namespace
