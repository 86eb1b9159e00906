' Wraps a company-key-authenticated HTTP JSON API. It creates, updates, searches, queries and
' lists records, reads their version history, downloads version PDFs and posts NTS documents. The
' repartos, versiones and NTS endpoints are all derived from the one base URL by replacing its
' last path segment. Each public call builds a URL or a JSON body, sends it through EnviarGet or
' EnviarPost with the X-Api-Key header, and maps the reply into a result object. Mapping failures
' are never thrown: they set Ok to False and put the raw JSON in Error.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web.Script.Serialization

Public Class AldatorApiClient

    ''' <summary>
    ''' Used directly for buscar, listar and enlace_edicion, and by PostYMapear whenever no endpoint
    ''' is given.
    ''' </summary>
    Private ReadOnly _baseUrl As String      ' URL base de la API
    ''' <summary>
    ''' Computed once in the constructor. NtsUrl, by contrast, is rebuilt from _baseUrl on every
    ''' access.
    ''' </summary>
    Private ReadOnly _repartosUrl As String  ' URL de api_repartos.php (alta, actualización y consulta)
    Private ReadOnly _versionesUrl As String ' URL de api_versiones.php (historial/PDF de versión)
    Private ReadOnly _apiKey As String
    ''' <summary>
    ''' One serializer is shared by every serialize and deserialize call on this instance.
    ''' </summary>
    Private ReadOnly _js As New JavaScriptSerializer()

    Public Sub New(baseUrl As String, apiKey As String)
        _baseUrl = baseUrl
        _repartosUrl = UrlHermana(baseUrl, "api_repartos.php")
        _versionesUrl = UrlHermana(baseUrl, "api_versiones.php")
        ' A Nothing key becomes an empty string, so later header assignments and the hex check
        ' never see Nothing.
        _apiKey = If(apiKey, "").Trim()
        Try
            ' This sets the process-wide ServicePointManager value, so it affects every
            ' HttpWebRequest in the application, not only this client. Any failure is ignored and
            ' the constructor still completes.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or
                                                   SecurityProtocolType.Tls11 Or
                                                   SecurityProtocolType.Tls12
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Checks the key first, then the URL, and throws on the first failure. With a base URL
    ''' containing no slash, NtsUrl is just "api_nts.php", which is not absolute, so the second
    ''' check throws.
    ''' </summary>
    Public Sub ValidarConfiguracionNts()
        ' Accepts exactly 32 lowercase hex characters with nothing before or after. Uppercase
        ' letters or surrounding text fail the match.
        If Not System.Text.RegularExpressions.Regex.IsMatch(_apiKey, "\A[a-f0-9]{32}\z") Then
            Throw New InvalidOperationException("Configure una clave API valida de empresa (32 caracteres hexadecimales).")
        End If
        Dim u As Uri = Nothing
        If Not Uri.TryCreate(NtsUrl, UriKind.Absolute, u) OrElse (u.Scheme <> "https" AndAlso u.Scheme <> "http") Then
            Throw New InvalidOperationException("La URL de la API no es valida.")
        End If
    End Sub

    Public ReadOnly Property NtsUrl As String
        Get
            Return UrlHermana(_baseUrl, "api_nts.php")
        End Get
    End Property

    ''' <summary>
    ''' Returns the SHA-256 of NtsUrl, a line feed and the key as 64 uppercase hex characters, since
    ''' the dashes BitConverter inserts are removed. The value changes whenever either the URL or
    ''' the key changes.
    ''' </summary>
    Public ReadOnly Property NtsContexto As String
        Get
            Using s As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
                Return BitConverter.ToString(s.ComputeHash(Encoding.UTF8.GetBytes(NtsUrl & Chr(10) & _apiKey))).Replace("-", "")
            End Using
        End Get
    End Property

    ''' <summary>
    ''' Posts a prepared JSON body to NtsUrl. Unlike EnviarPost, it refuses to run without a key and
    ''' an operation key, and it keeps the HTTP status. The result always carries Http and RawJson.
    ''' DocId, Numero and UrlDocumento are filled only when the reply says OK and passes the URL
    ''' checks below.
    ''' </summary>
    Public Function EnviarNts(cuerpo As String, claveOperacion As String) As RespuestaNts
        If String.IsNullOrWhiteSpace(_apiKey) Then Throw New InvalidOperationException("Configure la clave API de la empresa.")
        If String.IsNullOrWhiteSpace(claveOperacion) Then Throw New ArgumentException("Falta Idempotency-Key.")
        Dim req As HttpWebRequest = DirectCast(WebRequest.Create(NtsUrl), HttpWebRequest)
        req.Method = "POST"
        ' A redirect reply comes back as-is instead of being followed. The request, with its key,
        ' therefore reaches only NtsUrl.
        req.AllowAutoRedirect = False
        req.ContentType = "application/json; charset=utf-8"
        req.Accept = "application/json"
        req.Headers("X-Api-Key") = _apiKey
        ' The caller's operation key is sent unchanged. The unparseable-reply message below asks
        ' the caller to retry with the same operation.
        req.Headers("Idempotency-Key") = claveOperacion
        ' Both timeouts are 120 seconds, matching EnviarPost. GET calls use 30 seconds.
        req.Timeout = 120000
        req.ReadWriteTimeout = 120000
        Dim datos As Byte() = Encoding.UTF8.GetBytes(cuerpo)
        req.ContentLength = datos.Length
        Using st As Stream = req.GetRequestStream()
            st.Write(datos, 0, datos.Length)
        End Using

        Dim resp As HttpWebResponse
        Try
            resp = DirectCast(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            resp = DirectCast(ex.Response, HttpWebResponse)
        End Try

        Using resp
            Dim resultado As New RespuestaNts() With {
                .Http = CInt(resp.StatusCode),
                .RawJson = LeerStream(resp)
            }
            Try
                Dim dict As Dictionary(Of String, Object) = DirectCast(_js.DeserializeObject(resultado.RawJson), Dictionary(Of String, Object))
                If ObtenerStr(dict, "resultado") = "OK" Then
                    Dim g As Guid
                    Dim doc As Uri = Nothing
                    If Guid.TryParse(ObtenerStr(dict, "doc_Id"), g) AndAlso
                       Uri.TryCreate(ObtenerStr(dict, "urlAcceso"), UriKind.Absolute, doc) AndAlso
                       (doc.Scheme = "https" OrElse doc.Scheme = "http") AndAlso
                       String.Equals(doc.Authority, New Uri(NtsUrl).Authority, StringComparison.Ordinal) Then
                        ' The GUID is stored in its normalized lowercase, hyphenated form rather
                        ' than as the server's text.
                        resultado.DocId = g.ToString()
                        resultado.Numero = If(ObtenerStr(dict, "numeroDocumento"), "")
                        resultado.UrlDocumento = doc.AbsoluteUri
                        resultado.Mensaje = "Documento " & resultado.Numero & ". Notificaciones: NO_CONFIGURADO."
                    End If
                Else
                    resultado.Mensaje = If(ObtenerStr(dict, "resultado"), "Error")
                    ' Each entry in errores must be a JSON object. Any other element fails the
                    ' cast, and the catch replaces the whole message.
                    If dict.ContainsKey("errores") AndAlso TypeOf dict("errores") Is Object() Then
                        For Each e As Dictionary(Of String, Object) In DirectCast(dict("errores"), Object())
                            resultado.Mensaje &= Chr(13) & Chr(10) & ObtenerStr(e, "campo") & ": " & ObtenerStr(e, "mensaje")
                        Next
                    End If
                End If
            Catch ex As Exception
                resultado.Mensaje = "Respuesta no interpretable. Reintente con la misma operacion."
            End Try
            Return resultado
        End Using
    End Function

    ' ── API pública ──────────────────────────────────────────────────────────────

    Public Function Crear(env As Envio,
                          Optional origenRegistro As String = Nothing,
                          Optional idExterno As String = Nothing) As AldatorRespuesta
        ' Creation and full update share ConstruirCuerpo. They differ only in accion, plus the id
        ' added for an update.
        Dim cuerpo = ConstruirCuerpo(env, origenRegistro, idExterno)
        cuerpo("accion") = "crear"
        Return PostYMapear(_js.Serialize(cuerpo), _repartosUrl)
    End Function

    Public Function Actualizar(idAldator As Integer, env As Envio,
                               Optional origenRegistro As String = Nothing,
                               Optional idExterno As String = Nothing) As AldatorRespuesta
        Dim cuerpo = ConstruirCuerpo(env, origenRegistro, idExterno)
        cuerpo("accion") = "actualizar"
        cuerpo("id") = idAldator
        Return PostYMapear(_js.Serialize(cuerpo), _repartosUrl)
    End Function

    ''' <summary>Actualiza solo la fecha de transporte de un ALDATOR existente.</summary>
    Public Function ActualizarFecha(idAldator As Integer, fecha As Date) As AldatorRespuesta
        Dim cuerpo As New Dictionary(Of String, Object)
        cuerpo("accion") = "actualizar"
        cuerpo("id") = idAldator
        cuerpo("fechaTransporte") = fecha.ToString("yyyy-MM-dd")
        Return PostYMapear(_js.Serialize(cuerpo))
    End Function

    Public Function Buscar(origenRegistro As String, idExterno As String) As AldatorBusqueda
        ' Both values are escaped, and Nothing is sent as an empty parameter. For example, origen
        ' "a&b" becomes "a%26b", so it cannot start a new query parameter.
        Dim url As String = _baseUrl & "?accion=buscar" _
            & "&origen=" & Uri.EscapeDataString(If(origenRegistro, "")) _
            & "&idExterno=" & Uri.EscapeDataString(If(idExterno, ""))
        Dim json As String = EnviarGet(url)
        Dim r As New AldatorBusqueda() With {.RawJson = json}
        Try
            Dim dict As Dictionary(Of String, Object) = DirectCast(_js.DeserializeObject(json), Dictionary(Of String, Object))
            r.Ok = ObtenerBool(dict, "ok")
            r.Error = ObtenerStr(dict, "error")
            r.Encontrado = ObtenerBool(dict, "encontrado")
            ' IdAldator and NumVersion stay Nothing when missing or not an integer, so callers can
            ' tell "absent" from 0.
            r.IdAldator = ObtenerIntN(dict, "idAldator")
            r.Url = ObtenerStr(dict, "url")
            r.NumVersion = ObtenerIntN(dict, "numVersion")
        Catch ex As Exception
            r.Ok = False
            r.Error = "Respuesta no interpretable: " & ex.Message & " | " & json
        End Try
        Return r
    End Function

    Public Function Consultar(idAldator As Integer) As AldatorConsulta
        Dim url As String = _repartosUrl & "?accion=consultar&id=" & idAldator.ToString()
        Dim json As String = EnviarGet(url)
        Return MapearConsulta(json)
    End Function

    ''' <summary>
    ''' A Nothing mode falls back to "operativo". Any other text is escaped and passed through
    ''' unchecked, unlike ConstruirCuerpo, which normalizes it.
    ''' </summary>
    Public Function ObtenerEnlaceEdicion(idAldator As Integer,
                                         Optional modo As String = "operativo") As AldatorRespuesta
        Dim url As String = _baseUrl & "?accion=enlace_edicion&id=" & idAldator.ToString() &
                            "&modoEdicionTransportista=" & Uri.EscapeDataString(If(modo, "operativo"))
        Return MapearRespuesta(EnviarGet(url))
    End Function

    ''' <summary>Consulta las versiones disponibles de un ALDATOR.</summary>
    Public Function ConsultarVersiones(idAldator As Integer) As AldatorHistorial
        Dim url As String = _versionesUrl & "?id=" & idAldator.ToString()
        Dim json As String = EnviarGet(url)
        Dim h As New AldatorHistorial() With {.RawJson = json, .IdAldator = idAldator}
        Try
            Dim dict As Dictionary(Of String, Object) = DirectCast(_js.DeserializeObject(json), Dictionary(Of String, Object))
            h.Ok = ObtenerBool(dict, "ok")
            h.Error = ObtenerStr(dict, "error")
            Dim idRespuesta = ObtenerIntN(dict, "idAldator")
            ' IdAldator keeps the requested id unless the response carries one.
            If idRespuesta.HasValue Then h.IdAldator = idRespuesta.Value
            h.NumVersionActual = ObtenerIntN(dict, "numVersionActual")
            If dict.ContainsKey("versiones") AndAlso TypeOf dict("versiones") Is Object() Then
                ' Every item must be a JSON object, or the cast throws and the whole history is
                ' marked failed. Missing numVersion or tamanoBytes become 0, and a size that does
                ' not fit in Integer also becomes 0.
                For Each item As Dictionary(Of String, Object) In DirectCast(dict("versiones"), Object())
                    Dim nv = ObtenerIntN(item, "numVersion")
                    Dim tam = ObtenerIntN(item, "tamanoBytes")
                    h.Versiones.Add(New AldatorVersionInfo() With {
                        .NumVersion = If(nv.HasValue, nv.Value, 0),
                        .Actual = ObtenerBool(item, "actual"),
                        .FechaCreacion = ObtenerStr(item, "fechaCreacion"),
                        .TamanoBytes = If(tam.HasValue, tam.Value, 0),
                        .UrlDescarga = ObtenerStr(item, "urlDescarga")
                    })
                Next
            End If
        Catch ex As Exception
            h.Ok = False
            h.Error = "Respuesta no interpretable: " & ex.Message & " | " & json
        End Try
        Return h
    End Function

    ''' <summary>Descarga de forma autenticada el PDF de una versión concreta a un
    ''' archivo temporal y devuelve su ruta. Lanza excepción si el servidor no
    ''' responde con un PDF.</summary>
    Public Function DescargarVersion(idAldator As Integer, numVersion As Integer) As String
        Dim url As String = _versionesUrl & "?id=" & idAldator.ToString() &
                            "&version=" & numVersion.ToString()
        Dim carpeta As String = IO.Path.Combine(IO.Path.GetTempPath(), "ALDATOR")
        IO.Directory.CreateDirectory(carpeta)
        Dim ruta As String = IO.Path.Combine(carpeta,
            "aldator_" & idAldator.ToString() & "_v" & numVersion.ToString() & ".pdf")

        Dim req As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)
        req.Method = "GET"
        req.Accept = "application/pdf"
        req.Headers("X-Api-Key") = _apiKey
        req.Timeout = 60000

        Try
            Using resp As HttpWebResponse = DirectCast(req.GetResponse(), HttpWebResponse)
                ' The content type is checked before the file is created, so a non-PDF reply
                ' leaves no new file. A reply with parameters, such as "application/pdf;
                ' charset=binary", still passes the prefix test.
                If resp.ContentType Is Nothing OrElse
                   Not resp.ContentType.StartsWith("application/pdf", StringComparison.OrdinalIgnoreCase) Then
                    ' This exception is not a WebException, so it passes through the catch below
                    ' and reaches the caller as is.
                    Throw New InvalidDataException("El servidor no devolvió un documento PDF.")
                End If
                Using flujo As Stream = resp.GetResponseStream()
                    Using fichero As IO.FileStream = IO.File.Create(ruta)
                        flujo.CopyTo(fichero)
                    End Using
                End Using
            End Using
        Catch ex As WebException When ex.Response IsNot Nothing
            Using resp As HttpWebResponse = DirectCast(ex.Response, HttpWebResponse)
                Throw New InvalidOperationException(LeerStream(resp))
            End Using
        End Try
        Return ruta
    End Function

    ''' <summary>Lista los DECAs visibles para la clave API de la empresa (paginado).</summary>
    Public Function Listar(Optional limit As Integer = 200, Optional offset As Integer = 0,
                           Optional fechaCampo As String = "creacion",
                           Optional fechaDesde As Date? = Nothing,
                           Optional fechaHasta As Date? = Nothing,
                           Optional soloNoPlanificados As Boolean = False) As AldatorListado
        ' Paging values are sent exactly as given. Dates use yyyy-MM-dd, a blank fechaCampo is
        ' omitted, and noPlanificados appears only when requested.
        Dim url As New Text.StringBuilder()
        url.Append(_baseUrl)
        url.Append("?accion=listar")
        url.Append("&limit=").Append(limit.ToString())
        url.Append("&offset=").Append(offset.ToString())
        If Not String.IsNullOrWhiteSpace(fechaCampo) Then url.Append("&fechaCampo=").Append(Uri.EscapeDataString(fechaCampo))
        If fechaDesde.HasValue Then url.Append("&fechaDesde=").Append(Uri.EscapeDataString(fechaDesde.Value.ToString("yyyy-MM-dd")))
        If fechaHasta.HasValue Then url.Append("&fechaHasta=").Append(Uri.EscapeDataString(fechaHasta.Value.ToString("yyyy-MM-dd")))
        If soloNoPlanificados Then url.Append("&noPlanificados=1")
        Dim json As String = EnviarGet(url.ToString())
        Dim lst As New AldatorListado() With {.RawJson = json}
        Try
            Dim dict As Dictionary(Of String, Object) = DirectCast(_js.DeserializeObject(json), Dictionary(Of String, Object))
            lst.Ok = ObtenerBool(dict, "ok")
            lst.Error = ObtenerStr(dict, "error")
            Dim total = ObtenerIntN(dict, "total")
            lst.Total = If(total.HasValue, total.Value, 0)
            If dict.ContainsKey("items") AndAlso TypeOf dict("items") Is Object() Then
                For Each it As Dictionary(Of String, Object) In DirectCast(dict("items"), Object())
                    Dim est As Dictionary(Of String, Object) = Nothing
                    ' estado and cumplimentacion are optional objects. When they are absent, est
                    ' or cmp stays Nothing, and the helpers then return Nothing or False instead
                    ' of throwing.
                    If it.ContainsKey("estado") AndAlso TypeOf it("estado") Is Dictionary(Of String, Object) Then est = DirectCast(it("estado"), Dictionary(Of String, Object))
                    Dim cmp As Dictionary(Of String, Object) = Nothing
                    If it.ContainsKey("cumplimentacion") AndAlso TypeOf it("cumplimentacion") Is Dictionary(Of String, Object) Then cmp = DirectCast(it("cumplimentacion"), Dictionary(Of String, Object))
                    Dim dId = ObtenerIntN(it, "idAldator")
                    lst.Items.Add(New AldatorItem() With {
                        .IdAldator = If(dId.HasValue, dId.Value, 0),
                        .FechaTransporte = ObtenerStr(it, "fechaTransporte"),
                        .CargadorNombre = ObtenerStr(it, "cargadorNombre"),
                        .Origen = ObtenerStr(it, "origen"),
                        .Destino = ObtenerStr(it, "destino"),
                        .Mercancia = ObtenerStr(it, "mercancia"),
                        .NumVersion = ObtenerIntN(it, "numVersion"),
                        .Url = ObtenerStr(it, "url"),
                        .UrlDocumento = ObtenerStr(it, "urlDocumento"),
                        .UrlDescargaPdf = ObtenerStr(it, "urlDescargaPdf"),
                        .UrlEdicion = ObtenerStr(cmp, "urlEdicion"),
                        .EstadoCumplimentacion = ObtenerStr(cmp, "estadoCumplimentacion"),
                        .FechaCreacion = ObtenerStr(it, "fechaCreacion"),
                        .FechaModificacion = ObtenerStr(it, "fechaModificacion"),
                        .FechaRegistro = ObtenerStr(it, "fechaRegistro"),
                        .OrigenRegistro = ObtenerStr(it, "origenRegistro"),
                        .IdExterno = ObtenerStr(it, "idExterno"),
                        .Anulado = ObtenerBool(est, "anulado"),
                        .Terminado = ObtenerBool(est, "terminado"),
                        .Albaranado = ObtenerBool(est, "albaranado"),
                        .NumAlbaran = ObtenerStr(est, "numAlbaran")
                    })
                    ' Reparto and NumeroEnvios are set on the item just added. NumeroEnvios
                    ' defaults to 1 here, whereas MapearRespuesta and MapearConsulta default it to
                    ' 0.
                    lst.Items(lst.Items.Count - 1).Reparto = ObtenerBool(it, "reparto")
                    Dim ne = ObtenerIntN(it, "numeroEnvios")
                    lst.Items(lst.Items.Count - 1).NumeroEnvios = If(ne.HasValue, ne.Value, 1)
                Next
            End If
        Catch ex As Exception
            lst.Ok = False
            lst.Error = "Respuesta no interpretable: " & ex.Message & " | " & json
        End Try
        Return lst
    End Function

    ' ── HTTP internos ────────────────────────────────────────────────────────────

    Private Function ConstruirCuerpo(env As Envio, origenRegistro As String, idExterno As String) As Dictionary(Of String, Object)
        ' Optional identifiers and transportista data are added only when non-blank. Other scalar
        ' fields are always present, even when Nothing, so they serialize as JSON null.
        Dim cuerpo As New Dictionary(Of String, Object)
        If Not String.IsNullOrWhiteSpace(origenRegistro) Then cuerpo("origenRegistro") = origenRegistro
        If Not String.IsNullOrWhiteSpace(idExterno) Then cuerpo("idExterno") = idExterno
        cuerpo("cargadorNombre") = env.CargadorNombre
        cuerpo("cargadorNif") = env.CargadorNif
        cuerpo("cargadorDomicilio") = env.CargadorDomicilio
        If Not String.IsNullOrWhiteSpace(env.TransportistaNombre) Then cuerpo("transportistaNombre") = env.TransportistaNombre
        If Not String.IsNullOrWhiteSpace(env.TransportistaNif) Then cuerpo("transportistaNif") = env.TransportistaNif
        cuerpo("fechaTransporte") = If(env.FechaTransporte.HasValue, env.FechaTransporte.Value.ToString("yyyy-MM-dd"), Nothing)
        cuerpo("matriculaTractora") = env.MatriculaTractora
        cuerpo("matriculaRemolque") = env.MatriculaRemolque
        cuerpo("observaciones") = env.Observaciones
        cuerpo("numAlbaran") = env.NumAlbaran
        ' Only "carga", in any letter case, is kept. Every other value, including Nothing, is sent
        ' as "operativo".
        cuerpo("modoEdicionTransportista") = If(
            String.Equals(env.ModoEdicionTransportista, "carga", StringComparison.OrdinalIgnoreCase),
            "carga", "operativo")
        ' The link validity is fixed at 30 days for every create and update.
        cuerpo("diasValidezEnlace") = 30
        Dim tramos = TramosEfectivos(env)
        Dim listaTramos As New List(Of Object)
        For Each tr In tramos
            Dim objTr As New Dictionary(Of String, Object)
            objTr("origen") = tr.Origen
            objTr("destino") = tr.Destino
            ' Blank tramo and line extras are omitted. Cantidad and PesoKg are sent only when they
            ' have a value.
            If Not String.IsNullOrWhiteSpace(tr.Referencia) Then objTr("referencia") = tr.Referencia
            If Not String.IsNullOrWhiteSpace(tr.Observaciones) Then objTr("observaciones") = tr.Observaciones
            Dim listaLineas As New List(Of Object)
            For Each l In tr.Lineas
                Dim objL As New Dictionary(Of String, Object)
                objL("descripcion") = l.Descripcion
                If l.Cantidad.HasValue Then objL("cantidad") = l.Cantidad.Value
                If Not String.IsNullOrWhiteSpace(l.Unidad) Then objL("unidad") = l.Unidad
                If l.PesoKg.HasValue Then objL("pesoKg") = l.PesoKg.Value
                listaLineas.Add(objL)
            Next
            objTr("lineas") = listaLineas
            listaTramos.Add(objTr)
        Next
        cuerpo("envios") = listaTramos
        Return cuerpo
    End Function

    ''' <summary>
    ''' Unlike EnviarNts, this follows redirects with the default setting and returns only the body
    ''' text, so the HTTP status is lost. Error statuses are read through LeerCuerpo.
    ''' </summary>
    Private Function EnviarPost(url As String, jsonBody As String) As String
        Dim req As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)
        req.Method = "POST"
        req.ContentType = "application/json; charset=utf-8"
        req.Accept = "application/json"
        req.Headers("X-Api-Key") = _apiKey
        req.Timeout = 120000
        req.ReadWriteTimeout = 120000
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(jsonBody)
        req.ContentLength = bytes.Length
        Using s As Stream = req.GetRequestStream()
            s.Write(bytes, 0, bytes.Length)
        End Using
        Return LeerCuerpo(req)
    End Function

    Private Function EnviarGet(url As String) As String
        Dim req As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)
        req.Method = "GET"
        req.Accept = "application/json"
        req.Headers("X-Api-Key") = _apiKey
        req.Timeout = 30000
        Return LeerCuerpo(req)
    End Function

    ''' <summary>
    ''' Both success and HTTP error replies return their body, so callers must rely on fields such
    ''' as ok and error. Failures without a response propagate.
    ''' </summary>
    Private Function LeerCuerpo(req As HttpWebRequest) As String
        Try
            Using resp As HttpWebResponse = DirectCast(req.GetResponse(), HttpWebResponse)
                Return LeerStream(resp)
            End Using
        Catch ex As WebException When ex.Response IsNot Nothing
            Using resp As HttpWebResponse = DirectCast(ex.Response, HttpWebResponse)
                Return LeerStream(resp)
            End Using
        End Try
    End Function

    Private Shared Function LeerStream(resp As HttpWebResponse) As String
        ' The body is always decoded as UTF-8, whatever charset the server declares.
        Using reader As New StreamReader(resp.GetResponseStream(), Encoding.UTF8)
            Return reader.ReadToEnd()
        End Using
    End Function

    Private Function PostYMapear(jsonBody As String, Optional endpoint As String = Nothing) As AldatorRespuesta
        ' A Nothing or blank endpoint uses _baseUrl. ActualizarFecha relies on this fallback.
        Dim url = If(String.IsNullOrWhiteSpace(endpoint), _baseUrl, endpoint)
        Dim json As String = EnviarPost(url, jsonBody)
        Return MapearRespuesta(json)
    End Function

    ' ── Mapeo de respuestas ──────────────────────────────────────────────────────

    Private Function MapearRespuesta(json As String) As AldatorRespuesta
        ' RawJson is set before parsing, so it is available even when mapping fails. A reply that
        ' is not a JSON object fails the DirectCast and lands in the catch.
        Dim r As New AldatorRespuesta() With {.RawJson = json}
        Try
            Dim dict As Dictionary(Of String, Object) = DirectCast(_js.DeserializeObject(json), Dictionary(Of String, Object))
            r.Ok = ObtenerBool(dict, "ok")
            r.Error = ObtenerStr(dict, "error")
            r.IdAldator = ObtenerIntN(dict, "idAldator")
            r.Token = ObtenerStr(dict, "token")
            r.Url = ObtenerStr(dict, "url")
            r.UrlDocumento = ObtenerStr(dict, "urlDocumento")
            r.UrlDescargaPdf = ObtenerStr(dict, "urlDescargaPdf")
            r.UrlEdicion = ObtenerStr(dict, "urlEdicion")
            r.ModoEdicionTransportista = ObtenerStr(dict, "modoEdicionTransportista")
            r.EstadoCumplimentacion = ObtenerStr(dict, "estadoCumplimentacion")
            r.FechaFinalizacion = ObtenerStr(dict, "fechaFinalizacion")
            r.NumVersion = ObtenerIntN(dict, "numVersion")
            r.Pdf = ObtenerBool(dict, "pdf")
            r.Reparto = ObtenerBool(dict, "reparto")
            Dim ne = ObtenerIntN(dict, "numeroEnvios") : r.NumeroEnvios = If(ne.HasValue, ne.Value, 0)
        Catch ex As Exception
            r.Ok = False
            r.Error = "Respuesta no interpretable: " & ex.Message & " | " & json
        End Try
        Return r
    End Function

    Private Function MapearConsulta(json As String) As AldatorConsulta
        Dim c As New AldatorConsulta() With {.RawJson = json}
        Try
            Dim dict As Dictionary(Of String, Object) = DirectCast(_js.DeserializeObject(json), Dictionary(Of String, Object))
            c.Ok = ObtenerBool(dict, "ok")
            c.Error = ObtenerStr(dict, "error")
            c.IdAldator = ObtenerIntN(dict, "idAldator")
            c.Url = ObtenerStr(dict, "url")
            c.UrlDocumento = ObtenerStr(dict, "urlDocumento")
            c.UrlDescargaPdf = ObtenerStr(dict, "urlDescargaPdf")
            c.UrlEdicion = ObtenerStr(dict, "urlEdicion")
            c.ModoEdicionTransportista = ObtenerStr(dict, "modoEdicionTransportista")
            c.EstadoCumplimentacion = ObtenerStr(dict, "estadoCumplimentacion")
            c.FechaUltimoGuardado = ObtenerStr(dict, "fechaUltimoGuardado")
            c.FechaFinalizacion = ObtenerStr(dict, "fechaFinalizacion")
            c.NumVersion = ObtenerIntN(dict, "numVersion")
            c.FechaTransporte = ObtenerStr(dict, "fechaTransporte")
            c.Reparto = ObtenerBool(dict, "reparto")
            Dim ne = ObtenerIntN(dict, "numeroEnvios") : c.NumeroEnvios = If(ne.HasValue, ne.Value, 0)
            If dict.ContainsKey("estado") AndAlso TypeOf dict("estado") Is Dictionary(Of String, Object) Then
                Dim est As Dictionary(Of String, Object) = DirectCast(dict("estado"), Dictionary(Of String, Object))
                c.Anulado = ObtenerBool(est, "anulado")
                c.Terminado = ObtenerBool(est, "terminado")
                c.Albaranado = ObtenerBool(est, "albaranado")
                c.NumAlbaran = ObtenerStr(est, "numAlbaran")
            End If
            If dict.ContainsKey("envios") AndAlso TypeOf dict("envios") Is Object() Then
                ' Orden is 1-based and follows reply order. Line Orden restarts at 1 in each
                ' tramo.
                Dim orden As Integer = 1
                For Each item As Dictionary(Of String, Object) In DirectCast(dict("envios"), Object())
                    Dim tr As New EnvioTramo() With {
                        .Orden = orden,
                        .Origen = ObtenerStr(item, "origen"),
                        .Destino = ObtenerStr(item, "destino"),
                        .Referencia = ObtenerStr(item, "referencia"),
                        .Observaciones = ObtenerStr(item, "observaciones")
                    }
                    If item.ContainsKey("lineas") AndAlso TypeOf item("lineas") Is Object() Then
                        Dim ordenL As Integer = 1
                        For Each lin As Dictionary(Of String, Object) In DirectCast(item("lineas"), Object())
                            Dim ln As New EnvioLinea() With {
                                .Orden = ordenL,
                                .Descripcion = ObtenerStr(lin, "descripcion"),
                                .Cantidad = ObtenerDblN(lin, "cantidad"),
                                .Unidad = ObtenerStr(lin, "unidad"),
                                .PesoKg = ObtenerDblN(lin, "pesoKg")
                            }
                            tr.Lineas.Add(ln)
                            ' The same EnvioLinea object is added to its tramo and to the flat
                            ' c.Lineas list, so a change through either list shows in both.
                            c.Lineas.Add(ln)
                            ordenL += 1
                        Next
                    End If
                    c.Tramos.Add(tr)
                    orden += 1
                Next
            End If
        Catch ex As Exception
            c.Ok = False
            c.Error = "Respuesta no interpretable: " & ex.Message & " | " & json
        End Try
        Return c
    End Function

    ' ── Helpers ──────────────────────────────────────────────────────────────────

    Private Shared Function TramosEfectivos(env As Envio) As List(Of EnvioTramo)
        ' A non-empty Tramos list is returned as the caller's own list. Otherwise a single tramo
        ' is built from the envío's own Origen, Destino and Lineas.
        If env.Tramos IsNot Nothing AndAlso env.Tramos.Count > 0 Then Return env.Tramos
        Dim tr As New EnvioTramo() With {.Origen = env.Origen, .Destino = env.Destino}
        For Each l In env.Lineas
            tr.Lineas.Add(l)
        Next
        Return New List(Of EnvioTramo) From {tr}
    End Function

    Private Shared Function UrlHermana(baseUrl As String, archivo As String) As String
        Dim u = If(baseUrl, "").Trim()
        Dim q = u.IndexOf("?"c)
        If q >= 0 Then u = u.Substring(0, q)
        Dim barra = u.LastIndexOf("/"c)
        If barra < 0 Then Return archivo
        Return u.Substring(0, barra + 1) & archivo
    End Function

    ''' <summary>
    ''' A Nothing dictionary, a missing key or a null value all return Nothing. This lets callers
    ''' pass optional sub-objects directly.
    ''' </summary>
    Private Shared Function ObtenerStr(d As Dictionary(Of String, Object), k As String) As String
        If d IsNot Nothing AndAlso d.ContainsKey(k) AndAlso d(k) IsNot Nothing Then Return d(k).ToString()
        Return Nothing
    End Function

    Private Shared Function ObtenerBool(d As Dictionary(Of String, Object), k As String) As Boolean
        ' Missing values give False. A string other than "true" or "false" makes Convert.ToBoolean
        ' throw, and the callers' Try then turns that into the unparseable-reply result.
        If d IsNot Nothing AndAlso d.ContainsKey(k) AndAlso d(k) IsNot Nothing Then Return Convert.ToBoolean(d(k))
        Return False
    End Function

    Private Shared Function ObtenerIntN(d As Dictionary(Of String, Object), k As String) As Integer?
        If d IsNot Nothing AndAlso d.ContainsKey(k) AndAlso d(k) IsNot Nothing Then
            Dim v As Integer
            ' The value is parsed from its text. A decimal such as 3.5, a boolean or an
            ' out-of-range number therefore gives Nothing instead of throwing.
            If Integer.TryParse(d(k).ToString(), v) Then Return v
        End If
        Return Nothing
    End Function

    Private Shared Function ObtenerDblN(d As Dictionary(Of String, Object), k As String) As Double?
        If d IsNot Nothing AndAlso d.ContainsKey(k) AndAlso d(k) IsNot Nothing Then
            Dim v As Double
            ' An unparseable value gives Nothing. The number is written as text in the invariant
            ' culture, the same one it is parsed with.
            If Double.TryParse(Convert.ToString(d(k), Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Any,
                               Globalization.CultureInfo.InvariantCulture, v) Then Return v
        End If
        Return Nothing
    End Function

End Class
