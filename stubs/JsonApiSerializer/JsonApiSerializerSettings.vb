' Stand-in for the JsonApiSerializer package (not served for net48): only what RenbeRel calls.
' Reads a JSON:API document: each resource of "data" becomes one object, filled from its
' "attributes" with its "id".
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class JsonApiSerializerSettings
    Inherits JsonSerializerSettings

    Public Sub New()
        Converters.Add(New DocumentConverter())
    End Sub

    Private Class DocumentConverter
        Inherits JsonConverter

        ''' <summary>
        ''' No writing here, unlike JsonApiSerializer, which also serializes objects to JSON:API.
        ''' </summary>
        Public Overrides ReadOnly Property CanWrite As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides Function CanConvert(objectType As Type) As Boolean
            Return True
        End Function

        Public Overrides Function ReadJson(reader As JsonReader, objectType As Type, existingValue As Object, serializer As JsonSerializer) As Object
            Dim token As JToken = JToken.Load(reader)
            Dim documento = TryCast(token, JObject)
            If documento IsNot Nothing AndAlso documento.ContainsKey("data") Then
                Dim data As JToken = documento("data")
                If data.Type = JTokenType.Array Then
                    token = New JArray(data.Select(AddressOf Recurso))
                ElseIf data.Type = JTokenType.Object Then
                    token = Recurso(data)
                Else
                    token = data
                End If
            End If
            Return token.ToObject(objectType, JsonSerializer.CreateDefault())
        End Function

        ''' <summary>
        ''' Relationships and included resources are ignored, unlike JsonApiSerializer, which links
        ''' them into the objects.
        ''' </summary>
        Private Shared Function Recurso(data As JToken) As JObject
            Dim resultado = If(TryCast(data("attributes"), JObject)?.DeepClone(), New JObject())
            If data("id") IsNot Nothing Then resultado("id") = data("id")
            Return resultado
        End Function

        Public Overrides Sub WriteJson(writer As JsonWriter, value As Object, serializer As JsonSerializer)
            Throw New NotSupportedException()
        End Sub
    End Class
End Class
