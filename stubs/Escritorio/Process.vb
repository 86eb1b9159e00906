' Sustituto de "abrir con el programa asociado" del escritorio (navegador, visor de PDF) para las
' máquinas que no lo tienen (Mono en Linux): Process.Start solo escribe en la salida estándar lo que
' se le pidió abrir. Solo tiene el miembro que usan las ventanas.
Namespace Global.System.Diagnostics

    Public Class Process

        ''' <summary>Escribe "Abrir: " y la ruta o URL recibida. Ningún llamador usa el resultado.</summary>
        Public Shared Function Start(fileName As String) As Process
            Console.WriteLine("Abrir: " & fileName)
            Return Nothing
        End Function

    End Class

End Namespace
