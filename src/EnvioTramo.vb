''' <summary>
''' One leg of a shipment. IdEnvio and Orden are plain values and are not checked against the parent
''' or sibling legs.
''' </summary>
Public Class EnvioTramo

    ' Identificador del tramo
    Public Property IdTramo As Integer

    ' Relación con el envío padre
    Public Property IdEnvio As Integer

    ' Orden del tramo dentro del envío
    Public Property Orden As Integer

    ' Origen / destino del tramo
    Public Property Origen As String = ""
    Public Property Destino As String = ""

    ' Referencia interna del tramo
    Public Property Referencia As String = ""

    ' Observaciones del tramo
    Public Property Observaciones As String = ""

    ' Colección de líneas que forman parte del tramo
    Public Property Lineas As New List(Of EnvioLinea)

End Class
