' Edits, stores and sends the NTS JSON document of one trip, kept in Access and posted through the
' API client. The constructor loads the trip's state and checks it through the service. If the
' stored body is empty, it saves a formatted template right away. CargarEstado turns the state
' flags (Editable, Pendiente, DocId, UrlDocumento) into editor, button and label settings. Button
' actions run inside Ejecutar, which reloads the state from Access when an action throws. Closing
' asks to save only while the document is editable and the editor text differs from the stored
' body.
Imports System.IO
Imports System.Text
Imports System.Windows.Forms

Public Class FrmNts
    Private ReadOnly _db As AccesoAccess
    Private ReadOnly _api As AldatorApiClient
    Private ReadOnly _servicio As ServicioNtsAccess
    ''' <summary>
    ''' Not ReadOnly because Ejecutar replaces it with a fresh copy from Access after a failed
    ''' action.
    ''' </summary>
    Private _estado As EstadoNts

    Public Sub New(db As AccesoAccess, api As AldatorApiClient, envio As Envio)
        InitializeComponent()
        _db = db
        _api = api
        _servicio = New ServicioNtsAccess(db, api)
        _estado = db.ObtenerNts(envio.IdEnvio)
        _servicio.ComprobarContexto(_estado)
        ' The template is saved at once, so the close check compares the editor against a stored
        ' body rather than an empty one.
        If _estado.Cuerpo = "" Then
            _estado.Cuerpo = ServicioNtsAccess.Formatear(ServicioNtsAccess.Plantilla(envio))
            db.GuardarNts(_estado)
        End If
        Text &= " - Viaje #" & envio.IdEnvio
        CargarEstado()
    End Sub

    Private Sub CargarEstado()
        ' An editable body is shown as stored, keeping the user's own layout; a locked body is
        ' reformatted for reading.
        txtJson.Text = If(_estado.Editable, _estado.Cuerpo, MostrarJson(_estado.Cuerpo))
        txtRespuesta.Text = MostrarJson(_estado.Respuesta)
        txtJson.ReadOnly = Not _estado.Editable
        btnImportar.Enabled = _estado.Editable
        btnGuardar.Enabled = _estado.Editable
        ' Replacement is offered only for a confirmed document: it has an id, is not awaiting a
        ' result and is not already being edited.
        btnSustituir.Enabled = _estado.DocId <> "" AndAlso Not _estado.Pendiente AndAlso Not _estado.Editable
        btnPdf.Enabled = _estado.UrlDocumento <> ""
        btnEnviar.Text = If(_estado.Pendiente, "Reintentar envio", If(_estado.Editable, "Enviar NTS", "Repetir envio"))
        lblDocumento.Text = "POST " & _api.NtsUrl & Environment.NewLine &
            If(_estado.DocId = "", "Alta nueva", "Documento: " & _estado.Numero & " | " & _estado.DocId)
        lblEstado.Text = If(_estado.Pendiente, "Resultado pendiente. Se conserva el JSON y la clave de reintento.",
            If(_estado.Editable, "Borrador NTS en Access. No enviado.", "Documento confirmado. Notificaciones: NO_CONFIGURADO."))
    End Sub

    ''' <summary>
    ''' Any formatting error, such as text that is not valid JSON, falls back to the raw text, so
    ''' showing a state never throws.
    ''' </summary>
    Private Shared Function MostrarJson(json As String) As String
        Try
            Return ServicioNtsAccess.Formatear(json)
        Catch
            Return json
        End Try
    End Function

    Private Sub Ejecutar(accion As Action)
        Try
            Cursor = Cursors.WaitCursor
            accion()
        Catch ex As Exception
            ' The action may have changed the stored state before failing, so the in-memory copy
            ' is discarded and reread.
            _estado = _db.ObtenerNts(_estado.IdEnvio)
            ' The form is refreshed only when not editable; refreshing an editable draft would
            ' overwrite the user's unsaved editor text with the stored body.
            If Not _estado.Editable Then CargarEstado()
            MessageBox.Show(Me, ex.Message, "FORMATO NTS alternativo", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub GuardarBorrador()
        If Not _estado.Editable Then Return
        ' Called for its check: if it throws, the body is left unchanged and nothing is written.
        ServicioNtsAccess.LeerDocumento(txtJson.Text)
        Dim anterior = _estado.Cuerpo
        _estado.Cuerpo = txtJson.Text
        Try
            _db.GuardarNts(_estado)
        Catch
            ' A failed write keeps the stored body, so the next close still asks about the edits.
            _estado.Cuerpo = anterior
            Throw
        End Try
        lblEstado.Text = "Borrador guardado en Access."
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        Ejecutar(AddressOf GuardarBorrador)
    End Sub

    Private Sub btnImportar_Click(sender As Object, e As EventArgs) Handles btnImportar.Click
        Using dialogo As New OpenFileDialog With {.Filter = "Documento JSON (*.json)|*.json", .CheckFileExists = True}
            If dialogo.ShowDialog(Me) <> DialogResult.OK Then Return
            Ejecutar(
                Sub()
                    ' The size is checked before reading: 2 * 1024 * 1024 = 2,097,152 bytes.
                    If New FileInfo(dialogo.FileName).Length > 2 * 1024 * 1024 Then
                        Throw New InvalidOperationException("Maximo 2 MB por documento.")
                    End If
                    Dim json As String = File.ReadAllText(dialogo.FileName, Encoding.UTF8)
                    ServicioNtsAccess.LeerDocumento(json)
                    ' The import fills only the editor; it differs from the stored body until
                    ' Guardar, so closing will ask.
                    txtJson.Text = ServicioNtsAccess.Formatear(json)
                    lblEstado.Text = "JSON importado. Cambios sin guardar."
                End Sub)
        End Using
    End Sub

    Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click
        Using dialogo As New SaveFileDialog With {.Filter = "Documento JSON (*.json)|*.json",
                                                  .FileName = "viaje-" & _estado.IdEnvio & "-nts.json"}
            If dialogo.ShowDialog(Me) = DialogResult.OK Then
                ' The editor text is exported as shown, saved or not, in UTF-8 without a byte
                ' order mark.
                Ejecutar(Sub() File.WriteAllText(dialogo.FileName, txtJson.Text, New UTF8Encoding(False)))
            End If
        End Using
    End Sub

    Private Sub btnEnviar_Click(sender As Object, e As EventArgs) Handles btnEnviar.Click
        ' An id on an editable document means a replacement is being prepared, so the warning
        ' differs.
        Dim mensaje As String = If(_estado.DocId <> "" AndAlso _estado.Editable,
            "Se sustituira el documento vigente y cambiara su URL.",
            "Se enviara el documento al servidor configurado.")
        If MessageBox.Show(Me, mensaje & Environment.NewLine &
            "Sin fechaTransporte, NTS utiliza la fecha de hoy. No envia notificaciones automaticas." &
            Environment.NewLine & "¿Continuar?", "Enviar NTS", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Ejecutar(Sub()
                     ' An editable document sends the editor text; otherwise the stored body is
                     ' resent for a retry or repeat.
                     Dim resultado As RespuestaNts = _servicio.Enviar(_estado, If(_estado.Editable, txtJson.Text, _estado.Cuerpo))
                     CargarEstado()
                     tabs.SelectedIndex = 1
                     lblEstado.Text = "HTTP " & resultado.Http & " | " & resultado.Mensaje.Replace(Environment.NewLine, " | ")
                     If Not resultado.Ok Then MessageBox.Show(Me, If(resultado.Mensaje = "", "Respuesta inesperada; conserve la operacion y reintente.", resultado.Mensaje), "Respuesta NTS", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                 End Sub)
    End Sub

    Private Sub btnSustituir_Click(sender As Object, e As EventArgs) Handles btnSustituir.Click
        Ejecutar(Sub()
                     _servicio.PrepararSustitucion(_estado)
                     ' The prepared body is formatted and saved before refreshing, so the editor
                     ' and the stored body start out equal.
                     _estado.Cuerpo = ServicioNtsAccess.Formatear(_estado.Cuerpo)
                     _db.GuardarNts(_estado)
                     CargarEstado()
                     tabs.SelectedIndex = 0
                 End Sub)
    End Sub

    Private Sub btnPdf_Click(sender As Object, e As EventArgs) Handles btnPdf.Click
        Ejecutar(Sub() Process.Start(_estado.UrlDocumento))
    End Sub

    Private Sub btnGuia_Click(sender As Object, e As EventArgs) Handles btnGuia.Click
        Process.Start("https://erp.example/api-nts.html")
    End Sub

    Private Sub AlCerrar(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' No prompt is shown for locked documents or when the editor still matches the stored
        ' body.
        If Not _estado.Editable OrElse txtJson.Text = _estado.Cuerpo Then Return
        Select Case MessageBox.Show(Me, "¿Guardar los cambios del JSON en Access?", "Borrador NTS", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            Case DialogResult.Cancel : e.Cancel = True
            Case DialogResult.Yes
                Try
                    GuardarBorrador()
                Catch ex As Exception
                    MessageBox.Show(Me, ex.Message)
                    ' A failed save cancels the close so the edits stay on screen; GuardarBorrador
                    ' has already restored the previous body.
                    e.Cancel = True
                End Try
        End Select
    End Sub
End Class
