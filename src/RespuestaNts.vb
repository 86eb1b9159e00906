''' <summary>
''' Holds an HTTP reply to a submission and classifies it as a success or a definitive rejection.
''' </summary>
Public Class RespuestaNts
    Public Property Http As Integer
    Public Property RawJson As String = ""
    Public Property DocId As String = ""
    Public Property Numero As String = ""
    Public Property UrlDocumento As String = ""
    Public Property Mensaje As String = ""

    Public ReadOnly Property Ok As Boolean
        Get
            ' A 200 reply that lacks DocId or UrlDocumento is neither Ok nor a definitive
            ' rejection.
            Return (Http = 200 OrElse Http = 201) AndAlso DocId <> "" AndAlso UrlDocumento <> ""
        End Get
    End Property

    Public ReadOnly Property RechazoDefinitivo As Boolean
        Get
            ' Codes outside this list, such as 500, return False here.
            Return New Integer() {401, 403, 404, 409, 413, 415, 422}.Contains(Http)
        End Get
    End Property
End Class
