' Sustituto del servicio web ALDATOR para esta máquina: atiende en memoria, en 127.0.0.1, las
' peticiones de AldatorApiClient. Uso: AldatorServidor.exe PUERTO CLAVE_API
Module Program

    Sub Main(args As String())
        Dim servidor As New ServidorAldator(CInt(args(0)), args(1))
        servidor.Iniciar()
        Console.WriteLine("Sustituto de ALDATOR en http://127.0.0.1:" & args(0) & "/api.php")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module
