''' <summary>
''' Entry point: starts the main form on an STA thread with visual styles.
''' </summary>
Module Program
    <STAThread>
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Application.Run(New FrmPrincipal())
    End Sub
End Module
