' Trabajos contra el servicio ALDATOR (su sustituto), por AldatorApiClient como lo usan las ventanas.
<TestFixture>
Public Class PruebasAldator

    <Test>
    Public Sub CrearYActualizar_DesdeLaVentanaPrincipal()
        ' Given a url, Principal writes ApiBaseUrl and ApiKey into the local database before the
        ' form is built, so the window's client talks to the test service.
        Using f = BaseTemporal.Principal(ServicioPrueba.Url(), ServicioPrueba.ClaveApi)
            ' Fila 1: Harinas Leonesas, con fecha; fila 0: Muebles Coyanza, sin fecha.
            f.dgv.CurrentCell = f.dgv.Rows(1).Cells(0)
            ' The Create button acts on the current row; row 1 has a transport date, so the
            ' document is created with version 1 and a PDF.
            f.btnCrearAldator.PerformClick()
            StringAssert.EndsWith(" · v1 · PDF generado", f.lblEstado.Text)
            ' Column 5 shows the version as "v" plus its number, and column 6 holds the edit link
            ' with its token.
            Assert.AreEqual("v1", f.dgv.Rows(1).Cells(5).Value)
            StringAssert.Contains("edicion.php?token=", CStr(f.dgv.Rows(1).Cells(6).Value))

            f.dgv.CurrentCell = f.dgv.Rows(1).Cells(0)
            ' Updating the same row gives the document a new version, v2, and the grid shows it.
            f.btnActualizarAldator.PerformClick()
            StringAssert.EndsWith(" · nueva versión v2", f.lblEstado.Text)
            Assert.AreEqual("v2", f.dgv.Rows(1).Cells(5).Value)

            f.dgv.CurrentCell = f.dgv.Rows(0).Cells(0)
            ' Row 0 has no date: the document is created with no version and no PDF, the status
            ' explains why, and column 5 stays empty.
            f.btnCrearAldator.PerformClick()
            StringAssert.EndsWith(" · sin versión · SIN PDF (viaje futuro: falta la fecha de viaje)", f.lblEstado.Text)
            Assert.AreEqual("", f.dgv.Rows(0).Cells(5).Value)
        End Using
    End Sub

    <Test>
    Public Sub AbrirPdf_DaAlEscritorioLaUrlNtsOLaDeAldator()
        ' The PDF button reports the URL it opens through Console.Out as "Abrir: <url>", so the
        ' test captures the console in a StringWriter.
        Dim salida As New IO.StringWriter()
        Dim anterior = Console.Out
        Console.SetOut(salida)
        Try
            Using f = BaseTemporal.Principal(ServicioPrueba.Url(), ServicioPrueba.ClaveApi)
                f.dgv.CurrentCell = f.dgv.Rows(1).Cells(0)
                f.btnCrearAldator.PerformClick()
                f.dgv.CurrentCell = f.dgv.Rows(1).Cells(0)
                f.btnAbrirPdf.PerformClick()
                ' A second AccesoAccess on the App.config file reads what the window has just
                ' stored.
                Dim db As New AccesoAccess(System.Configuration.ConfigurationManager.AppSettings("AccessDbPath"))
                ' With no NTS document, the URL opened is the AldatorUrl saved when the document
                ' was created.
                StringAssert.Contains("Abrir: " & db.ObtenerEnvio(CInt(f.dgv.Rows(1).Cells(0).Value)).AldatorUrl & Environment.NewLine, salida.ToString())

                ' Un viaje con documento NTS confirmado abre ese documento.
                Dim estado = PruebasNts.Borrador(db, db.GuardarEnvio(BaseTemporal.ViajeDosTramos()))
                ' Confirming an NTS document for a new trip sets up the case where the NTS URL
                ' must win over the Aldator one.
                Assert.IsTrue(New ServicioNtsAccess(db, ServicioPrueba.Cliente()).Enviar(estado, estado.Cuerpo).Ok)
                ' After the refresh the new trip is in row 0, which is the row selected next.
                f.btnRefrescar.PerformClick()
                f.dgv.CurrentCell = f.dgv.Rows(0).Cells(0)
                f.btnAbrirPdf.PerformClick()
                ' EndsWith checks the latest "Abrir:" line, which must be the confirmed NTS
                ' document's URL.
                StringAssert.EndsWith("Abrir: " & db.ObtenerNts(estado.IdEnvio).UrlDocumento & Environment.NewLine, salida.ToString())
            End Using
        Finally
            ' The console is restored in Finally, so a failed assertion does not leave later tests
            ' writing into the StringWriter.
            Console.SetOut(anterior)
        End Try
    End Sub

    <Test>
    Public Sub Consultar_TraeTramosYMercancias()
        Dim viaje = BaseTemporal.ViajeDosTramos()
        ' A weight with decimals checks that numbers survive the trip to the service and back.
        viaje.Tramos(1).Lineas(1).PesoKg = 800.5
        Dim env = ServicioPrueba.Creado(BaseTemporal.Nueva(), viaje)
        ' En un equipo con la coma como separador decimal.
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        ' es-ES uses a comma as the decimal separator, so Consultar must read 800.5 back correctly
        ' whatever the thread's culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Dim r As AldatorConsulta
        Try
            r = ServicioPrueba.Cliente().Consultar(env.AldatorId.Value)
        Finally
            ' The culture is restored in Finally, even when Consultar throws.
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        Assert.IsTrue(r.Ok, r.Error)
        Assert.AreEqual(env.AldatorId, r.IdAldator)
        ' The transport date comes back as a yyyy-MM-dd string, not as a Date.
        Assert.AreEqual(Date.Today.ToString("yyyy-MM-dd"), r.FechaTransporte)
        Assert.AreEqual(1, r.NumVersion)
        ' For this two-leg trip, NumeroEnvios equals the number of legs and Reparto is set.
        Assert.AreEqual(2, r.NumeroEnvios)
        Assert.IsTrue(r.Reparto)
        Assert.AreEqual("Lugo", r.Tramos(1).Destino)
        Assert.AreEqual("palés", r.Tramos(1).Lineas(0).Unidad)
        Assert.AreEqual(3.0, r.Tramos(1).Lineas(0).Cantidad.Value)
        Assert.AreEqual(800.5, r.Tramos(1).Lineas(1).PesoKg.Value)
        ' Lineas gathers the lines of both legs: 1 + 2 = 3.
        Assert.AreEqual(3, r.Lineas.Count)
    End Sub

    <Test>
    Public Sub ObtenerEnlaceEdicion_DaUnEnlaceNuevoEnElModoPedido()
        Dim env = ServicioPrueba.Creado(BaseTemporal.Nueva(), BaseTemporal.ViajeDosTramos())
        ' Asking for an edit link in "carga" mode gives a new token, different from the one
        ' returned at creation, and the mode is added at the end of the URL.
        Dim r = ServicioPrueba.Cliente().ObtenerEnlaceEdicion(env.AldatorId.Value, "carga")
        Assert.IsTrue(r.Ok, r.Error)
        Assert.AreEqual(env.AldatorId, r.IdAldator)
        Assert.AreNotEqual(env.AldatorToken, r.Token)
        StringAssert.Contains("token=" & r.Token, r.UrlEdicion)
        StringAssert.EndsWith("modoEdicionTransportista=carga", r.UrlEdicion)
        Assert.AreEqual("pendiente", r.EstadoCumplimentacion)
    End Sub

    <Test>
    Public Sub Buscar_PorOrigenEIdExterno()
        Dim env = ServicioPrueba.Creado(BaseTemporal.Nueva(), BaseTemporal.ViajeDosTramos())
        ' Searches by source name and external id, where the external id is the local IdEnvio as
        ' text.
        Dim r = ServicioPrueba.Cliente().Buscar("APP_ESCRITORIO_ACCESS", env.IdEnvio.ToString())
        Assert.IsTrue(r.Encontrado)
        Assert.AreEqual(env.AldatorId, r.IdAldator)
        Assert.AreEqual(1, r.NumVersion)
        ' With another source the search still succeeds (Ok) but reports nothing found; not
        ' finding is not an error.
        Dim ninguno = ServicioPrueba.Cliente().Buscar("OTRO_ORIGEN", env.IdEnvio.ToString())
        Assert.IsTrue(ninguno.Ok)
        Assert.IsFalse(ninguno.Encontrado)
    End Sub

    <Test>
    Public Sub Listar_FiltraPorFechaYNoPlanificados()
        Dim db = BaseTemporal.Nueva()
        ' A fixed day that no other test here uses, so filtering on it should match only this
        ' document.
        Dim dia = New Date(2031, 3, 3)
        Dim conFecha = BaseTemporal.ViajeDosTramos()
        conFecha.FechaTransporte = dia
        Dim idConFecha = ServicioPrueba.Creado(db, conFecha).AldatorId.Value
        ' A trip with no date and no legs, to check the listing of unplanned documents.
        Dim idSinFecha = ServicioPrueba.Creado(db, New Envio() With {.CargadorNombre = "Sin fecha SL"}).AldatorId.Value
        Dim cliente = ServicioPrueba.Cliente()

        ' Filters on the transport date from dia to dia; the first two arguments bound the page,
        ' as Listar(1, 1) returning a single item shows further down.
        Dim porDia = cliente.Listar(200, 0, "transporte", dia, dia)
        Assert.AreEqual(1, porDia.Total)
        Assert.AreEqual(idConFecha, porDia.Items(0).IdAldator)
        ' Mercancia joins the line descriptions in leg order, separated by ", ".
        Assert.AreEqual("Cemento, Tejas, Ladrillo", porDia.Items(0).Mercancia)
        Assert.AreEqual("Astorga", porDia.Items(0).Origen)
        Assert.AreEqual(2, porDia.Items(0).NumeroEnvios)
        ' A range that starts the day after, with no upper bound, leaves the document out.
        Assert.AreEqual(0, cliente.Listar(200, 0, "transporte", dia.AddDays(1), Nothing).Total)

        ' Filtering by creation date returns the newest first: the undated document, created
        ' second, comes before the dated one.
        Dim hoy = cliente.Listar(200, 0, "creacion", Date.Today, Date.Today).Items.Select(Function(i) i.IdAldator).ToList()
        Assert.AreEqual(idSinFecha, hoy(0))
        Assert.AreEqual(idConFecha, hoy(1))

        ' With only unplanned documents requested, every item returned lacks a FechaTransporte.
        Dim noPlanificados = cliente.Listar(soloNoPlanificados:=True)
        Assert.IsTrue(noPlanificados.Items.Any(Function(i) i.IdAldator = idSinFecha))
        Assert.IsTrue(noPlanificados.Items.All(Function(i) i.FechaTransporte Is Nothing))
        Assert.AreEqual(1, cliente.Listar(1, 1).Items.Count)
    End Sub

    <Test>
    Public Sub Versiones_ListaYDescargaCadaPdf()
        Dim db = BaseTemporal.Nueva()
        Dim env = ServicioPrueba.Creado(db, BaseTemporal.ViajeDosTramos())
        Dim cliente = ServicioPrueba.Cliente()
        ' Actualizar with the same trip still adds a version, bringing it to 2.
        Assert.AreEqual(2, cliente.Actualizar(env.AldatorId.Value, env).NumVersion)
        Dim h = cliente.ConsultarVersiones(env.AldatorId.Value)
        Assert.IsTrue(h.Ok, h.Error)
        Assert.AreEqual(2, h.NumVersionActual)
        ' Versions are listed oldest first, and only the last one is marked Actual.
        Assert.AreEqual(New Integer() {1, 2}, h.Versiones.Select(Function(v) v.NumVersion).ToArray())
        Assert.IsFalse(h.Versiones(0).Actual)
        Assert.IsTrue(h.Versiones(1).Actual)
        ' DescargarVersion saves the PDF to a file and returns its path; the file must start with
        ' "%PDF" and have the size the version list reported.
        Dim ruta = cliente.DescargarVersion(env.AldatorId.Value, 1)
        Assert.AreEqual("%PDF", Text.Encoding.ASCII.GetString(IO.File.ReadAllBytes(ruta), 0, 4))
        Assert.AreEqual(h.Versiones(0).TamanoBytes, New IO.FileInfo(ruta).Length)
        ' A version that does not exist throws instead of returning a path.
        Assert.Throws(Of InvalidOperationException)(Sub() cliente.DescargarVersion(env.AldatorId.Value, 9))
    End Sub

    <Test>
    Public Sub ActualizarFecha_DaLaPrimeraVersionAUnDocumentoSinFecha()
        Dim viaje = BaseTemporal.ViajeDosTramos()
        ' With no date, creation gives no version, so the check on AldatorVersion below is
        ' meaningful.
        viaje.FechaTransporte = Nothing
        Dim env = ServicioPrueba.Creado(BaseTemporal.Nueva(), viaje)
        Assert.IsFalse(env.AldatorVersion.HasValue)
        Dim cliente = ServicioPrueba.Cliente()
        ' Setting the date on an undated document produces its first version and PDF, and
        ' Consultar then returns the date as 2030-05-06.
        Dim r = cliente.ActualizarFecha(env.AldatorId.Value, New Date(2030, 5, 6))
        Assert.IsTrue(r.Ok, r.Error)
        Assert.IsTrue(r.Pdf)
        Assert.AreEqual(1, r.NumVersion)
        Assert.AreEqual("2030-05-06", cliente.Consultar(env.AldatorId.Value).FechaTransporte)
    End Sub

    <Test>
    Public Sub Ventanas_ServidorYVersionesCarganSusFilas()
        Dim env = ServicioPrueba.Creado(BaseTemporal.Nueva(), BaseTemporal.ViajeDosTramos())
        ' FrmServidor loads its rows on Show; the document just created is in row 0, and column 6
        ' sums it up as "[n tramos] origin → destination".
        Using f As New FrmServidor(ServicioPrueba.Cliente())
            f.Show()
            Assert.AreEqual(env.AldatorId.Value, f.dgv.Rows(0).Cells(0).Value)
            Assert.AreEqual("[2 tramos] Astorga → Lugo", f.dgv.Rows(0).Cells(6).Value)
            StringAssert.StartsWith("Total en el servidor: ", f.lblTotal.Text)
        End Using
        ' A document with a single version shows one row marked "Vigente", and the summary gives
        ' the count and the current version.
        Using f As New FrmVersiones(ServicioPrueba.Cliente(), env.AldatorId.Value)
            f.Show()
            Assert.AreEqual(1, f.dgvVersiones.Rows.Count)
            Assert.AreEqual("Vigente", f.dgvVersiones.Rows(0).Cells(3).Value)
            Assert.AreEqual("1 versión(es) disponibles · vigente: v1", f.lblResumen.Text)
        End Using
    End Sub

    <Test>
    Public Sub Errores_TramoIncompletoClaveErroneaYDocumentoDesconocido()
        Dim cliente = ServicioPrueba.Cliente()
        Dim incompleto = BaseTemporal.ViajeDosTramos()
        ' An empty destination on the second leg is refused before anything is created, and the
        ' message numbers legs from 1 (Tramos(1) is "Tramo 2").
        incompleto.Tramos(1).Destino = ""
        Dim r = cliente.Crear(incompleto)
        Assert.IsFalse(r.Ok)
        Assert.AreEqual("Tramo 2: falta el destino.", r.Error)
        incompleto.Tramos(1).Destino = "Lugo"
        ' With the destination back in place, taking away Ladrillo's weight gives an error that
        ' also names leg 2.
        incompleto.Tramos(1).Lineas(1).PesoKg = Nothing
        StringAssert.StartsWith("Tramo 2: falta el peso", cliente.Crear(incompleto).Error)

        ' A key other than the test key makes listing and creating fail with Ok false, not with an
        ' exception.
        Dim otraClave = ServicioPrueba.Cliente("ffffffffffffffffffffffffffffffff")
        Assert.IsFalse(otraClave.Listar().Ok)
        Assert.IsFalse(otraClave.Crear(BaseTemporal.ViajeDosTramos()).Ok)

        ' An unknown document id gives Ok false for consult, update and version history alike.
        Assert.IsFalse(cliente.Consultar(99999).Ok)
        Assert.IsFalse(cliente.Actualizar(99999, BaseTemporal.ViajeDosTramos()).Ok)
        Assert.IsFalse(cliente.ConsultarVersiones(99999).Ok)
    End Sub

End Class
