' Trabajos sobre la base local, por AccesoAccess como la llaman las ventanas.
<TestFixture>
Public Class PruebasAccesoAccess

    <Test>
    Public Sub AsegurarBaseDatos_SiembraLosDosEjemplosUnaVez()
        ' Nueva has already called AsegurarBaseDatos once, so this second call checks that the
        ' sample trips are not seeded again; a repeated seed would raise the count above 2.
        Dim db = BaseTemporal.Nueva()
        db.AsegurarBaseDatos()
        ' Row 0 is the undated sample trip and row 1 is the two-leg one, whose Origen and Destino
        ' read León and Salamanca.
        Dim lista = db.ListarEnvios()
        Assert.AreEqual(2, lista.Count)
        Assert.AreEqual("Muebles Coyanza SL", lista(0).CargadorNombre)
        Assert.AreEqual("Harinas Leonesas SL", lista(1).CargadorNombre)
        Assert.AreEqual(2, lista(1).NumeroTramos)
        Assert.AreEqual("León", lista(1).Origen)
        Assert.AreEqual("Salamanca", lista(1).Destino)
        Assert.IsFalse(lista(0).FechaTransporte.HasValue)
    End Sub

    <Test>
    Public Sub GuardarEnvio_NuevoConTramosYLineasEnOrden()
        Dim db = BaseTemporal.Nueva()
        ' GuardarEnvio returns the IdEnvio of the trip it stored, and that id is then used to read
        ' the trip back.
        Dim id = db.GuardarEnvio(BaseTemporal.ViajeDosTramos())
        Dim leido = db.ObtenerEnvio(id)
        ' The trip's Origen and Destino are the first leg's origin and the last leg's destination:
        ' Astorga→Ponferrada then Ponferrada→Lugo gives Astorga and Lugo.
        Assert.AreEqual("Astorga", leido.Origen)
        Assert.AreEqual("Lugo", leido.Destino)
        Assert.AreEqual(Date.Today, leido.FechaTransporte.Value)
        Assert.AreEqual(2, leido.Tramos.Count)
        Assert.AreEqual("Ponferrada", leido.Tramos(1).Origen)
        ' Lines inside a leg come back in the order they were added: Tejas, then Ladrillo.
        Assert.AreEqual(New String() {"Tejas", "Ladrillo"}, leido.Tramos(1).Lineas.Select(Function(l) l.Descripcion).ToArray())
        Assert.AreEqual(3.0, leido.Tramos(1).Lineas(0).Cantidad.Value)
        Assert.AreEqual(800.0, leido.Tramos(1).Lineas(1).PesoKg.Value)
        ' Lineas of the trip gathers the lines of every leg: 1 in the first leg plus 2 in the
        ' second gives 3.
        Assert.AreEqual(3, leido.Lineas.Count)
    End Sub

    <Test>
    Public Sub GuardarEnvio_EdicionReemplazaTramosYLineas()
        Dim db = BaseTemporal.Nueva()
        Dim id = db.GuardarEnvio(BaseTemporal.ViajeDosTramos())
        Dim env = db.ObtenerEnvio(id)
        ' Dropping the first leg and then the first line of the remaining leg checks that saving
        ' replaces the stored legs and lines instead of merging them with the old rows.
        env.Tramos.RemoveAt(0)
        env.Tramos(0).Lineas.RemoveAt(0)
        ' A null date must clear the stored date, not keep the earlier one.
        env.FechaTransporte = Nothing
        ' The trip already has an IdEnvio, so this save updates it; the final count of 3 (2
        ' samples plus this one) shows no new trip was added.
        db.GuardarEnvio(env)
        Dim leido = db.ObtenerEnvio(id)
        Assert.AreEqual(1, leido.Tramos.Count)
        Assert.AreEqual("Ponferrada", leido.Origen)
        Assert.AreEqual("Ladrillo", leido.Lineas.Single().Descripcion)
        Assert.IsFalse(leido.FechaTransporte.HasValue)
        Assert.AreEqual(3, db.ListarEnvios().Count)
    End Sub

    <Test>
    Public Sub DuplicarEnvio_CopiaCuerpoNtsSinDatosAldator()
        Dim db = BaseTemporal.Nueva()
        Dim id = db.GuardarEnvio(BaseTemporal.ViajeDosTramos())
        ' Integration data (Aldator id 7 and version 1) is stored first so the test can check that
        ' the copy leaves it out.
        db.GuardarIntegracion(id, 7, "t", "u", "e", "pendiente", Nothing, 1)
        ' A formatted NTS body from the trip's template is stored so the copy's body can be
        ' compared field by field.
        Dim cuerpo = ServicioNtsAccess.Formatear(ServicioNtsAccess.Plantilla(db.ObtenerEnvio(id)))
        db.GuardarNts(New EstadoNts() With {.IdEnvio = id, .Cuerpo = cuerpo})

        Dim copia = db.ObtenerEnvio(db.DuplicarEnvio(id))
        Assert.AreNotEqual(id, copia.IdEnvio)
        Assert.IsFalse(copia.EnviadoAAldator)
        Assert.IsNull(copia.AldatorUrl)
        Assert.AreEqual(3, copia.Lineas.Count)
        Dim original = ServicioNtsAccess.LeerDocumento(cuerpo)
        Dim copiado = ServicioNtsAccess.LeerDocumento(db.ObtenerNts(copia.IdEnvio).Cuerpo)
        ' The copy gets a new numeroDocumento but keeps the observaciones of the original body.
        Assert.AreNotEqual(original("numeroDocumento"), copiado("numeroDocumento"))
        Assert.AreEqual(original("observaciones"), copiado("observaciones"))
        ' An id with no trip behind it gives 0 instead of throwing.
        Assert.AreEqual(0, db.DuplicarEnvio(999))
    End Sub

    <Test>
    Public Sub BorrarEnvio_RechazadoConNtsPendiente()
        Dim db = BaseTemporal.Nueva()
        Dim id = db.GuardarEnvio(BaseTemporal.ViajeDosTramos())
        ' A pending NTS state stands for a send with no answer yet, and it must block deleting the
        ' trip.
        Dim estado As New EstadoNts() With {.IdEnvio = id, .Cuerpo = "{}", .Pendiente = True}
        db.GuardarNts(estado)
        Assert.Throws(Of InvalidOperationException)(Sub() db.BorrarEnvio(id))
        estado.Pendiente = False
        db.GuardarNts(estado)
        ' Once the state is no longer pending, the delete goes through and removes the NTS body
        ' with the trip; ObtenerNts then returns a state with an empty Cuerpo, not Nothing.
        db.BorrarEnvio(id)
        Assert.IsNull(db.ObtenerEnvio(id))
        Assert.AreEqual("", db.ObtenerNts(id).Cuerpo)
    End Sub

    <Test>
    Public Sub Config_LeerGuardarYSembrarSoloVacia()
        Dim db = BaseTemporal.Nueva()
        ' A key that was never stored gives back the default passed in.
        Assert.AreEqual("defecto", db.GetConfig("ApiKey", "defecto"))
        ' SetConfigSiVacio writes only when nothing is stored yet, so "segunda" does not replace
        ' "primera".
        db.SetConfigSiVacio("ApiKey", "primera")
        db.SetConfigSiVacio("ApiKey", "segunda")
        Assert.AreEqual("primera", db.GetConfig("ApiKey"))
        ' SetConfig with Nothing leaves the key with an empty value, so SetConfigSiVacio then
        ' writes nothing and GetConfig returns "" instead of the default.
        db.SetConfig("ApiKey", Nothing)
        db.SetConfigSiVacio("ApiKey", "tercera")
        Assert.AreEqual("", db.GetConfig("ApiKey", "defecto"))
    End Sub

    <Test>
    Public Sub GuardarIntegracion_SeLeeEnElEnvio()
        Dim db = BaseTemporal.Nueva()
        Dim id = db.GuardarEnvio(BaseTemporal.ViajeDosTramos())
        ' The sixth argument holds "pendiente" and the seventh is empty, which leaves
        ' AldatorFechaFinalizacion without a value; AldatorEnviadoEl gets a value although no date
        ' is passed in.
        db.GuardarIntegracion(id, 12, "0123456789abcdef0123456789abcdef", "http://h/doc", "http://h/edit", "pendiente", "", 2)
        Dim env = db.ObtenerEnvio(id)
        Assert.AreEqual(12, env.AldatorId.Value)
        Assert.AreEqual("0123456789abcdef0123456789abcdef", env.AldatorToken)
        Assert.AreEqual("http://h/doc", env.AldatorUrl)
        Assert.AreEqual("http://h/edit", env.AldatorUrlEdicion)
        Assert.AreEqual(2, env.AldatorVersion.Value)
        Assert.IsFalse(env.AldatorFechaFinalizacion.HasValue)
        Assert.IsTrue(env.AldatorEnviadoEl.HasValue)
        ' Reading the integration fields does not stop ObtenerEnvio from loading the trip's lines.
        Assert.AreEqual("Cemento", env.Lineas(0).Descripcion)
    End Sub

    <Test>
    Public Sub GuardarNts_RechazaRevisionAntigua()
        Dim db = BaseTemporal.Nueva()
        ' A new NTS state starts at revision 1, as b.Revision shows further down.
        db.GuardarNts(New EstadoNts() With {.IdEnvio = 1, .Cuerpo = "{}"})
        ' Two copies of the same revision, as two windows would each hold one.
        Dim a = db.ObtenerNts(1)
        Dim b = db.ObtenerNts(1)
        a.Cuerpo = "{""a"":1}"
        ' A successful save raises the revision on the object itself, from 1 to 2.
        db.GuardarNts(a)
        Assert.AreEqual(2, a.Revision)
        b.Cuerpo = "{""b"":1}"
        ' b still carries revision 1, so its save is refused; it keeps Revision 1 and the stored
        ' body stays the one from a.
        Assert.Throws(Of InvalidOperationException)(Sub() db.GuardarNts(b))
        Assert.AreEqual(1, b.Revision)
        Assert.AreEqual("{""a"":1}", db.ObtenerNts(1).Cuerpo)
    End Sub

End Class
