' Talks to a menu and orders API through one clsApi instance configured once with a Bearer token.
' Get_Orders fills objOrders; the other methods mark an order received, post a product, and
' request the bill, close, reopen or transfer a numbered card. A call counts as done only when the
' HTTP call succeeds and the reply's success flag is true. Otherwise it logs objApi.Resposta and,
' apart from Get_Orders, leaves "ERR (status)" in RespostaApp.
Imports Newtonsoft.Json
Imports Torronex.FrameworkVB
Imports Torronex.Models.Integracoes.Sistemas.OiMenu


Namespace Integracoes.Sistemas
Public Class OiMenu
    Public objApi As New clsApi
    Public objOrders As New Order_Root

    Public Sub Configurar(token As String, Optional ApiUrl As String = "")
        ' An empty ApiUrl falls back to the default endpoint. The token is kept both in the header
        ' and in Access_Token.
        If ApiUrl = "" Then
            ApiUrl = "https://developers.oimenu.com.br/api"
        End If
        objApi.Configure(ApiUrl, "Bearer " & token, True, False)
        objApi.Access_Token = token
    End Sub

    Public Function Get_Orders() As Boolean
        objApi.Execute("GET", "/v2/orders", "", "json")
        If objApi.Success Then
            objOrders = JsonConvert.DeserializeObject(Of Order_Root)(objApi.Conteudo)
            ' An HTTP success whose body has success false still falls through to the log and
            ' returns False.
            If objOrders.success = True Then
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI", "OiMenu-Get_Orders", objApi.Resposta, True)
        Return False
    End Function

    ''' <summary>
    ''' Declared without As, so it returns Object holding a Boolean, as do the card methods below.
    ''' </summary>
    Public Function Put_Order_Received(id As String)
        objApi.Execute("PUT", "/v1/order/" & id & "/received", "", "json")
        If objApi.Success Then
            Dim json = Newtonsoft.Json.Linq.JObject.Parse(objApi.Conteudo)
            ' The reply must carry a success key. A JSON true prints as "True", so lowering
            ' accepts both the boolean and the string "true".
            If json("success").ToString().ToLower = "true" Then
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI", "OiMenu-Put_Order_Received", objApi.Resposta, False)
        ' Leaves, for example, "ERR (500)" in RespostaApp for the caller to show.
        objApi.RespostaApp = $"ERR ({objApi.StatusCode})"
        Return False
    End Function

    Public Function Post_Product(produto As Product)
        Dim payload = JsonConvert.SerializeObject(produto)
        objApi.Execute("POST", "/v1/product", payload, "json")
        If objApi.Success Then
            Dim json = Newtonsoft.Json.Linq.JObject.Parse(objApi.Conteudo)
            If json("success").ToString().ToLower = "true" Then
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI", "OiMenu-Post_Product", objApi.Resposta, False)
        objApi.RespostaApp = $"ERR ({objApi.StatusCode})"
        Return False
    End Function

    Public Function FecharComanda(numero As Integer)
        ' numero is the card number placed in the path; for example, 12 gives
        ' /v1/card/12/requestbill.
        objApi.Execute("PUT", "/v1/card/" & numero & "/requestbill", "", "json")
        If objApi.Success Then
            Dim json = Newtonsoft.Json.Linq.JObject.Parse(objApi.Conteudo)
            If json("success").ToString().ToLower = "true" Then
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI", "OiMenu-FecharComanda", objApi.Resposta, False)
        objApi.RespostaApp = $"ERR ({objApi.StatusCode})"
        Return False
    End Function

    Public Function ReceberComanda(numero As Integer)
        objApi.Execute("PUT", "/v1/card/" & numero & "/close", "", "json")
        If objApi.Success Then
            Dim json = Newtonsoft.Json.Linq.JObject.Parse(objApi.Conteudo)
            If json("success").ToString().ToLower = "true" Then
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI", "OiMenu-FecharComanda", objApi.Resposta, False)
        objApi.RespostaApp = $"ERR ({objApi.StatusCode})"
        Return False
    End Function

    Public Function ReabrirComanda(numero As Integer)
        objApi.Execute("PUT", "/v1/card/" & numero & "/reopen", "", "json")
        If objApi.Success Then
            Dim json = Newtonsoft.Json.Linq.JObject.Parse(objApi.Conteudo)
            If json("success").ToString().ToLower = "true" Then
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI", "OiMenu-ReabrirComanda", objApi.Resposta, False)
        objApi.RespostaApp = $"ERR ({objApi.StatusCode})"
        Return False
    End Function


    Public Function TransferirComanda(origem As Integer, destino As Integer)
        ' origem goes in the path and destino in the body: origem 5 and destino 9 send PUT
        ' /v1/card/5/transfer with {"cardNumber":9}.
        Dim payload = JsonConvert.SerializeObject(New With {.cardNumber = destino})
        objApi.Execute("PUT", "/v1/card/" & origem & "/transfer", payload, "json")
        If objApi.Success Then
            Dim json = Newtonsoft.Json.Linq.JObject.Parse(objApi.Conteudo)
            If json("success").ToString().ToLower = "true" Then
                Return True
            End If
        End If
        objFuncoes.GravarLog("logAPI", "OiMenu-TransferirComanda", objApi.Resposta, False)
        objApi.RespostaApp = $"ERR ({objApi.StatusCode})"
        Return False
    End Function

End Class
End Namespace
