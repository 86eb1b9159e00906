' Sustituto del servicio web ALDATOR para esta máquina: atiende en 127.0.0.1 las peticiones de
' AldatorApiClient. Uso: AldatorServidor.exe PUERTO CLAVE_API [FICHERO]; con FICHERO, lo que guarda
' se lee de él al arrancar y se escribe en él tras cada cambio; sin él, todo queda en memoria.
Module Program

    Sub Main(args As String())
        Dim servidor As New ServidorAldator(CInt(args(0)), args(1), If(args.Length > 2, args(2), Nothing))
        servidor.Iniciar()
        Console.WriteLine("Sustituto de ALDATOR en http://127.0.0.1:" & args(0) & "/api.php")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module
