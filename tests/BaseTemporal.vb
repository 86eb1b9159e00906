' Base de datos de pruebas: un fichero vacío, como el que crea start.sh, en una carpeta temporal.
Module BaseTemporal

    Function Nueva() As AccesoAccess
        Dim ruta = IO.Path.Combine(IO.Path.GetTempPath(), "IntegracionAldator.Pruebas", Guid.NewGuid().ToString("N") & ".accdb")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(ruta))
        IO.File.WriteAllBytes(ruta, New Byte() {})
        Dim db As New AccesoAccess(ruta)
        db.AsegurarBaseDatos()
        Return db
    End Function

    ''' <summary>
    ''' FrmPrincipal mostrado como en Main, sobre la base vacía de App.config (AccessDbPath); con url,
    ''' la Config apunta antes a ese servicio.
    ''' </summary>
    Function Principal(Optional url As String = Nothing, Optional clave As String = Nothing) As FrmPrincipal
        Dim ruta = System.Configuration.ConfigurationManager.AppSettings("AccessDbPath")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(ruta))
        IO.File.WriteAllBytes(ruta, New Byte() {})
        If url IsNot Nothing Then
            Dim db As New AccesoAccess(ruta)
            db.AsegurarBaseDatos()
            db.SetConfig("ApiBaseUrl", url)
            db.SetConfig("ApiKey", clave)
        End If
        Dim f As New FrmPrincipal()
        f.Show()
        Return f
    End Function

    ''' <summary>Un viaje con fecha de dos tramos, con una mercancía en cada uno.</summary>
    Function ViajeDosTramos() As Envio
        Dim env As New Envio() With {.CargadorNombre = "Cargas Prueba SL", .TransportistaNombre = "Transportes Prueba", .FechaTransporte = Date.Today}
        Dim t1 As New EnvioTramo() With {.Origen = "Astorga", .Destino = "Ponferrada"}
        t1.Lineas.Add(New EnvioLinea() With {.Descripcion = "Cemento", .PesoKg = 500})
        Dim t2 As New EnvioTramo() With {.Origen = "Ponferrada", .Destino = "Lugo"}
        t2.Lineas.Add(New EnvioLinea() With {.Descripcion = "Tejas", .Cantidad = 3, .Unidad = "palés"})
        t2.Lineas.Add(New EnvioLinea() With {.Descripcion = "Ladrillo", .PesoKg = 800})
        env.Tramos.Add(t1)
        env.Tramos.Add(t2)
        Return env
    End Function

End Module
