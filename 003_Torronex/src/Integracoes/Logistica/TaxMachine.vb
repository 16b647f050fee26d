' Requests delivery estimates and opens deliveries on an external dispatch API. ConfigurarApi
' stores an API key and Basic credentials. AutenticarApi picks the trial or production base URL
' from objApi.SandBox and configures objApi with Basic authentication. The two request methods
' then add the api-key header, call the service and keep the parsed reply in objEstimarEntrega or
' objAbrirEntrega. A call counts as successful only when the HTTP request succeeds and the JSON
' body has success set to true; both successful and failed replies are logged.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Torronex.Models.Crm
Imports Torronex.Models.Delivery
Imports Torronex.Models.Enums.Delivery
Imports Torronex.Models.Integracoes
Imports Torronex.Models.Integracoes.Logistica.TaxMachine
Imports Torronex.Models.Terminal

Namespace Integracoes.Logistica

    Public Class TaxMachine

        Public objApi As New FrameworkVB.clsApi
        Public ObjAutentica As New Models.Integracoes.Logistica.TaxMachine.Autenticacao

        Public objEstimarEntrega As New Models.Integracoes.Logistica.TaxMachine.Estimar_Retorno
        Public objAbrirEntrega As New Models.Integracoes.Logistica.TaxMachine.Entrega_Retorno
        Public objRetornoErros As New Models.Integracoes.Logistica.TaxMachine.Response_Erro

        Private objFuncoes As New FrameworkVB.clsFuncoes

        ''' <summary>
        ''' Only stores the values; nothing is sent until AutenticarApi and the request methods run.
        ''' </summary>
        Public Sub ConfigurarApi(ByVal apikey As String, username As String, password As String)
            ObjAutentica.apikey = apikey
            ObjAutentica.username = username
            ObjAutentica.password = password
        End Sub

        Public Function AutenticarApi() As Boolean

            ' The sandbox choice is read from objApi, and a message box warns the user each time
            ' authentication runs in trial mode.
            If objApi.SandBox Then
                ObjAutentica.baseURL = "https://api-trial.taximachine.com.br/api/integracao"
                MsgBox("TaxMachine em SANDBOX!", vbExclamation)
            Else
                ObjAutentica.baseURL = "https://api.taximachine.com.br/api/integracao"
            End If

            ' Both username and password must be non-empty, or objApi is left unconfigured and False
            ' is returned.
            If ObjAutentica.username <> "" And ObjAutentica.password <> "" Then
                ' Returns True as soon as objApi is configured locally. No request is made here,
                ' so rejected credentials show up only in the replies to later calls.
                objApi.Configure(ObjAutentica.baseURL)
                objApi.ConfigureAuthBasic(ObjAutentica.username, ObjAutentica.password, ObjAutentica.baseURL)
                Return True
            End If

            AutenticarApi = False
        End Function

#Region "Dados para entrega da mesa"

        Public Function EstimarEntrega(ByVal dadosentrega As Estimar_Root) As Boolean

            ' The api-key header is added on every call, alongside the Basic credentials set in
            ' AutenticarApi.
            objApi.AddHeader("api-key", ObjAutentica.apikey)

            ' Each readable property of dadosentrega becomes a parameter named after the property.
            ' A property is skipped when its value converts through CStr to Nothing or an empty
            ' string.
            For Each auxProperty As System.Reflection.PropertyInfo In dadosentrega.GetType.GetProperties
                If auxProperty.CanRead And Not String.IsNullOrEmpty(CStr(auxProperty.GetValue(dadosentrega))) Then
                    objApi.AddParameter(auxProperty.Name, CStr(auxProperty.GetValue(dadosentrega)), "json")
                    Continue For
                End If
            Next

            ' This is a GET with an empty body, so the data travels only as the parameters added
            ' above.
            objApi.Execute("GET", "/estimarEntrega", "", "json")

            If objApi.Success Then

                ' The body is parsed once to read the success flag. A JSON boolean true prints as
                ' "True" through ToString, and LCase turns it into "true" for the comparison.
                Dim jObject As JObject = JObject.Parse(objApi.Conteudo)

                'Retorno bem sucedido.
                If LCase(jObject.Item("success").ToString) = "true" Then
                    ' objEstimarEntrega is replaced only on success; on failure the previous
                    ' estimate stays in place.
                    objEstimarEntrega = JsonConvert.DeserializeObject(Of Estimar_Retorno)(objApi.Conteudo)
                    objFuncoes.GravarLog("logApi", "TM-EstimarEntrega", objApi.Resposta)
                    EstimarEntrega = True
                    Exit Function
                End If

            End If

            ' Reached when the HTTP call fails or success is not true; the response is logged with
            ' the True flag and False is returned.
            objFuncoes.GravarLog("logApi", "TM-EstimarEntrega", objApi.Resposta, True)
            EstimarEntrega = False
        End Function


        ''' <summary>
        ''' Follows the same success rule as EstimarEntrega, but dadosentrega is serialized whole
        ''' into a JSON POST body instead of being sent as parameters.
        ''' </summary>
        Public Function AbrirEntrega(ByVal dadosentrega As Entrega_Root) As Boolean

            objApi.AddHeader("api-key", ObjAutentica.apikey)

            Dim jsonConteudo As String = JsonConvert.SerializeObject(dadosentrega)

            objApi.Execute("POST", "/abrirEntrega", jsonConteudo, "json")

            If objApi.Success Then

                Dim jObject As JObject = JObject.Parse(objApi.Conteudo)

                'Retorno bem sucedido.
                If LCase(jObject.Item("success").ToString) = "true" Then

                    ' objAbrirEntrega is replaced only on success, so after a failure it still
                    ' holds the previous delivery reply.
                    objAbrirEntrega = JsonConvert.DeserializeObject(Of Entrega_Retorno)(objApi.Conteudo)
                    objFuncoes.GravarLog("logApi", "TM-AbrirEntrega", objApi.Resposta)
                    AbrirEntrega = True
                    Exit Function
                End If

            End If

            objFuncoes.GravarLog("logApi", "TM-AbrirEntrega", objApi.Resposta, True)
            AbrirEntrega = False
        End Function

#End Region


    End Class
End Namespace
