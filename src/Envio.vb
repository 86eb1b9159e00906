''' <summary>
''' NumeroTramos is a separate value; this class does not keep it in step with Tramos.Count.
''' </summary>
Public Class Envio

    ' Cabecera del envío
    Public Property IdEnvio As Integer
    Public Property NumeroTramos As Integer

    ' Cargador
    Public Property CargadorNombre As String = ""
    Public Property CargadorNif As String = ""
    Public Property CargadorDomicilio As String = ""

    ' Transportista
    Public Property TransportistaNombre As String = ""
    Public Property TransportistaNif As String = ""

    ' Datos operativos
    Public Property Origen As String = ""
    Public Property Destino As String = ""
    Public Property FechaTransporte As Date?
    Public Property MatriculaTractora As String = ""
    Public Property MatriculaRemolque As String = ""
    Public Property Observaciones As String = ""       ' Texto libre del encabezado
    Public Property NumAlbaran As String = ""          ' Número de albarán del transportista
    Public Property ModoEdicionTransportista As String = "operativo"

    ' Datos devueltos por ALDATOR
    Public Property AldatorId As Integer?
    ''' <summary>
    ''' Unlike the strings above, these have no empty default and stay Nothing until the service
    ''' response is stored.
    ''' </summary>
    Public Property AldatorToken As String
    Public Property AldatorUrl As String
    Public Property AldatorUrlEdicion As String
    Public Property AldatorEstadoCumplimentacion As String
    Public Property AldatorFechaFinalizacion As Date?
    Public Property AldatorVersion As Integer?
    Public Property AldatorEnviadoEl As Date?

    ' Detalle de tramos y líneas
    Public Property Tramos As New List(Of EnvioTramo)

    ' Líneas de envío directo sin tramos
    Public Property Lineas As New List(Of EnvioLinea)

    ' Helper readonly
    Public ReadOnly Property EnviadoAAldator As Boolean
        Get
            ' Only a positive AldatorId counts as sent, so a null, zero or negative id leaves the
            ' shipment marked as not submitted.
            Return (AldatorId.HasValue AndAlso AldatorId.Value > 0)
        End Get
    End Property

End Class
