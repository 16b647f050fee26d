' Drives a Pix payment API through one clsApi instance. ConfigurarApi picks the base URL and
' checks credentials, AutenticarApi posts objAuth to obtain tokens, and AtualizarToken renews
' them. The wallet and order methods then create, query, cancel and refund Pix orders. Each
' request passes a full URL built from objApi.BaseURL and tests the Boolean returned by Execute.
' Failures return False or Nothing, so callers must check results before use.
Imports Newtonsoft.Json
Imports Torronex.FrameworkVB
Imports Torronex.Models.Financeiro.Shipay

Namespace Integracoes.Financeiro
Public Class Shipay

    Public objApi As New clsApi
    Public objAuth As New Auth
    ''' <summary>
    ''' Set one hour ahead on each successful authentication or token refresh; for example, auth at
    ''' 10:00 gives 11:00. Nothing in this class reads it, so callers can compare it with the clock
    ''' to decide when to call AtualizarToken.
    ''' </summary>
    Public auth_refresh_date As DateTime

    Public Sub ConfigurarApi(Optional sandBox As Boolean = False)

        objApi.ConfigureAuth("Bearer")
        objApi.BaseURL = "https://api.shipay.com.br"

        ' Sandbox swaps the base URL and fills both keys, but client_id must already be set on
        ' objAuth by the caller.
        If sandBox Then
            objApi.BaseURL = "https://api-staging.shipay.com.br"
            objAuth.access_key = "YOUR_ACCESS_KEY"
            objAuth.secret_key = "YOUR_SECRET_KEY"
            MsgBox("Shipay em ambiente SandBox!", vbExclamation)
        End If

        ' Throws when any credential is empty, so the production path needs all three fields set
        ' on objAuth beforehand; Or evaluates all three tests.
        If objAuth.client_id = "" Or objAuth.access_key = "" Or objAuth.secret_key = "" Then
            Throw New Exception("Credenciais Shipay inválidas!")
        End If

    End Sub

    Public Function AutenticarApi() As Boolean

        ' The whole Auth object is serialized as the body, so its JSON field names come from that
        ' model.
        Dim body = JsonConvert.SerializeObject(objAuth)

        If objApi.Execute("POST", $"{objApi.BaseURL}/pdvauth", body, "json") Then
            objFuncoes.GravarLog("logAPI-Shipay", "AutenticarApi", $"clientId={objAuth.client_id}", False)
            auth_refresh_date = DateTime.Now.AddSeconds(3600)
            Return True
        Else
            objFuncoes.GravarLog("logAPI-Shipay", "AutenticarApi", $"ret={objApi.Conteudo}", True)
            Return False
        End If

    End Function

    Public Function AtualizarToken() As Boolean

        ' Reconfigures objApi with the refresh token as the Bearer header before calling the
        ' refresh endpoint.
        objApi.Configure(objApi.BaseURL, $"Bearer {objApi.Refresh_Token}", True, False)

        If objApi.Execute("POST", $"{objApi.BaseURL}/refresh-token", "", "json") Then
            objFuncoes.GravarLog("logAPI-Shipay", "AtualizarTokenApi", $"clientId={objAuth.client_id}", False)
            auth_refresh_date = DateTime.Now.AddSeconds(3600)
            Return True
        Else
            objFuncoes.GravarLog("logAPI-Shipay", "AtualizarTokenApi", $"ret={objApi.Conteudo}", True)
            Return False
        End If

    End Function

    Public Function BuscarCarteiras() As List(Of Torronex.Models.Financeiro.Shipay.Order.Wallet)

        If objApi.Execute("GET", $"{objApi.BaseURL}/v1/wallets", "", "json") Then

            objFuncoes.GravarLog("logAPI-Shipay", "BuscarCarteiras", $"{objApi.Conteudo}", False)

            ' Failure returns Nothing, which callers must tell apart from an empty wallet list.
            Return JsonConvert.DeserializeObject(Of List(Of Order.Wallet))(objApi.Conteudo)

        Else
            objFuncoes.GravarLog("logAPI-Shipay", "BuscarCarteiras", $"ret: {objApi.Conteudo}", True)
            Return Nothing
        End If

    End Function

    Public Function CriarPedidoPix(dados As String) As Order.CreateResponse

        ' Refuses to send without an access token, logging the body and returning Nothing. The
        ' same guard opens the query, cancel and refund methods.
        If objApi.Access_Token = String.Empty Then
            objFuncoes.GravarLog("logAPI-Shipay", "CriarPedidoPix", $"ret: {objApi.Conteudo}| body: {dados}", True)
            Return Nothing
        End If

        ' dados must already be JSON text; it is sent as is.
        If objApi.Execute("POST", $"{objApi.BaseURL}/order", dados, "json") Then

            objFuncoes.GravarLog("logAPI-Shipay", "CriarPedidoPix", $"{objApi.Conteudo}", False)

            Return JsonConvert.DeserializeObject(Of Torronex.Models.Financeiro.Shipay.Order.CreateResponse)(objApi.Conteudo)

        Else
            objFuncoes.GravarLog("logAPI-Shipay", "CriarPedidoPix", $"ret: {objApi.Conteudo}| body: {dados}", True)
            Return Nothing
        End If

    End Function

    Public Function BuscarStatusPagamentoPix(orderId As String) As Order.Created

        If objApi.Access_Token = String.Empty Then
            objFuncoes.GravarLog("logAPI-Shipay", "BuscarStatusPagamentoPix", $"ret: {objApi.Conteudo} | orderId: {orderId}", True)
            Return Nothing
        End If

        If objApi.Execute("GET", $"{objApi.BaseURL}/order/{orderId}", "", "json") Then

            objFuncoes.GravarLog("logAPI-Shipay", "BuscarStatusPagamentoPix", $"{objApi.Conteudo}", False)

            Return JsonConvert.DeserializeObject(Of Order.Created)(objApi.Conteudo)

        Else
            objFuncoes.GravarLog("logAPI-Shipay", "BuscarStatusPagamentoPix", $"ret: {objApi.Conteudo} | orderId: {orderId}", True)
            Return Nothing
        End If

    End Function

    Public Function CancelarPedidoPix(orderId As String) As Order.CancelResponse

        If objApi.Access_Token = String.Empty Then
            objFuncoes.GravarLog("logAPI-Shipay", "CancelarPedidoPix", $"ret: {objApi.Conteudo}", True)
            Return Nothing
        End If

        ' Cancel uses DELETE on the order path; the refund below uses DELETE on its /refund
        ' sub-path with a body.
        If objApi.Execute("DELETE", $"{objApi.BaseURL}/order/{orderId}", "", "json") Then

            objFuncoes.GravarLog("logAPI-Shipay", "CancelarPedidoPix", $"{objApi.Conteudo}", False)

            Return JsonConvert.DeserializeObject(Of Order.CancelResponse)(objApi.Conteudo)

        Else
            objFuncoes.GravarLog("logAPI-Shipay", "CancelarPedidoPix", $"ret: {objApi.Conteudo}", True)
            Return Nothing
        End If

    End Function

    Public Function EstornarPedidoPix(orderId As String, amount As Decimal) As Order.RefundResponse

        If objApi.Access_Token = String.Empty Then
            objFuncoes.GravarLog("logAPI-Shipay", "EstornarPedidoPix", $"ret: {objApi.Conteudo}", True)
            Return Nothing
        End If

        ' Serializes as an object with one Amount member; for example, amount 12.5 gives
        ' {"Amount":12.5}.
        Dim body = JsonConvert.SerializeObject(New With {.Amount = amount})

        If objApi.Execute("DELETE", $"{objApi.BaseURL}/order/{orderId}/refund", body, "json") Then

            objFuncoes.GravarLog("logAPI-Shipay", "EstornarPedidoPix", $"{objApi.Conteudo}", False)

            Return JsonConvert.DeserializeObject(Of Order.RefundResponse)(objApi.Conteudo)

        Else
            objFuncoes.GravarLog("logAPI-Shipay", "EstornarPedidoPix", $"ret: {objApi.Conteudo}", True)
            Return Nothing
        End If

    End Function

End Class
End Namespace
