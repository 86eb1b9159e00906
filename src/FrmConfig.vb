''' <summary>
''' Configuración de la conexión a la API ALDATOR: URL completa, clave de API y el
''' "origen" de este sistema (se guarda como clave de enlace del registro en ALDATOR).
''' </summary>
Public Class FrmConfig
    Private ReadOnly _db As AccesoAccess

    Public Sub New()
        InitializeComponent()
        _db = Nothing
    End Sub

    ''' <summary>Carga los valores actuales desde la base local.</summary>
    Public Sub New(db As AccesoAccess)
        InitializeComponent()
        _db = db
        txtUrl.Text = _db.GetConfig("ApiBaseUrl", "https://api.example/api.php")
        txtApiKey.Text = _db.GetConfig("ApiKey", "")
        txtOrigen.Text = _db.GetConfig("OrigenRegistro", "APP_ESCRITORIO_ACCESS")
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' Without a database, Guardar does nothing and the dialog stays open.
        If _db Is Nothing Then Return
        If String.IsNullOrWhiteSpace(txtUrl.Text) Then
            MessageBox.Show("Indica la URL de la API.", "Configuración", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        _db.SetConfig("ApiBaseUrl", txtUrl.Text.Trim())
        _db.SetConfig("ApiKey", txtApiKey.Text.Trim())
        Dim origen = txtOrigen.Text.Trim()
        ' A blank origin stores the same default the constructor loads, so OrigenRegistro is never
        ' saved empty.
        _db.SetConfig("OrigenRegistro", If(origen = "", "APP_ESCRITORIO_ACCESS", origen))
        ' Setting DialogResult closes the modal dialog, and the caller gets OK only after saving.
        DialogResult = DialogResult.OK
    End Sub

End Class
