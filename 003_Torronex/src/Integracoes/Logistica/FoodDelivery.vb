' Sends delivery orders to an external REST service through a single FrameworkVB.clsApi instance.
' ConfigurarApi stores the token, and AutenticarApi configures objApi with a fixed base URL and
' that token. CriarPedido then posts orders through the configured client and keeps the parsed
' reply in objPedidos.
Imports Newtonsoft.Json
Imports Torronex.Models.Crm
Imports Torronex.Models.Delivery
Imports Torronex.Models.Enums.Delivery
Imports Torronex.Models.Restaurante
Imports Torronex.Models.Integracoes.Logistica.FoodDelivery

Namespace Integracoes.Logistica

    Public Class FoodDelivery

        Public objApi As New FrameworkVB.clsApi
        Public objAutentica As New Models.Integracoes.Logistica.FoodDelivery.Autenticacao
        Public objPedidos As New Models.Integracoes.Logistica.FoodDelivery.OrderRetornoRoot

        Private objFuncoes As New FrameworkVB.clsFuncoes

        Public Sub ConfigurarApi(ByVal token As String)
            objAutentica.token = token
        End Sub

        ''' <summary>
        ''' An empty token returns False without touching objApi; otherwise the result is whatever
        ''' objApi.Success reports after Configure.
        ''' </summary>
        Public Function AutenticarApi() As Boolean

            objAutentica.baseURL = "https://app.foodydelivery.com/rest/1.2"

            If objAutentica.token <> "" Then
                objApi.Configure(objAutentica.baseURL, objAutentica.token, True)

                AutenticarApi = objApi.Success
                Exit Function
            End If

            AutenticarApi = False
        End Function

#Region "Dados para entrega da mesa"

        ''' <summary>
        ''' Relies on objApi having been configured by AutenticarApi, since Execute is given only a
        ''' relative path. On success objPedidos is replaced by the deserialized reply and the
        ''' response is logged. On failure objPedidos keeps its previous value and the response is
        ''' logged with the extra True argument.
        ''' </summary>
        Public Function CriarPedido(ByVal pedido As OrderEnvioRoot) As Boolean
            Dim jsonConteudo As String = JsonConvert.SerializeObject(pedido)

            objApi.Execute("POST", "/orders", jsonConteudo, "json")

            If objApi.Success Then
                objPedidos = JsonConvert.DeserializeObject(Of OrderRetornoRoot)(objApi.Conteudo)
                objFuncoes.GravarLog("logApi", "FD-CriarPedido", objApi.Resposta)
                CriarPedido = True
                Exit Function
            End If

            objFuncoes.GravarLog("logApi", "FD-CriarPedido", objApi.Resposta, True)
            CriarPedido = False
        End Function

#End Region


    End Class
End Namespace
