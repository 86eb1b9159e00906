''' <summary>
''' IdTramo is a plain Integer, so a line outside any leg still holds zero by default.
''' </summary>
Public Class EnvioLinea

    ' Identificador de la línea
    Public Property IdLinea As Integer

    ' Relación con el envío padre
    Public Property IdEnvio As Integer

    ' Relación con el tramo al que pertenece
    Public Property IdTramo As Integer

    ' Orden dentro del tramo
    Public Property Orden As Integer

    ' Descripción de la mercancía
    Public Property Descripcion As String = ""

    ' Cantidad y unidad (opcionales)
    Public Property Cantidad As Double?
    ''' <summary>
    ''' Unlike Descripcion, this starts as Nothing.
    ''' </summary>
    Public Property Unidad As String

    ' Peso (opcional)
    Public Property PesoKg As Double?

End Class
