' Sustituto del servicio web ALDATOR: guarda en un fichero JSON todo lo que conserva (documentos con
' sus datos, fechas, tokens y PDF de cada versión; documentos NTS; respuestas por Idempotency-Key),
' para que sobrevivan a un reinicio como en el servicio real. Sin fichero, todo queda en memoria.
Imports System.Web.Script.Serialization

Partial Public Class ServidorAldator

    Private ReadOnly _fichero As String
    Private ReadOnly _jsFichero As New JavaScriptSerializer() With {.MaxJsonLength = Integer.MaxValue}

    Private Sub Cargar()
        If _fichero Is Nothing OrElse Not IO.File.Exists(_fichero) Then Return
        Dim almacen = _jsFichero.Deserialize(Of Almacen)(IO.File.ReadAllText(_fichero))
        For Each doc In almacen.Documentos
            ' Las listas anidadas de los datos vuelven como ArrayList: se leen otra vez como llegaron
            ' en la petición, con Object() (ServidorAldator.Lista).
            doc.Datos = DirectCast(_js.DeserializeObject(_js.Serialize(doc.Datos)), Dictionary(Of String, Object))
            ' El serializador devuelve las fechas en UTC; el servicio trabaja en hora local.
            doc.FechaCreacion = doc.FechaCreacion.ToLocalTime()
            doc.FechaModificacion = doc.FechaModificacion.ToLocalTime()
            If doc.FechaRegistro.HasValue Then doc.FechaRegistro = doc.FechaRegistro.Value.ToLocalTime()
            For Each v In doc.Versiones
                v.Fecha = v.Fecha.ToLocalTime()
            Next
        Next
        _documentos.AddRange(almacen.Documentos)
        _documentosNts.AddRange(almacen.DocumentosNts)
        For Each operacion In almacen.OperacionesNts
            _operacionesNts(operacion.Key) = operacion.Value
        Next
    End Sub

    ''' <summary>Escribe el fichero de nuevo tras cada cambio; sin fichero no hace nada.</summary>
    Private Sub Guardar()
        If _fichero Is Nothing Then Return
        IO.File.WriteAllText(_fichero, _jsFichero.Serialize(New Almacen() With {
            .Documentos = _documentos, .DocumentosNts = _documentosNts, .OperacionesNts = _operacionesNts}))
    End Sub

End Class

Friend Class Almacen
    Public Documentos As List(Of DocumentoAldator)
    Public DocumentosNts As List(Of DocumentoNts)
    Public OperacionesNts As Dictionary(Of String, OperacionNts)
End Class
