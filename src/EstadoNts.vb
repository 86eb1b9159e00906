''' <summary>
''' Holds one submission's state: the sent body, plus the document id, number, URL and operation key
''' that come back. From these it derives whether the submission is linked or may be edited.
''' </summary>
Public Class EstadoNts
    Public Property IdEnvio As Integer
    Public Property Cuerpo As String = ""
    Public Property DocId As String = ""
    Public Property Numero As String = ""
    Public Property UrlDocumento As String = ""
    Public Property ClaveOperacion As String = ""
    Public Property Contexto As String = ""
    Public Property Pendiente As Boolean
    Public Property Respuesta As String = ""
    Public Property Revision As Integer

    Public ReadOnly Property Vinculado As Boolean
        Get
            Return Pendiente OrElse DocId <> ""
        End Get
    End Property

    Public ReadOnly Property Editable As Boolean
        Get
            ' Example: DocId "A1" with an empty ClaveOperacion stays editable, but once both are
            ' filled, or while pending, it is not.
            Return Not Pendiente AndAlso (DocId = "" OrElse ClaveOperacion = "")
        End Get
    End Property
End Class
