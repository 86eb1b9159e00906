' Ventanas de edición guardando lo tecleado, sin cuadros de mensaje.
<TestFixture>
Public Class PruebasVentanas

    <Test>
    Public Sub FrmEnvio_GuardaUnViajeConFechaValido()
        Using f As New FrmEnvio(BaseTemporal.ViajeDosTramos())
            f.Show()
            f.txtCargadorNombre.Text = "  Áridos del Bierzo SL "
            f.txtTractora.Text = "4321-KLM"
            f.cboModoEdicion.SelectedIndex = 1
            f.chkConFecha.Checked = True
            ' The time 15:30 is set on purpose: the expected value keeps only the date, 20 January
            ' 2027.
            f.dtpFecha.Value = New Date(2027, 1, 20, 15, 30, 0)
            f.btnGuardar.PerformClick()
            Assert.AreEqual(DialogResult.OK, f.DialogResult)
            Assert.AreEqual("Áridos del Bierzo SL", f.Envio.CargadorNombre)
            Assert.AreEqual("4321-KLM", f.Envio.MatriculaTractora)
            Assert.AreEqual("carga", f.Envio.ModoEdicionTransportista)
            Assert.AreEqual(New Date(2027, 1, 20), f.Envio.FechaTransporte.Value)
            ' Origin, destination and the three lines are never typed in the form, so these checks
            ' show that saving keeps what the trip already held.
            Assert.AreEqual("Astorga", f.Envio.Origen)
            Assert.AreEqual("Lugo", f.Envio.Destino)
            Assert.AreEqual(3, f.Envio.Lineas.Count)
        End Using
    End Sub

    <Test>
    Public Sub FrmConfig_GuardaEnLaTablaConfig()
        Dim db = BaseTemporal.Nueva()
        Using f As New FrmConfig(db)
            f.Show()
            f.txtUrl.Text = "http://127.0.0.1:9999/api.php"
            f.txtApiKey.Text = " 0123456789abcdef0123456789abcdef "
            ' Leaving the origin empty makes the saved value fall back to APP_ESCRITORIO_ACCESS,
            ' as checked below.
            f.txtOrigen.Text = ""
            f.btnGuardar.PerformClick()
            Assert.AreEqual(DialogResult.OK, f.DialogResult)
        End Using
        ' These reads run after the form is disposed, so they show the values reached the database
        ' itself.
        Assert.AreEqual("http://127.0.0.1:9999/api.php", db.GetConfig("ApiBaseUrl"))
        Assert.AreEqual("0123456789abcdef0123456789abcdef", db.GetConfig("ApiKey"))
        Assert.AreEqual("APP_ESCRITORIO_ACCESS", db.GetConfig("OrigenRegistro"))
    End Sub

End Class
