' Builds, re-indents, validates and sends a single-document JSON body, keeping its progress in an
' EstadoNts record that is persisted through _db. Plantilla produces a first body from an Envio,
' and Formatear re-indents a body for the editor. Enviar checks the context and stores the body
' with a fresh operation key. It saves the state as pending before calling _api.EnviarNts, then
' saves again with the outcome. PrepararSustitucion writes a confirmed document's id and number
' into its stored body and clears the key. Every body is parsed through LeerDocumento, which
' enforces the size limit and the single-document shape.
Imports System.Globalization

''' <summary>Captura, plantilla, validación y envío de instrucciones NTS-Access de una sola carga.</summary>
Public Class ServicioNtsAccess
    Private ReadOnly _db As AccesoAccess
    Private ReadOnly _api As AldatorApiClient
    ''' <summary>
    ''' Shared serializer whose MaxJsonLength matches the 2 MB check in LeerDocumento, while
    ''' RecursionLimit bounds how deeply the body can nest.
    ''' </summary>
    Private Shared ReadOnly Js As New Web.Script.Serialization.JavaScriptSerializer With {.MaxJsonLength = 2 * 1024 * 1024, .RecursionLimit = 64}

    ''' <summary>Prepara las operaciones para guardar un NTS-Access.</summary>
    Public Sub New(db As AccesoAccess, api As AldatorApiClient)
        _db = db
        _api = api
    End Sub

    ''' <summary>Lee el cuerpo y comprueba que se introduce una única instrucción.</summary>
    Public Shared Function LeerDocumento(json As String) As Dictionary(Of String, Object)
        ' The size is counted in UTF-8 bytes, so text with multibyte characters reaches the limit
        ' before 2 M characters.
        If Text.Encoding.UTF8.GetByteCount(json) > 2 * 1024 * 1024 Then Throw New ArgumentException("El JSON supera 2 MB.")
        ' TryCast yields Nothing when the root is an array or a scalar, which the next line
        ' rejects.
        Dim documento = TryCast(Js.DeserializeObject(json), Dictionary(Of String, Object))
        If documento Is Nothing Then Throw New ArgumentException("Se necesita un objeto JSON.")
        If documento.ContainsKey("documentos") Then Throw New ArgumentException("Esta demo envia un documento por viaje. Importe un documento, no un lote.")
        Return documento
    End Function

    ''' <summary>Comprueba que el borrador sigue vinculado a la API y al viaje actuales.</summary>
    Public Sub ComprobarContexto(e As EstadoNts)
        ' The context is compared only for a bound draft, so an unbound one adopts the current
        ' context when Enviar stores it.
        If e.Vinculado AndAlso e.Contexto <> _api.NtsContexto Then _
            Throw New InvalidOperationException("La URL o clave API ha cambiado. Restaure la configuracion original antes de operar con este documento NTS.")
        If _db.ObtenerEnvio(e.IdEnvio).EnviadoAAldator Then _
            Throw New InvalidOperationException("Este viaje ya usa el formato habitual. Dupliquelo para una prueba independiente.")
    End Sub

    ''' <summary>Valida el borrador y envía o actualiza el documento NTS-Access.</summary>
    Public Function Enviar(e As EstadoNts, json As String) As RespuestaNts
        ComprobarContexto(e) : _api.ValidarConfiguracionNts()
        Dim eraEditable = e.Editable
        ' A locked draft must resend exactly its stored body, so the retry keeps the same content
        ' and ClaveOperacion.
        If Not e.Editable AndAlso json <> e.Cuerpo Then Throw New InvalidOperationException("El JSON esta bloqueado para conservar el reintento original.")
        Dim documento = LeerDocumento(json)
        If e.Editable Then
            ' An absent documentoOrigenId is read as empty, and the comparison ignores case.
            Dim idOriginal = If(documento.ContainsKey("documentoOrigenId"), Convert.ToString(documento("documentoOrigenId")), "")
            If Not String.Equals(idOriginal, e.DocId, StringComparison.OrdinalIgnoreCase) Then _
                Throw New InvalidOperationException("documentoOrigenId debe coincidir con el documento vigente de este viaje; para un alta debe estar vacio.")
            ' Each editable send gets a new operation key and records the API context that
            ' ComprobarContexto checks later.
            e.Cuerpo = json : e.ClaveOperacion = Guid.NewGuid().ToString() : e.Contexto = _api.NtsContexto
        End If
        ' Saving as pending before the network call leaves a record flagged for retry, with its
        ' key, if the process stops during the send.
        e.Pendiente = True : _db.GuardarNts(e)
        Dim resultado = _api.EnviarNts(e.Cuerpo, e.ClaveOperacion) : e.Respuesta = resultado.RawJson
        If resultado.Ok Then
            e.DocId = resultado.DocId : e.Numero = resultado.Numero : e.UrlDocumento = resultado.UrlDocumento : e.Pendiente = False
        ElseIf resultado.RechazoDefinitivo Then
            ' In this single-line If both statements are conditional, so a definitive rejection
            ' clears a draft only if it was editable. A locked retry stays pending with its key.
            If eraEditable Then e.Pendiente = False : e.ClaveOperacion = ""
        End If
        ' This second save also persists the raw response when neither branch applied, and
        ' Pendiente stays True in that case.
        _db.GuardarNts(e) : Return resultado
    End Function

    ''' <summary>Bloquea el documento confirmado como base obligatoria de la sustitución.</summary>
    Public Sub PrepararSustitucion(e As EstadoNts)
        ComprobarContexto(e)
        If e.Pendiente OrElse e.DocId = "" Then Throw New InvalidOperationException("Se necesita un documento confirmado sin envios pendientes.")
        ' The body is re-read from the stored copy, so the replacement starts from what was
        ' confirmed and not from the editor text.
        Dim documento = LeerDocumento(e.Cuerpo) : documento("documentoOrigenId") = e.DocId : documento("numeroDocumento") = e.Numero
        e.Cuerpo = Js.Serialize(documento) : e.ClaveOperacion = "" : _db.GuardarNts(e)
    End Sub

    ''' <summary>Crea el documento con un viaje, un tramo y sus líneas de carga; acepta el plan multitramo cuando exista.</summary>
    Public Shared Function Plantilla(env As Envio) As String
        Dim grupos As New List(Of Object)
        Dim tramos = env.Tramos
        ' With no legs, a single leg is built from the shipment's own origin, destination and
        ' lines.
        If tramos.Count = 0 Then tramos = New List(Of EnvioTramo) From {New EnvioTramo With {.Origen = env.Origen, .Destino = env.Destino, .Lineas = env.Lineas}}
        For Each tramo In tramos
            Dim mercancias As New List(Of Object)
            For Each linea In tramo.Lineas
                Dim descripcion = linea.Descripcion
                ' Example: Cantidad 2.5 with Unidad "pal" gives "Desc [Cantidad: 2.5 pal]"; the
                ' invariant culture keeps the dot as the decimal separator.
                If linea.Cantidad IsNot Nothing Then descripcion &= " [Cantidad: " & linea.Cantidad.Value.ToString(CultureInfo.InvariantCulture) & " " & linea.Unidad & "]"
                mercancias.Add(New Dictionary(Of String, Object) From {{"descripcion", descripcion}, {"peso", linea.PesoKg}, {"unidadMedida", "KG"}})
            Next
            Dim destino As New Dictionary(Of String, Object) From {{"razonSocial", tramo.Destino}, {"domicilio", ""}, {"observaciones", (tramo.Referencia & " " & tramo.Observaciones).Trim()}, {"lineasMercancia", mercancias}}
            grupos.Add(New Dictionary(Of String, Object) From {{"esOrigenCargadorContractual", False}, {"origen", New Dictionary(Of String, Object) From {{"razonSocial", tramo.Origen}, {"domicilio", ""}}}, {"destinos", New Object() {destino}}})
        Next
        ' The "N" format gives a 32-hex-digit suffix without hyphens, so each template gets its
        ' own numeroDocumento. The driver fields and the addresses are left blank.
        Dim documento As New Dictionary(Of String, Object) From {{"numeroDocumento", "ACCESS-" & Guid.NewGuid().ToString("N")}, {"transportista", New Dictionary(Of String, Object) From {{"razonSocial", env.TransportistaNombre}, {"nif", env.TransportistaNif}, {"domicilio", ""}}}, {"vehiculo", New Dictionary(Of String, Object) From {{"matriculaTractora", env.MatriculaTractora}, {"matriculaRemolque", env.MatriculaRemolque}}}, {"conductores", New Object() {New Dictionary(Of String, Object) From {{"dni", ""}, {"nombre", ""}, {"contactos", New Object() {}}}}}, {"canalNotificacion", "EMAIL"}, {"grupos", grupos}, {"observaciones", (env.NumAlbaran & " " & env.Observaciones).Trim()}}
        If env.FechaTransporte IsNot Nothing Then documento("fechaTransporte") = env.FechaTransporte.Value.ToString("yyyy-MM-dd")
        Return Js.Serialize(documento)
    End Function

    ''' <summary>Formatea el cuerpo JSON para revisarlo en el editor.</summary>
    Public Shared Function Formatear(json As String) As String
        Return Representar(LeerDocumento(json), 0)
    End Function

    Private Shared Function Representar(valor As Object, nivel As Integer) As String
        ' Each nesting level adds two spaces, and members sit two spaces past their parent's
        ' padding.
        Dim pad = New String(" "c, nivel * 2), partes As New List(Of String)
        If TypeOf valor Is Dictionary(Of String, Object) Then
            For Each par In DirectCast(valor, Dictionary(Of String, Object)) : partes.Add(pad & "  " & Js.Serialize(par.Key) & ": " & Representar(par.Value, nivel + 1)) : Next
            Return If(partes.Count = 0, "{}", "{" & vbCrLf & String.Join("," & vbCrLf, partes) & vbCrLf & pad & "}")
        ElseIf TypeOf valor Is Object() Then
            For Each item In DirectCast(valor, Object()) : partes.Add(pad & "  " & Representar(item, nivel + 1)) : Next
            Return If(partes.Count = 0, "[]", "[" & vbCrLf & String.Join("," & vbCrLf, partes) & vbCrLf & pad & "]")
        End If
        ' Scalars go through Js, so strings come out quoted and escaped.
        Return Js.Serialize(valor)
    End Function
End Class
