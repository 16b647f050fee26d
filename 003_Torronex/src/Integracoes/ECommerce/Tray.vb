' Wraps a store platform's web API with one clsApi instance and keeps each reply in public fields:
' objAuth for tokens, objOrders and objOrder for orders, objListProducts for product pages and
' objCustomer for a customer. Configurar stores the authorization code, and Autenticar exchanges
' it for tokens and sets the store base URL. The other calls depend on both, since they use
' relative paths and append objAuth.Access_Token to the query string. Calls return True or False,
' and failures are logged, except in Put_Product.
Imports Newtonsoft.Json
Imports Torronex.FrameworkVB
Imports Torronex.Models.Integracoes.ECommerce.Tray

Namespace Integracoes.ECommerce
Public Class Tray

    Public objApi As New clsApi
    Public objAuth As New Authentication
    Public objOrder As New Order_Root
    Public objOrders As New List(Of Order_Root)
    ''' <summary>
    ''' Stays Nothing until Get_ListProducts or Get_Product succeeds; each success replaces the
    ''' whole page.
    ''' </summary>
    Public objListProducts As Product_Root_List
    Public objCustomer As New Customer
    Private Property Code As String

    Public Sub Configurar(code As String)
        Me.Code = code
    End Sub

    Public Function Autenticar(DominioLoja As String) As Boolean

        objAuth.Consumer_Key = "YOUR_CONSUMER_KEY"
        objAuth.Consumer_Secret = "YOUR_CONSUMER_SECRET"
        ' Configurar must run first; otherwise the exchange sends an empty code.
        objAuth.Code = Code

        Dim body As String = "consumer_key=" & objAuth.Consumer_Key
        body &= "&consumer_secret=" & objAuth.Consumer_Secret
        body &= "&code=" & objAuth.Code
        ' DominioLoja becomes the subdomain of the base URL, and every later relative path reuses
        ' it.
        objApi.Configure("https://" & DominioLoja & ".commercesuite.com.br/web_api", "", True, False)
        objApi.AddParameter("application/x-www-form-urlencoded", body, "json", "body")
        objApi.Execute("POST", "/auth", "", "form")
        If objApi.Success Then
            ' The new tokens are read from objApi after the call and copied into objAuth, which
            ' all later requests use.
            objAuth.Access_Token = objApi.Access_Token
            objAuth.Refresh_Token = objApi.Refresh_Token
            Return True
        Else
            objFuncoes.GravarLog("logAPI-Tray", "AutenticarApi", objApi.Resposta, True)
            Return False
        End If

    End Function

    ''' <summary>
    ''' Sends the stored refresh token and, on success, overwrites both tokens in objAuth. It relies
    ''' on the base URL set by Autenticar.
    ''' </summary>
    Public Function RefreshApi() As Boolean

        Dim body As String = "refresh_token=" & objAuth.Refresh_Token

        objApi.AddParameter("application/x-www-form-urlencoded", body, "json", "body")
        objApi.Execute("GET", "/auth", "", "form")

        If objApi.Success Then
            objAuth.Access_Token = objApi.Access_Token
            objAuth.Refresh_Token = objApi.Refresh_Token
            Return True
        Else
            objFuncoes.GravarLog("logAPI-Tray", "RefreshApi", objApi.Resposta, True)
            Return False
        End If

    End Function

    Public Function Get_ListProducts(Optional pagina As Integer = 0) As Boolean

        Dim strPage As String = ""
        ' Page 0, the default, omits the page parameter; pagina 3 appends "&page=3" after the
        ' access token.
        If pagina > 0 Then
            strPage = "&page=" & pagina
        End If

        objApi.Execute("GET", "/products?access_token=" & objAuth.Access_Token & strPage, "", "json")

        If objApi.Success Then
            objListProducts = JsonConvert.DeserializeObject(Of Product_Root_List)(objApi.Conteudo)
            Return True
        Else
            objFuncoes.GravarLog("logAPI-Tray", "Get_Orders", objApi.Resposta, True)
            Return False
        End If

    End Function

    Public Function Get_Orders() As Boolean
        objApi.Execute("GET", "/orders?access_token=" & objAuth.Access_Token, "", "json")
        If objApi.Success Then
            ' Untyped DeserializeObject yields a JSON object. Its "Orders" member is turned back
            ' into text so it can be deserialized as a typed list that replaces objOrders.
            Dim ster As String = JsonConvert.DeserializeObject(objApi.Conteudo).Item("Orders").ToString()
            objOrders = JsonConvert.DeserializeObject(Of List(Of Order_Root))(ster).ToList()
            Return True
        Else
            objFuncoes.GravarLog("logAPI-Tray", "Get_Orders", objApi.Resposta, True)
            Return False
        End If
    End Function

    Public Function Get_Order(orderid As String) As Boolean
        objApi.Execute("GET", "/orders/" & orderid & "?access_token=" & objAuth.Access_Token, "", "json")
        If objApi.Success Then
            objOrder = JsonConvert.DeserializeObject(Of Order_Root)(objApi.Conteudo)
            Return True
        Else
            objFuncoes.GravarLog("logAPI-Tray", "Get_Order", objApi.Resposta, True)
            Return False
        End If
    End Function

    Public Function Get_Customer(customerid As String) As Boolean
        objApi.Execute("GET", "/customers/" & customerid & "?access_token=" & objAuth.Access_Token, "", "json")
        If objApi.Success Then
            ' Same two-step parse as Get_Orders, keeping only the "Customer" member.
            Dim ster As String = JsonConvert.DeserializeObject(objApi.Conteudo).Item("Customer").ToString()
            objCustomer = JsonConvert.DeserializeObject(Of Customer)(ster)
            Return True
        Else
            objFuncoes.GravarLog("logAPI-Tray", "Get_Customer", objApi.Resposta, True)
            Return False
        End If
    End Function

    Public Function Get_Product(filter As String) As Boolean
        ' filter is appended raw after "&", so the caller supplies complete key=value pairs.
        objApi.Execute("GET", "/products?access_token=" & objAuth.Access_Token & "&" & filter, "", "json")
        If objApi.Success Then
            objListProducts = JsonConvert.DeserializeObject(Of Product_Root_List)(objApi.Conteudo)
            Return True
        Else
            objFuncoes.GravarLog("logAPI-Tray", "Get_Product", objApi.Resposta, True)
            Return False
        End If
    End Function

    Public Function Put_Product(id As String, produto As Product_Root_Envio) As Boolean
        Dim payload = JsonConvert.SerializeObject(produto)
        objApi.Execute("PUT", "/products/" + id + "?access_token=" & objAuth.Access_Token, payload, "json")
        If objApi.Success Then
            Return True
        Else
            ' On failure the status code is left in RespostaApp, e.g. "ERR (404)", instead of
            ' being written to the log.
            objApi.RespostaApp = $"ERR ({objApi.StatusCode})"
            Return False
        End If
    End Function

End Class
End Namespace
