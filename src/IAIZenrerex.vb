''' <summary>
''' The AI service client: server address, key and one request.
''' </summary>
Friend Interface IAIZenrerex
    Property URLSERVER As String
    Property KEYAPI As String
    Function sendrequest(typeservice As String, prompt As String, descriptiondb As String) As Newtonsoft.Json.Linq.JObject
End Interface
