' El sustituto del servicio ALDATOR (stubs/AldatorServidor), arrancado una vez en un puerto libre.
Module ServicioPrueba

    Public Const ClaveApi As String = "0123456789abcdef0123456789abcdef"
    Private _url As String

    ''' <summary>URL de api.php del sustituto; la primera llamada lo arranca.</summary>
    Function Url() As String
        If _url Is Nothing Then
            Dim libre As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            libre.Start()
            Dim puerto = CType(libre.LocalEndpoint, Net.IPEndPoint).Port
            libre.Stop()
            Call New AldatorServidor.ServidorAldator(puerto, ClaveApi).Iniciar()
            _url = "http://127.0.0.1:" & puerto & "/api.php"
        End If
        Return _url
    End Function

    Function Cliente(Optional clave As String = ClaveApi) As AldatorApiClient
        Return New AldatorApiClient(Url(), clave)
    End Function

    ''' <summary>Un viaje guardado y creado en ALDATOR como lo hace btnCrearAldator.</summary>
    Function Creado(db As AccesoAccess, env As Envio) As Envio
        Dim id = db.GuardarEnvio(env)
        Dim r = Cliente().Crear(db.ObtenerEnvio(id), "APP_ESCRITORIO_ACCESS", id.ToString())
        Assert.IsTrue(r.Ok, r.Error)
        db.GuardarIntegracion(id, r.IdAldator, r.Token, r.UrlDocumento, r.UrlEdicion, r.EstadoCumplimentacion, r.FechaFinalizacion, r.NumVersion)
        Return db.ObtenerEnvio(id)
    End Function

End Module
