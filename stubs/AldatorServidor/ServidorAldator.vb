' Sustituto del servicio web ALDATOR para esta máquina: atiende en 127.0.0.1 las peticiones de
' AldatorApiClient (api.php, api_repartos.php, api_versiones.php y api_nts.php). Cada respuesta se
' construye con lo que se le ha enviado; lo que guarda sobrevive a un reinicio si se le da un
' fichero (Almacen.vb).
Imports System.Globalization
Imports System.Net
Imports System.Text
Imports System.Web.Script.Serialization

Partial Public Class ServidorAldator

    Private ReadOnly _escucha As New HttpListener()
    Private ReadOnly _clave As String
    Private ReadOnly _js As New JavaScriptSerializer() With {.MaxJsonLength = 4 * 1024 * 1024}
    Private ReadOnly _documentos As New List(Of DocumentoAldator)()

    Public Sub New(puerto As Integer, clave As String, Optional fichero As String = Nothing)
        _clave = clave
        _escucha.Prefixes.Add("http://127.0.0.1:" & puerto & "/")
        _fichero = fichero
        Cargar()
    End Sub

    ''' <summary>Empieza a escuchar y atiende las peticiones de una en una en un hilo de fondo.</summary>
    Public Sub Iniciar()
        _escucha.Start()
        Dim hilo As New Threading.Thread(AddressOf Atender) With {.IsBackground = True}
        hilo.Start()
    End Sub

    Private Sub Atender()
        While True
            Dim ctx = _escucha.GetContext()
            Try
                Responder(ctx)
            Catch ex As Exception
                ' Una petición mal formada no debe parar el servidor.
                EnviarJson(ctx, 500, Fallo(ex.Message))
            End Try
        End While
    End Sub

    Private Sub Responder(ctx As HttpListenerContext)
        Dim peticion = ctx.Request
        Dim fichero = peticion.Url.Segments.Last()
        Dim q = peticion.QueryString
        ' Las direcciones que se devuelven usan el mismo host y puerto al que llegó la petición.
        Dim raiz = peticion.Url.GetLeftPart(UriPartial.Authority) & "/"

        ' Página pública del documento (con version, el PDF de esa versión), enlace de edición del
        ' transportista y página del documento NTS: no llevan clave, como los abre un navegador.
        If fichero = "documento.php" OrElse fichero = "edicion.php" Then
            Dim docPublico = _documentos.FirstOrDefault(Function(d) d.Token = q("token"))
            If docPublico IsNot Nothing AndAlso q("version") IsNot Nothing Then Versiones(ctx, docPublico, q("version"), raiz) : Return
            EnviarPagina(ctx, If(docPublico Is Nothing, Nothing, String.Join(vbLf, LineasDocumento(docPublico))))
            Return
        End If
        If fichero = "nts.php" Then
            Dim nts = _documentosNts.FirstOrDefault(Function(d) d.Id = q("id"))
            EnviarPagina(ctx, If(nts Is Nothing, Nothing, nts.Cuerpo))
            Return
        End If

        If peticion.Headers("X-Api-Key") <> _clave Then
            If fichero = "api_nts.php" Then EnviarJson(ctx, 401, ErrorNts("X-Api-Key", "Clave API no valida.")) : Return
            EnviarJson(ctx, 401, Fallo("Clave API no válida.")) : Return
        End If

        Select Case fichero
            Case "api_repartos.php"
                If peticion.HttpMethod = "POST" Then
                    Dim cuerpo = LeerJson(peticion)
                    If Texto(cuerpo, "accion") = "crear" Then
                        EnviarJson(ctx, 200, Crear(cuerpo, raiz))
                    Else
                        EnviarJson(ctx, 200, Actualizar(cuerpo, raiz))
                    End If
                Else
                    Dim doc = Buscar(q("id"))
                    EnviarJson(ctx, 200, If(doc Is Nothing, Fallo("No existe el documento " & q("id") & "."), Describir(doc, raiz)))
                End If
            Case "api.php"
                If peticion.HttpMethod = "POST" Then
                    EnviarJson(ctx, 200, ActualizarFecha(LeerJson(peticion), raiz))
                ElseIf q("accion") = "enlace_edicion" Then
                    EnviarJson(ctx, 200, EnlaceEdicion(q("id"), q("modoEdicionTransportista"), raiz))
                ElseIf q("accion") = "buscar" Then
                    Dim doc = _documentos.LastOrDefault(Function(d) Texto(d.Datos, "origenRegistro") = q("origen") AndAlso Texto(d.Datos, "idExterno") = q("idExterno"))
                    Dim r As New Dictionary(Of String, Object) From {{"ok", True}, {"encontrado", doc IsNot Nothing}}
                    If doc IsNot Nothing Then
                        r("idAldator") = doc.Id : r("url") = UrlPublica(doc, raiz) : r("numVersion") = NumVersion(doc)
                    End If
                    EnviarJson(ctx, 200, r)
                ElseIf q("accion") = "listar" Then
                    EnviarJson(ctx, 200, Listar(q, raiz))
                Else
                    EnviarJson(ctx, 400, Fallo("Acción desconocida."))
                End If
            Case "api_versiones.php"
                Versiones(ctx, Buscar(q("id")), q("version"), raiz)
            Case "api_nts.php"
                RecibirNts(ctx, raiz)
            Case Else
                EnviarJson(ctx, 404, Fallo("No existe " & fichero & "."))
        End Select
    End Sub

    ' ── Documentos ─────────────────────────────────────────────────────────────

    Private Function Crear(cuerpo As Dictionary(Of String, Object), raiz As String) As Dictionary(Of String, Object)
        Dim errorValidacion = Validar(cuerpo)
        If errorValidacion IsNot Nothing Then Return Fallo(errorValidacion)
        Dim doc As New DocumentoAldator() With {
            .Id = _documentos.Count + 1, .Token = Guid.NewGuid().ToString("N"), .Datos = cuerpo,
            .Modo = Texto(cuerpo, "modoEdicionTransportista"), .FechaCreacion = Date.Now, .FechaModificacion = Date.Now}
        _documentos.Add(doc)
        If Texto(cuerpo, "fechaTransporte") <> "" Then NuevaVersion(doc)
        Guardar()
        Return Describir(doc, raiz)
    End Function

    Private Function Actualizar(cuerpo As Dictionary(Of String, Object), raiz As String) As Dictionary(Of String, Object)
        Dim doc = Buscar(Texto(cuerpo, "id"))
        If doc Is Nothing Then Return Fallo("No existe el documento " & Texto(cuerpo, "id") & ".")
        Dim errorValidacion = Validar(cuerpo)
        If errorValidacion IsNot Nothing Then Return Fallo(errorValidacion)
        doc.Datos = cuerpo
        doc.Modo = Texto(cuerpo, "modoEdicionTransportista")
        doc.FechaModificacion = Date.Now
        If Texto(cuerpo, "fechaTransporte") <> "" Then NuevaVersion(doc)
        Guardar()
        Return Describir(doc, raiz)
    End Function

    ''' <summary>Pone la fecha de transporte a un documento (api.php, accion actualizar) y genera su versión.</summary>
    Private Function ActualizarFecha(cuerpo As Dictionary(Of String, Object), raiz As String) As Dictionary(Of String, Object)
        Dim doc = Buscar(Texto(cuerpo, "id"))
        If doc Is Nothing Then Return Fallo("No existe el documento " & Texto(cuerpo, "id") & ".")
        ' Los datos que ya tiene, con la fecha nueva, se actualizan como un envío completo.
        Dim datos As New Dictionary(Of String, Object)(doc.Datos)
        datos("id") = doc.Id
        datos("modoEdicionTransportista") = doc.Modo
        datos("fechaTransporte") = Texto(cuerpo, "fechaTransporte")
        Return Actualizar(datos, raiz)
    End Function

    Private Function EnlaceEdicion(id As String, modo As String, raiz As String) As Dictionary(Of String, Object)
        Dim doc = Buscar(id)
        If doc Is Nothing Then Return Fallo("No existe el documento " & id & ".")
        ' Un enlace nuevo lleva un token nuevo: el anterior deja de valer.
        doc.Token = Guid.NewGuid().ToString("N")
        doc.Modo = modo
        Guardar()
        Return Describir(doc, raiz)
    End Function

    Private Function Listar(q As Specialized.NameValueCollection, raiz As String) As Dictionary(Of String, Object)
        Dim desde = Dia(q("fechaDesde")), hasta = Dia(q("fechaHasta"))
        Dim encontrados As New List(Of DocumentoAldator)()
        For Each doc In _documentos.OrderByDescending(Function(d) d.Id)
            If q("noPlanificados") = "1" AndAlso Texto(doc.Datos, "fechaTransporte") <> "" Then Continue For
            If desde.HasValue OrElse hasta.HasValue Then
                ' Se compara por día y con los dos extremos incluidos; sin esa fecha no entra.
                Dim f = FechaDe(doc, If(q("fechaCampo"), "creacion"))
                If Not f.HasValue Then Continue For
                If desde.HasValue AndAlso f.Value.Date < desde.Value Then Continue For
                If hasta.HasValue AndAlso f.Value.Date > hasta.Value Then Continue For
            End If
            encontrados.Add(doc)
        Next
        Dim limite = If(q("limit") Is Nothing, 200, CInt(q("limit")))
        Dim desplazamiento = If(q("offset") Is Nothing, 0, CInt(q("offset")))
        Dim items = encontrados.Skip(desplazamiento).Take(limite).Select(Function(d) CObj(Describir(d, raiz))).ToArray()
        Return New Dictionary(Of String, Object) From {{"ok", True}, {"total", encontrados.Count}, {"items", items}}
    End Function

    Private Sub Versiones(ctx As HttpListenerContext, doc As DocumentoAldator, version As String, raiz As String)
        If doc Is Nothing Then EnviarJson(ctx, 404, Fallo("Documento no encontrado.")) : Return
        If version IsNot Nothing Then
            Dim v = doc.Versiones.FirstOrDefault(Function(x) x.Num.ToString() = version)
            If v Is Nothing Then EnviarJson(ctx, 404, Fallo("No existe la versión " & version & ".")) : Return
            EnviarBytes(ctx, 200, "application/pdf", v.Pdf)
            Return
        End If
        Dim lista = doc.Versiones.Select(Function(v) CObj(New Dictionary(Of String, Object) From {
            {"numVersion", v.Num}, {"actual", v.Num = doc.Versiones.Count}, {"fechaCreacion", v.Fecha.ToString("yyyy-MM-dd HH:mm:ss")},
            {"tamanoBytes", v.Pdf.Length}, {"urlDescarga", UrlVersion(doc, v.Num, raiz)}})).ToArray()
        EnviarJson(ctx, 200, New Dictionary(Of String, Object) From {
            {"ok", True}, {"idAldator", doc.Id}, {"numVersionActual", NumVersion(doc)}, {"versiones", lista}})
    End Sub

    ''' <summary>
    ''' Con fecha de transporte el documento debe estar completo, como pide FrmEnvio: el nombre del
    ''' cargador y, en cada tramo, origen, destino y mercancías con descripción y peso o cantidad y
    ''' unidad. Devuelve lo que falta, o Nothing.
    ''' </summary>
    Private Shared Function Validar(datos As Dictionary(Of String, Object)) As String
        If Texto(datos, "fechaTransporte") = "" Then Return Nothing
        If Texto(datos, "cargadorNombre").Trim() = "" Then Return "Falta el nombre del cargador."
        Dim tramos = Lista(datos, "envios")
        If tramos.Length = 0 Then Return "Falta al menos un tramo."
        For i = 0 To tramos.Length - 1
            Dim tramo = CType(tramos(i), Dictionary(Of String, Object))
            Dim n = "Tramo " & (i + 1) & ": "
            If Texto(tramo, "origen").Trim() = "" Then Return n & "falta el origen."
            If Texto(tramo, "destino").Trim() = "" Then Return n & "falta el destino."
            Dim lineas = Lista(tramo, "lineas")
            If lineas.Length = 0 Then Return n & "falta la mercancía."
            For Each l As Dictionary(Of String, Object) In lineas
                If Texto(l, "descripcion").Trim() = "" Then Return n & "falta la descripción de una mercancía."
                If Texto(l, "pesoKg") = "" AndAlso (Texto(l, "cantidad") = "" OrElse Texto(l, "unidad").Trim() = "") Then
                    Return n & "falta el peso, o la cantidad y la unidad, de " & Texto(l, "descripcion") & "."
                End If
            Next
        Next
        Return Nothing
    End Function

    Private Shared Sub NuevaVersion(doc As DocumentoAldator)
        If Not doc.FechaRegistro.HasValue Then doc.FechaRegistro = Date.Now
        Dim v As New VersionPdf() With {.Num = doc.Versiones.Count + 1, .Fecha = Date.Now}
        doc.Versiones.Add(v)
        v.Pdf = Pdf.Generar(LineasDocumento(doc))
    End Sub

    ''' <summary>Todos los campos que leen los Mapear* del cliente, Listar y la consulta.</summary>
    Private Function Describir(doc As DocumentoAldator, raiz As String) As Dictionary(Of String, Object)
        Dim tramos = Lista(doc.Datos, "envios")
        Dim conVersion = doc.Versiones.Count > 0
        Dim urlPdf = If(conVersion, UrlPublica(doc, raiz) & "&version=" & doc.Versiones.Count, Nothing)
        Dim urlEdicion = raiz & "edicion.php?token=" & doc.Token & "&modoEdicionTransportista=" & Uri.EscapeDataString(If(doc.Modo, ""))
        Dim mercancias As New List(Of String)()
        For Each tramo As Dictionary(Of String, Object) In tramos
            For Each l As Dictionary(Of String, Object) In Lista(tramo, "lineas")
                mercancias.Add(Texto(l, "descripcion"))
            Next
        Next
        Return New Dictionary(Of String, Object) From {
            {"ok", True}, {"idAldator", doc.Id}, {"token", doc.Token},
            {"url", UrlPublica(doc, raiz)}, {"urlDocumento", urlPdf}, {"urlDescargaPdf", urlPdf},
            {"urlEdicion", urlEdicion}, {"modoEdicionTransportista", doc.Modo}, {"estadoCumplimentacion", "pendiente"},
            {"cumplimentacion", New Dictionary(Of String, Object) From {{"urlEdicion", urlEdicion}, {"estadoCumplimentacion", "pendiente"}}},
            {"fechaFinalizacion", Nothing}, {"fechaUltimoGuardado", Nothing},
            {"numVersion", NumVersion(doc)}, {"pdf", conVersion},
            {"reparto", tramos.Length > 1}, {"numeroEnvios", tramos.Length},
            {"fechaTransporte", TextoONada(doc.Datos, "fechaTransporte")},
            {"cargadorNombre", Texto(doc.Datos, "cargadorNombre")},
            {"origen", If(tramos.Length = 0, "", Texto(CType(tramos(0), Dictionary(Of String, Object)), "origen"))},
            {"destino", If(tramos.Length = 0, "", Texto(CType(tramos(tramos.Length - 1), Dictionary(Of String, Object)), "destino"))},
            {"mercancia", String.Join(", ", mercancias)},
            {"fechaCreacion", doc.FechaCreacion.ToString("yyyy-MM-dd HH:mm:ss")},
            {"fechaModificacion", doc.FechaModificacion.ToString("yyyy-MM-dd HH:mm:ss")},
            {"fechaRegistro", If(doc.FechaRegistro.HasValue, doc.FechaRegistro.Value.ToString("yyyy-MM-dd HH:mm:ss"), Nothing)},
            {"origenRegistro", TextoONada(doc.Datos, "origenRegistro")}, {"idExterno", TextoONada(doc.Datos, "idExterno")},
            {"estado", New Dictionary(Of String, Object) From {{"anulado", False}, {"terminado", False}, {"albaranado", False}, {"numAlbaran", TextoONada(doc.Datos, "numAlbaran")}}},
            {"envios", tramos}}
    End Function

    ''' <summary>El texto del documento: la página pública y el contenido de cada PDF.</summary>
    Private Shared Function LineasDocumento(doc As DocumentoAldator) As List(Of String)
        Dim d = doc.Datos
        Dim lineas As New List(Of String) From {
            "AldaTor " & doc.Id & If(doc.Versiones.Count > 0, " - version " & doc.Versiones.Count, ""),
            "Fecha de transporte: " & If(Texto(d, "fechaTransporte") = "", "sin asignar", Texto(d, "fechaTransporte")),
            "Cargador: " & Texto(d, "cargadorNombre") & " " & Texto(d, "cargadorNif") & " " & Texto(d, "cargadorDomicilio"),
            "Transportista: " & Texto(d, "transportistaNombre") & " " & Texto(d, "transportistaNif"),
            "Matriculas: " & Texto(d, "matriculaTractora") & " " & Texto(d, "matriculaRemolque"),
            "Observaciones: " & Texto(d, "observaciones")}
        Dim i = 1
        For Each tramo As Dictionary(Of String, Object) In Lista(d, "envios")
            lineas.Add("Tramo " & i & ": " & Texto(tramo, "origen") & " - " & Texto(tramo, "destino") & " " & Texto(tramo, "referencia"))
            For Each l As Dictionary(Of String, Object) In Lista(tramo, "lineas")
                lineas.Add("    " & Texto(l, "descripcion") & "  " & Texto(l, "cantidad") & " " & Texto(l, "unidad") & If(Texto(l, "pesoKg") = "", "", "  " & Texto(l, "pesoKg") & " kg"))
            Next
            i += 1
        Next
        Return lineas
    End Function

    ' ── Ayudas ─────────────────────────────────────────────────────────────────

    Private Function Buscar(id As String) As DocumentoAldator
        Return _documentos.FirstOrDefault(Function(d) d.Id.ToString() = id)
    End Function

    Private Shared Function NumVersion(doc As DocumentoAldator) As Object
        Return If(doc.Versiones.Count = 0, Nothing, CObj(doc.Versiones.Count))
    End Function

    Private Shared Function UrlPublica(doc As DocumentoAldator, raiz As String) As String
        Return raiz & "documento.php?token=" & doc.Token
    End Function

    Private Shared Function UrlVersion(doc As DocumentoAldator, num As Integer, raiz As String) As String
        Return raiz & "api_versiones.php?id=" & doc.Id & "&version=" & num
    End Function

    Private Shared Function FechaDe(doc As DocumentoAldator, campo As String) As Date?
        Select Case campo
            Case "modificacion" : Return doc.FechaModificacion
            Case "registro" : Return doc.FechaRegistro
            Case "transporte" : Return Dia(Texto(doc.Datos, "fechaTransporte"))
            Case Else : Return doc.FechaCreacion
        End Select
    End Function

    Private Shared Function Dia(texto As String) As Date?
        If String.IsNullOrEmpty(texto) Then Return Nothing
        Return Date.ParseExact(texto, "yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function

    Friend Shared Function Texto(d As Dictionary(Of String, Object), clave As String) As String
        If d Is Nothing OrElse Not d.ContainsKey(clave) OrElse d(clave) Is Nothing Then Return ""
        Return Convert.ToString(d(clave), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function TextoONada(d As Dictionary(Of String, Object), clave As String) As String
        Dim t = Texto(d, clave)
        Return If(t = "", Nothing, t)
    End Function

    Friend Shared Function Lista(d As Dictionary(Of String, Object), clave As String) As Object()
        If d Is Nothing OrElse Not d.ContainsKey(clave) OrElse TypeOf d(clave) IsNot Object() Then Return New Object() {}
        Return DirectCast(d(clave), Object())
    End Function

    Private Shared Function Fallo(mensaje As String) As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object) From {{"ok", False}, {"error", mensaje}}
    End Function

    Private Function LeerJson(peticion As HttpListenerRequest) As Dictionary(Of String, Object)
        Using lector As New IO.StreamReader(peticion.InputStream, Encoding.UTF8)
            Return DirectCast(_js.DeserializeObject(lector.ReadToEnd()), Dictionary(Of String, Object))
        End Using
    End Function

    Private Shared Sub EnviarPagina(ctx As HttpListenerContext, texto As String)
        If texto Is Nothing Then EnviarBytes(ctx, 404, "text/plain; charset=utf-8", Encoding.UTF8.GetBytes("Documento no encontrado.")) : Return
        Dim html = "<html><body><pre>" & WebUtility.HtmlEncode(texto) & "</pre></body></html>"
        EnviarBytes(ctx, 200, "text/html; charset=utf-8", Encoding.UTF8.GetBytes(html))
    End Sub

    Private Sub EnviarJson(ctx As HttpListenerContext, estado As Integer, datos As Object)
        EnviarBytes(ctx, estado, "application/json; charset=utf-8", Encoding.UTF8.GetBytes(_js.Serialize(datos)))
    End Sub

    Private Shared Sub EnviarBytes(ctx As HttpListenerContext, estado As Integer, tipo As String, bytes As Byte())
        ctx.Response.StatusCode = estado
        ctx.Response.ContentType = tipo
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub

End Class

Friend Class DocumentoAldator
    Public Id As Integer
    Public Token As String
    Public Modo As String
    ''' <summary>El cuerpo tal como lo envió el cliente (cargador, fechaTransporte, envios...).</summary>
    Public Datos As Dictionary(Of String, Object)
    Public FechaCreacion As Date
    Public FechaModificacion As Date
    Public FechaRegistro As Date?
    Public Versiones As New List(Of VersionPdf)()
End Class

Friend Class VersionPdf
    Public Num As Integer
    Public Fecha As Date
    Public Pdf As Byte()
End Class
