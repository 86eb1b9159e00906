''' <summary>
''' Result holder with an Ok flag and an [Error] text. IdAldator and NumVersion are Integer?, so a
''' result without an identifier or version can leave them as Nothing instead of 0.
''' </summary>
Public Class AldatorRespuesta
    Public Property Ok As Boolean
    Public Property IdAldator As Integer?
    Public Property Token As String
    Public Property Url As String
    Public Property UrlDocumento As String
    Public Property UrlDescargaPdf As String
    Public Property UrlEdicion As String
    Public Property ModoEdicionTransportista As String
    Public Property EstadoCumplimentacion As String
    Public Property FechaFinalizacion As String
    Public Property NumVersion As Integer?
    Public Property Pdf As Boolean
    Public Property Reparto As Boolean
    ''' <summary>
    ''' NumeroEnvios is a plain Integer, so it reads as 0 when nothing sets it, unlike the nullable
    ''' fields above.
    ''' </summary>
    Public Property NumeroEnvios As Integer
    ''' <summary>
    ''' The brackets are needed because Error is a reserved word in Visual Basic.
    ''' </summary>
    Public Property [Error] As String
    Public Property RawJson As String
End Class

Public Class AldatorConsulta
    Public Property Ok As Boolean
    Public Property IdAldator As Integer?
    Public Property Url As String
    Public Property UrlDocumento As String
    Public Property UrlDescargaPdf As String
    Public Property UrlEdicion As String
    Public Property ModoEdicionTransportista As String
    Public Property EstadoCumplimentacion As String
    ''' <summary>
    ''' Dates are kept as String throughout these classes, so no parsing or time-zone conversion
    ''' happens here and callers must parse them themselves.
    ''' </summary>
    Public Property FechaUltimoGuardado As String
    Public Property FechaFinalizacion As String
    Public Property NumVersion As Integer?
    Public Property FechaTransporte As String
    Public Property Anulado As Boolean
    Public Property Terminado As Boolean
    Public Property Albaranado As Boolean
    Public Property NumAlbaran As String
    Public Property Reparto As Boolean
    Public Property NumeroEnvios As Integer

    ''' <summary>
    ''' Both lists are created with the instance, so a new AldatorConsulta has empty lists instead
    ''' of Nothing and can be looped over without a null check.
    ''' </summary>
    Public Property Tramos As New List(Of EnvioTramo)
    Public Property Lineas As New List(Of EnvioLinea)

    Public Property [Error] As String
    Public Property RawJson As String
End Class

Public Class AldatorItem
    ''' <summary>
    ''' Unlike the result classes, IdAldator here is a non-nullable Integer and stays 0 if unset.
    ''' </summary>
    Public Property IdAldator As Integer
    Public Property FechaTransporte As String
    Public Property CargadorNombre As String
    Public Property Origen As String
    Public Property Destino As String
    Public Property Mercancia As String
    Public Property NumVersion As Integer?
    Public Property Url As String
    Public Property UrlDocumento As String
    Public Property UrlDescargaPdf As String
    Public Property UrlEdicion As String
    Public Property EstadoCumplimentacion As String
    Public Property FechaCreacion As String
    Public Property FechaModificacion As String
    Public Property FechaRegistro As String
    Public Property OrigenRegistro As String
    Public Property IdExterno As String
    Public Property Anulado As Boolean
    Public Property Terminado As Boolean
    Public Property Albaranado As Boolean
    Public Property NumAlbaran As String
    Public Property Reparto As Boolean
    Public Property NumeroEnvios As Integer
End Class

Public Class AldatorListado
    Public Property Ok As Boolean
    ''' <summary>
    ''' Total is a separate field from Items.Count, and nothing in this class ties the two together.
    ''' </summary>
    Public Property Total As Integer
    Public Property Items As New List(Of AldatorItem)
    Public Property [Error] As String
    Public Property RawJson As String
End Class
Public Class AldatorBusqueda
    Public Property Ok As Boolean
    Public Property Encontrado As Boolean          ' si existe o no un ALDATOR para ese criterio
    ''' <summary>
    ''' Being nullable, IdAldator can stay Nothing when Encontrado is False.
    ''' </summary>
    Public Property IdAldator As Integer?
    Public Property Url As String
    Public Property UrlDocumento As String
    Public Property UrlEdicion As String
    Public Property EstadoCumplimentacion As String
    Public Property NumVersion As Integer?
    Public Property [Error] As String
    Public Property RawJson As String
End Class

Public Class AldatorVersionInfo
    ''' <summary>
    ''' Actual marks which entry is current, while AldatorHistorial also carries NumVersionActual;
    ''' nothing in these classes keeps the two consistent.
    ''' </summary>
    Public Property NumVersion As Integer
    Public Property Actual As Boolean
    Public Property FechaCreacion As String
    ''' <summary>
    ''' TamanoBytes is a 32-bit Integer, so sizes above Integer.MaxValue (2,147,483,647 bytes)
    ''' cannot be held.
    ''' </summary>
    Public Property TamanoBytes As Integer
    Public Property UrlDescarga As String
End Class

Public Class AldatorHistorial
    Public Property Ok As Boolean
    Public Property IdAldator As Integer
    Public Property NumVersionActual As Integer?
    ''' <summary>
    ''' Starts as an empty list, so a history with no versions gives Count 0 rather than Nothing.
    ''' </summary>
    Public Property Versiones As New List(Of AldatorVersionInfo)
    Public Property [Error] As String
    Public Property RawJson As String
End Class
