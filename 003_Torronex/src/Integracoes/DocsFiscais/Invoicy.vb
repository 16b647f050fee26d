' Builds a JWT signed with HMAC-SHA256 using the given secret. Its claims hold the partner key,
' Cnpj as subject, and issue and expiry times in Unix seconds.
Imports JWT
Imports JWT.Algorithms
Imports JWT.Serializers

Namespace Integracoes.DocsFiscais
Public Class Invoicy

    Public Function GenerateToken(Cnpj As String, partnerKey As String, secret As String) As String

        Dim epoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
        Dim iat As Double = (DateTime.UtcNow - epoch).TotalSeconds
        ' Tokens live two minutes: one issued at second N expires at N + 120, and both values keep
        ' their fractional seconds.
        Dim exp As Double = iat + 120

        Dim payload As New Dictionary(Of String, Object) From {
           {"partnerKey", partnerKey},
           {"sub", Cnpj},
           {"iat", iat},
           {"exp", exp}
       }

        Dim algorithm = New HMACSHA256Algorithm()
        Dim serializer = New JsonNetSerializer()
        Dim urlEncoder = New JwtBase64UrlEncoder()
        Dim encoder = New JwtEncoder(algorithm, serializer, urlEncoder)

        Dim token As String = encoder.Encode(payload, secret)

        Return token

    End Function

End Class
End Namespace
