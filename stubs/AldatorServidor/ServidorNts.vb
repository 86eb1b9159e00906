' Sustituto del servicio web ALDATOR: api_nts.php, el alta y la sustitución de documentos en
' formato NTS, con Idempotency-Key. Se guarda como el resto (Almacen.vb).
Imports System.Net
Imports System.Text

Partial Public Class ServidorAldator

    Private ReadOnly _documentosNts As New List(Of DocumentoNts)()
    ' Por cada Idempotency-Key: el cuerpo recibido y la respuesta que se dio.
    Private ReadOnly _operacionesNts As New Dictionary(Of String, OperacionNts)()

    Private Sub RecibirNts(ctx As HttpListenerContext, raiz As String)
        Dim clave = ctx.Request.Headers("Idempotency-Key")
        If String.IsNullOrEmpty(clave) Then EnviarJson(ctx, 400, ErrorNts("Idempotency-Key", "Falta la cabecera Idempotency-Key.")) : Return
        Dim cuerpo As String
        Using lector As New IO.StreamReader(ctx.Request.InputStream, Encoding.UTF8)
            cuerpo = lector.ReadToEnd()
        End Using
        ' La misma clave con el mismo cuerpo repite la primera respuesta sin crear nada.
        Dim operacion As OperacionNts = Nothing
        If _operacionesNts.TryGetValue(clave, operacion) Then
            If operacion.Cuerpo <> cuerpo Then EnviarJson(ctx, 409, ErrorNts("Idempotency-Key", "La clave ya se uso con otro documento.")) : Return
        Else
            Dim estado As Integer
            Dim respuesta = ProcesarNts(cuerpo, raiz, estado)
            operacion = New OperacionNts() With {.Cuerpo = cuerpo, .Estado = estado, .Respuesta = _js.Serialize(respuesta)}
            _operacionesNts(clave) = operacion
            Guardar()
        End If
        EnviarBytes(ctx, operacion.Estado, "application/json; charset=utf-8", Encoding.UTF8.GetBytes(operacion.Respuesta))
    End Sub

    ''' <summary>
    ''' Comprueba el documento (un error por campo que falta: 422), y el documento que sustituye si
    ''' trae documentoOrigenId (404 si no existe, 409 si ya no está vigente); si todo vale, lo da de alta (201).
    ''' </summary>
    Private Function ProcesarNts(cuerpo As String, raiz As String, ByRef estado As Integer) As Dictionary(Of String, Object)
        Dim documento = TryCast(_js.DeserializeObject(cuerpo), Dictionary(Of String, Object))
        Dim errores As New List(Of Object)()
        If Texto(documento, "numeroDocumento").Trim() = "" Then errores.Add(ErrorCampo("numeroDocumento", "Obligatorio."))
        If Texto(Objeto(documento, "transportista"), "razonSocial").Trim() = "" Then errores.Add(ErrorCampo("transportista.razonSocial", "Obligatorio."))
        Dim grupos = Lista(documento, "grupos")
        If grupos.Length = 0 Then errores.Add(ErrorCampo("grupos", "Se necesita al menos un grupo."))
        For i = 0 To grupos.Length - 1
            Dim grupo = TryCast(grupos(i), Dictionary(Of String, Object))
            If Texto(Objeto(grupo, "origen"), "razonSocial").Trim() = "" Then errores.Add(ErrorCampo("grupos[" & i & "].origen.razonSocial", "Obligatorio."))
            Dim destinos = Lista(grupo, "destinos")
            If destinos.Length = 0 Then errores.Add(ErrorCampo("grupos[" & i & "].destinos", "Se necesita al menos un destino."))
            For j = 0 To destinos.Length - 1
                If Texto(TryCast(destinos(j), Dictionary(Of String, Object)), "razonSocial").Trim() = "" Then
                    errores.Add(ErrorCampo("grupos[" & i & "].destinos[" & j & "].razonSocial", "Obligatorio."))
                End If
            Next
        Next
        If errores.Count > 0 Then
            estado = 422
            Return New Dictionary(Of String, Object) From {{"resultado", "ERROR"}, {"errores", errores.ToArray()}}
        End If

        Dim idOrigen = Texto(documento, "documentoOrigenId")
        If idOrigen <> "" Then
            Dim sustituido = _documentosNts.FirstOrDefault(Function(d) String.Equals(d.Id, idOrigen, StringComparison.OrdinalIgnoreCase))
            If sustituido Is Nothing Then estado = 404 : Return ErrorNts("documentoOrigenId", "No existe el documento " & idOrigen & ".")
            If Not sustituido.Vigente Then estado = 409 : Return ErrorNts("documentoOrigenId", "El documento " & idOrigen & " ya fue sustituido.")
            sustituido.Vigente = False
        End If
        Dim nuevo As New DocumentoNts() With {.Id = Guid.NewGuid().ToString(), .Numero = Texto(documento, "numeroDocumento"), .Cuerpo = cuerpo, .Vigente = True}
        _documentosNts.Add(nuevo)
        estado = 201
        Return New Dictionary(Of String, Object) From {
            {"resultado", "OK"}, {"doc_Id", nuevo.Id}, {"numeroDocumento", nuevo.Numero}, {"urlAcceso", raiz & "nts.php?id=" & nuevo.Id}}
    End Function

    Private Shared Function Objeto(d As Dictionary(Of String, Object), clave As String) As Dictionary(Of String, Object)
        If d Is Nothing OrElse Not d.ContainsKey(clave) Then Return Nothing
        Return TryCast(d(clave), Dictionary(Of String, Object))
    End Function

    Private Shared Function ErrorCampo(campo As String, mensaje As String) As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object) From {{"campo", campo}, {"mensaje", mensaje}}
    End Function

    Private Shared Function ErrorNts(campo As String, mensaje As String) As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object) From {{"resultado", "ERROR"}, {"errores", New Object() {ErrorCampo(campo, mensaje)}}}
    End Function

End Class

Friend Class DocumentoNts
    Public Id As String
    Public Numero As String
    Public Cuerpo As String
    ''' <summary>Deja de estar vigente cuando otro documento lo sustituye.</summary>
    Public Vigente As Boolean
End Class

Friend Class OperacionNts
    Public Cuerpo As String
    Public Estado As Integer
    Public Respuesta As String
End Class
