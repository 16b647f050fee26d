' Client for the PosControle REST API, built on one clsApi instance and one authentication model.
' ConfigurarApi stores the subscription key and credentials, and AutenticarApi logs in and
' installs the bearer token on objApi. The Get_ and Post_ methods rely on that state, because they
' reuse the same objApi with its base URL and authorization. Each request resends the subscription
' key header, and Newtonsoft.Json deserializes the response into the PosControle models. A failed
' request yields Nothing, and the Post methods also log the response.
Imports Torronex.FrameworkVB
Imports Newtonsoft.Json
Imports Torronex.Models.Integracoes.Sistemas.PosControle

Namespace Integracoes.Sistemas
    Public Class PosControle

        ''' <summary>
        ''' Shared client state: AutenticarApi configures it, and each method reads Success,
        ''' Conteudo or Resposta right after its own Execute, so every call overwrites the result of
        ''' the previous one.
        ''' </summary>
        Public objApi As New clsApi
        ''' <summary>
        ''' Holds the base URL and credentials. ConfigurarApi fills it, AutenticarApi reads it, and
        ''' every request reads it again for the subscription key.
        ''' </summary>
        Public objAuth As New Models.Integracoes.Sistemas.PosControle.Autenticacao

        ''' <summary>
        ''' Configura a Subscriptio Key a ser utilizada durante a autenticação
        ''' </summary>
        Public Sub ConfigurarApi(ByVal subscriptionkey As String, ByVal username As String, ByVal password As String)
            objAuth.subscriptionkey = subscriptionkey
            objAuth.username = username
            objAuth.password = password
        End Sub


        ''' <summary>
        ''' Realiza a autenticação com a API
        ''' </summary>
        Public Function AutenticarApi() As Boolean
            'Sempre a mesma produção
            objAuth.baseurl = "https://api.poscontrole.com.br" 'producao

#Region " Conecta ao servidor "
            ' All three values must be non-empty. In VB a Nothing string equals "", so unset
            ' fields also fail this test and lead directly to the log and the False result.
            If objAuth.subscriptionkey <> "" And objAuth.username <> "" And objAuth.password <> "" Then
                ' The credentials are form-encoded after Uri.EscapeDataString, so a password like
                ' "a&b" is sent as "a%26b" and cannot split the body into extra fields.
                objApi.Configure(objAuth.baseurl, "", True, False)

                'Chave de inscrição da API
                objApi.AddHeader("Ocp-Apim-Subscription-Key", objAuth.subscriptionkey)

                'Dados do Body
                Dim data As String = $"username={Uri.EscapeDataString(objAuth.username)}&password={Uri.EscapeDataString(objAuth.password)}"

                'Executando a rota de login
                objApi.Execute("POST", objApi.BaseURL & "/v2/auth/token", data, "form")

                ' On success, the access token from the login response is installed as a Bearer
                ' authorization on objApi, which all later requests reuse.
                If objApi.Success Then
                    'Pegando o token
                    objApi.ConfigureAuth("Bearer " & objApi.Access_Token)
                    Return True
                End If
            End If
#End Region

            ' This point is reached both when a credential is empty and when the login request
            ' fails.
            objFuncoes.GravarLog("logAPI-PosControle", "AutenticarApi", objApi.Conteudo, True)
            Return False
        End Function

        ''' <summary>
        ''' Recupera as categorias presentes no painel
        ''' </summary>
        Public Function Get_Groups() As ProductGroupRoot
#Region " Recupera os grupos "

            ' Only a path is given here, so the request depends on the base URL set during
            ' AutenticarApi. A failure returns Nothing without logging, so callers must check for
            ' Nothing.
            objApi.AddHeader("Ocp-Apim-Subscription-Key", objAuth.subscriptionkey)
            objApi.Execute("GET", "/v2/productgroups", "", "json")
            If objApi.Success Then Return JsonConvert.DeserializeObject(Of ProductGroupRoot)(objApi.Conteudo)
            Return Nothing

#End Region
        End Function

        ''' <summary>
        ''' Salva as categorias
        ''' </summary>
        Public Function Post_Group(ByVal grupo As ProductGroupRoot) As ProductGroupRetRoot
#Region " Salva as categorias "

            'Serializando em JSON
            Dim data As String = JsonConvert.SerializeObject(grupo)
            Dim retorno As ProductGroupRetRoot

            objApi.AddHeader("Ocp-Apim-Subscription-Key", objAuth.subscriptionkey)
            objApi.Execute("POST", "/v2/productgroups", data, "json")

            ' A failed save writes objApi.Resposta to the log and returns Nothing. On success,
            ' Conteudo is parsed into ProductGroupRetRoot, a different type from the
            ' ProductGroupRoot that was sent.
            If objApi.Success = False Then
                objFuncoes.GravarLog("logAPI-PosControle", "Post_Group", objApi.Resposta, True)
                Return Nothing
            End If

            'Recuperando
            retorno = JsonConvert.DeserializeObject(Of ProductGroupRetRoot)(objApi.Conteudo)

            Return retorno

#End Region
        End Function

        ''' <summary>
        ''' Recupera as unidades presente no painel
        ''' </summary>
        Public Function Get_UnitTypes() As UnitTypeRoot
#Region " Recupera as unidades "

            ' Follows the same pattern as Get_Groups: subscription header, relative GET,
            ' deserialization on success, and otherwise Nothing with no log entry.
            objApi.AddHeader("Ocp-Apim-Subscription-Key", objAuth.subscriptionkey)
            objApi.Execute("GET", "/v2/unittypes", "", "json")
            If objApi.Success Then Return JsonConvert.DeserializeObject(Of UnitTypeRoot)(objApi.Conteudo)
            Return Nothing

#End Region
        End Function

        ''' <summary>
        ''' Recupera os produtos presente no painel
        ''' </summary>
        Public Function Get_Products() As ProductRoot
#Region " Recupera os produtos "

            objApi.AddHeader("Ocp-Apim-Subscription-Key", objAuth.subscriptionkey)
            objApi.Execute("GET", "/v2/products", "", "json")
            If objApi.Success Then Return JsonConvert.DeserializeObject(Of ProductRoot)(objApi.Conteudo)
            Return Nothing

#End Region
        End Function

        ''' <summary>
        ''' Salva os produtos
        ''' </summary>
        Public Function Post_Product(ByVal grupo As ProductRoot) As ProductRoot
#Region " Salva os produtos "

            'Serializando em JSON
            Dim data As String = JsonConvert.SerializeObject(grupo)
            Dim retorno As ProductRoot

            objApi.AddHeader("Ocp-Apim-Subscription-Key", objAuth.subscriptionkey)
            objApi.Execute("POST", "/v2/products", data, "json")

            ' Unlike Post_Group, the response is parsed into the same ProductRoot type that was
            ' sent.
            If objApi.Success = False Then
                objFuncoes.GravarLog("logAPI-PosControle", "Post_Group", objApi.Resposta, True)
                Return Nothing
            End If

            'Recuperando
            retorno = JsonConvert.DeserializeObject(Of ProductRoot)(objApi.Conteudo)

            Return retorno

#End Region
        End Function


#Region "Cobranças"

        Public Function Post_Payment(ByVal cobranca As Cobranca_Envio) As Cobranca_Retorno
            'Serializando em JSON
            Dim data As String = JsonConvert.SerializeObject(cobranca)
            Dim retorno As Cobranca_Retorno

            objApi.AddHeader("Ocp-Apim-Subscription-Key", objAuth.subscriptionkey)
            ' Charges go to the v3 route, while the catalogue calls use v2. The Cobranca_Envio is
            ' serialized as it is, and the reply is read as Cobranca_Retorno.
            objApi.Execute("POST", "/v3/pedidos/newitem", data, "json")

            If objApi.Success = False Then
                objFuncoes.GravarLog("logAPI-PosControle", "Post_Payment", objApi.Resposta, True)
                Return Nothing
            End If

            'Recuperando
            retorno = JsonConvert.DeserializeObject(Of Cobranca_Retorno)(objApi.Conteudo)

            Return retorno
        End Function

#End Region

    End Class
End Namespace
