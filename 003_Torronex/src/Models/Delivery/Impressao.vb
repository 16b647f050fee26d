Namespace Models.Delivery
    ''' <summary>
    ''' Uma linha do cupom: Tipo TXT (Texto1 e, opcional, Texto2), LIN ou ESP; Parametros com as marcas FB e TC.
    ''' </summary>
    Public Class Impressao
        Public Property Tipo As String = ""
        Public Property Texto1 As String = ""
        Public Property Texto2 As String = ""
        Public Property Parametros As String = ""
    End Class
End Namespace
