' FORMATO NTS alternativo: ServicioNtsAccess y AccesoAccess como los une FrmNts, contra el sustituto.
<TestFixture>
Public Class PruebasNts

    ''' <summary>El borrador NTS de un viaje guardado, como lo deja FrmNts al abrirse.</summary>
    Friend Shared Function Borrador(db As AccesoAccess, id As Integer) As EstadoNts
        ' Borrador does what FrmNts does when it opens: it loads the state, replaces the body with
        ' the formatted template and saves it, which raises the revision.
        Dim estado = db.ObtenerNts(id)
        ' Formatear indents with CRLF and two spaces, which is the layout the test below looks
        ' for.
        estado.Cuerpo = ServicioNtsAccess.Formatear(ServicioNtsAccess.Plantilla(db.ObtenerEnvio(id)))
        db.GuardarNts(estado)
        Return estado
    End Function

    <Test>
    Public Sub Plantilla_DeUnViajeDeEjemplo()
        Dim db = BaseTemporal.Nueva()
        ' Trip 1 is a sample trip with a date and the template tested here.
        Dim json = ServicioNtsAccess.Formatear(ServicioNtsAccess.Plantilla(db.ObtenerEnvio(1)))
        StringAssert.Contains(vbCrLf & "  ""numeroDocumento"": ""ACCESS-", json)
        Dim documento = ServicioNtsAccess.LeerDocumento(json)
        ' LeerDocumento returns JSON arrays as Object() and objects as Dictionary(Of String,
        ' Object), hence the chain of casts.
        Dim grupos = DirectCast(documento("grupos"), Object())
        Assert.AreEqual(2, grupos.Length)
        Dim destino = DirectCast(DirectCast(DirectCast(grupos(0), Dictionary(Of String, Object))("destinos"), Object())(0), Dictionary(Of String, Object))
        Assert.AreEqual("Valladolid", destino("razonSocial"))
        ' The destination's observaciones join a reference and a free text with a single space.
        Assert.AreEqual("PED-1001-A Descarga parcial en el primer punto.", destino("observaciones"))
        Dim linea = DirectCast(DirectCast(destino("lineasMercancia"), Object())(0), Dictionary(Of String, Object))
        ' A line's quantity and unit are added to its description in brackets, and its weight goes
        ' on its own as a whole number.
        Assert.AreEqual("Harina de trigo T-45 [Cantidad: 40 sacos]", linea("descripcion"))
        Assert.AreEqual(1000, linea("peso"))
        Assert.AreEqual(Date.Today.AddDays(3).ToString("yyyy-MM-dd"), documento("fechaTransporte"))
        ' Trip 2 has no date, and its template leaves out the fechaTransporte key entirely instead
        ' of writing a null; LeerDocumento also reads the unformatted template.
        Assert.IsFalse(ServicioNtsAccess.LeerDocumento(ServicioNtsAccess.Plantilla(db.ObtenerEnvio(2))).ContainsKey("fechaTransporte"))
    End Sub

    <Test>
    Public Sub Enviar_ConfirmaUnDocumentoCompleto()
        Dim db = BaseTemporal.Nueva()
        Dim estado = Borrador(db, db.GuardarEnvio(BaseTemporal.ViajeDosTramos()))
        Dim r = New ServicioNtsAccess(db, ServicioPrueba.Cliente()).Enviar(estado, estado.Cuerpo)
        Assert.IsTrue(r.Ok, r.Mensaje)
        ' A confirmed document answers with HTTP 201.
        Assert.AreEqual(201, r.Http)
        Dim guardado = db.ObtenerNts(estado.IdEnvio)
        Assert.AreEqual(r.DocId, guardado.DocId)
        Assert.AreEqual(ServicioNtsAccess.LeerDocumento(estado.Cuerpo)("numeroDocumento"), guardado.Numero)
        ' The document URL is the service URL with api.php replaced by nts.php?id=.
        StringAssert.StartsWith(ServicioPrueba.Url().Replace("api.php", "nts.php?id="), guardado.UrlDocumento)
        ' Once confirmed, the state is no longer pending, is linked, and can no longer be edited.
        Assert.IsFalse(guardado.Pendiente)
        Assert.IsTrue(guardado.Vinculado)
        Assert.IsFalse(guardado.Editable)
    End Sub

    <Test>
    Public Sub Enviar_RechazoDefinitivoDesbloqueaElBorrador()
        Dim db = BaseTemporal.Nueva()
        ' El primer viaje de ejemplo no tiene transportista.
        Dim estado = Borrador(db, 1)
        ' The first sample trip lacks a carrier, so the service refuses it with 422.
        Dim r = New ServicioNtsAccess(db, ServicioPrueba.Cliente()).Enviar(estado, estado.Cuerpo)
        Assert.AreEqual(422, r.Http)
        ' The message is "ERROR" followed by one line per field, separated by CRLF.
        Assert.AreEqual("ERROR" & vbCrLf & "transportista.razonSocial: Obligatorio.", r.Mensaje)
        Dim guardado = db.ObtenerNts(1)
        ' A final rejection clears the pending flag and the operation key, so the draft can be
        ' edited and sent again under a new key.
        Assert.IsFalse(guardado.Pendiente)
        Assert.AreEqual("", guardado.ClaveOperacion)
        Assert.IsTrue(guardado.Editable)
        Assert.IsFalse(guardado.Vinculado)
    End Sub

    <Test>
    Public Sub Enviar_ReintentoPendienteRepiteLaPrimeraRespuesta()
        Dim db = BaseTemporal.Nueva()
        Dim estado = Borrador(db, db.GuardarEnvio(BaseTemporal.ViajeDosTramos()))
        Dim cliente = ServicioPrueba.Cliente()
        ' Un envío que llegó al servidor pero cuya respuesta se perdió: queda pendiente con su clave.
        estado.ClaveOperacion = Guid.NewGuid().ToString()
        ' The context comes from the client so that it matches the client used to retry.
        estado.Contexto = cliente.NtsContexto
        estado.Pendiente = True
        db.GuardarNts(estado)
        ' Sending straight through the client with the same key plays the request that reached the
        ' server but whose answer was lost.
        Dim primera = cliente.EnviarNts(estado.Cuerpo, estado.ClaveOperacion)

        Dim servicio As New ServicioNtsAccess(db, cliente)
        ' While the state is pending, a different body (here one extra space) is refused, because
        ' the retry must repeat the same request under the same key.
        Assert.Throws(Of InvalidOperationException)(Sub() servicio.Enviar(estado, estado.Cuerpo & " "))
        ' Retrying with the same body and key gets the first response back unchanged, stores its
        ' DocId and clears the pending flag.
        Dim reintento = servicio.Enviar(estado, estado.Cuerpo)
        Assert.AreEqual(primera.Http, reintento.Http)
        Assert.AreEqual(primera.RawJson, reintento.RawJson)
        Assert.AreEqual(primera.DocId, db.ObtenerNts(estado.IdEnvio).DocId)
        Assert.IsFalse(db.ObtenerNts(estado.IdEnvio).Pendiente)
    End Sub

    <Test>
    Public Sub PrepararSustitucion_YEnviarLaSustituta()
        Dim db = BaseTemporal.Nueva()
        Dim estado = Borrador(db, db.GuardarEnvio(BaseTemporal.ViajeDosTramos()))
        Dim servicio As New ServicioNtsAccess(db, ServicioPrueba.Cliente())
        Dim original = servicio.Enviar(estado, estado.Cuerpo)
        Assert.IsTrue(original.Ok, original.Mensaje)
        ' "Repetir envio" de un documento confirmado: misma clave, misma respuesta.
        Assert.AreEqual(original.DocId, servicio.Enviar(estado, estado.Cuerpo).DocId)

        ' PrepararSustitucion makes the confirmed state editable again and writes the original
        ' DocId into the body as documentoOrigenId.
        servicio.PrepararSustitucion(estado)
        Assert.IsTrue(estado.Editable)
        Assert.AreEqual(original.DocId, ServicioNtsAccess.LeerDocumento(estado.Cuerpo)("documentoOrigenId"))
        ' The substitute is a new document (new DocId) that keeps the original Numero, and the
        ' local state now points to it.
        Dim sustituta = servicio.Enviar(estado, estado.Cuerpo)
        Assert.IsTrue(sustituta.Ok, sustituta.Mensaje)
        Assert.AreNotEqual(original.DocId, sustituta.DocId)
        Assert.AreEqual(original.Numero, sustituta.Numero)
        Assert.AreEqual(sustituta.DocId, db.ObtenerNts(estado.IdEnvio).DocId)
    End Sub

    <Test>
    Public Sub ComprobarContexto_RechazaOtraUrlUOtraClave()
        Dim db = BaseTemporal.Nueva()
        Dim estado = Borrador(db, db.GuardarEnvio(BaseTemporal.ViajeDosTramos()))
        ' The state is confirmed under the test URL and key, which become its context.
        Assert.IsTrue(New ServicioNtsAccess(db, ServicioPrueba.Cliente()).Enviar(estado, estado.Cuerpo).Ok)
        Dim otraClave As New ServicioNtsAccess(db, ServicioPrueba.Cliente("ffffffffffffffffffffffffffffffff"))
        ' A client with another key does not match the stored context, so ComprobarContexto
        ' throws.
        Assert.Throws(Of InvalidOperationException)(Sub() otraClave.ComprobarContexto(db.ObtenerNts(estado.IdEnvio)))
        Dim otraUrl As New ServicioNtsAccess(db, New AldatorApiClient("http://127.0.0.1:1/api.php", ServicioPrueba.ClaveApi))
        ' The same happens with the right key but another URL.
        Assert.Throws(Of InvalidOperationException)(Sub() otraUrl.ComprobarContexto(db.ObtenerNts(estado.IdEnvio)))
        ' Un viaje ya enviado en el formato habitual tampoco se puede usar en NTS.
        Dim habitual = ServicioPrueba.Creado(db, BaseTemporal.ViajeDosTramos())
        ' The trip was created in the usual format, so its NTS state is refused even with the
        ' matching client.
        Dim servicio As New ServicioNtsAccess(db, ServicioPrueba.Cliente())
        Assert.Throws(Of InvalidOperationException)(Sub() servicio.ComprobarContexto(db.ObtenerNts(habitual.IdEnvio)))
    End Sub

    <Test>
    Public Sub FrmNts_GuardaLaPlantillaDelViaje()
        Dim db = BaseTemporal.Nueva()
        ' Trip 2 has no date, as the template test shows.
        Dim env = db.ObtenerEnvio(2)
        ' Just building FrmNts, before Show, already stores the trip's template and puts it in the
        ' text box.
        Using f As New FrmNts(db, ServicioPrueba.Cliente(), env)
            Dim guardado = db.ObtenerNts(2)
            StringAssert.Contains("""razonSocial"": ""Madrid""", guardado.Cuerpo)
            Assert.AreEqual(guardado.Cuerpo, f.txtJson.Text)
            ' A fresh draft offers "Enviar NTS" and keeps substitution disabled, since nothing has
            ' been confirmed.
            Assert.AreEqual("Enviar NTS", f.btnEnviar.Text)
            Assert.IsFalse(f.btnSustituir.Enabled)

            ' Al cerrar con cambios se guardan, pero otra ventana guardó antes: la escritura falla,
            ' la ventana sigue abierta y el siguiente cierre vuelve a preguntar.
            f.Show()
            ' Changing the text gives the close something unsaved.
            f.txtJson.Text = guardado.Cuerpo & " "
            ' A save from another reader raises the stored revision, so the form's copy is out of
            ' date and its save will throw.
            db.GuardarNts(db.ObtenerNts(2))
            ' Answers in order: Yes to saving on close, OK to the error message, and Cancel to the
            ' prompt on the second close.
            Dim respuestas As New Queue(Of DialogResult)({DialogResult.Yes, DialogResult.OK, DialogResult.Cancel})
            ' A Windows Forms Timer ticks on the UI thread, and the modal dialogs' message loop
            ' keeps it running, so each Tick can answer the dialog that is open.
            Using reloj As New Timer() With {.Interval = 200}
                AddHandler reloj.Tick,
                    Sub()
                        ' Contesta cada mensaje: guardar, aceptar el error y cancelar el segundo cierre.
                        For Each ventana As Form In Application.OpenForms
                            ' Setting DialogResult on a modal form closes it; Exit For answers
                            ' only one dialog per tick.
                            If ventana.Modal AndAlso respuestas.Count > 0 Then ventana.DialogResult = respuestas.Dequeue() : Exit For
                        Next
                    End Sub
                reloj.Start()
                ' The first close fails to save and stays open; the second close asks again, and
                ' Cancel keeps the form open.
                f.Close()
                f.Close()
            End Using
            ' An empty queue proves that all three dialogs appeared.
            Assert.AreEqual(0, respuestas.Count)
            ' After the failed save and the cancelled close, the form must still be visible.
            Assert.IsTrue(f.Visible)
        End Using
    End Sub

End Class
