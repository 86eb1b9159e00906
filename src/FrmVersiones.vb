''' <summary>
''' Ventana que muestra el historial de versiones del PDF de un AldaTor.
''' La tabla la rellena consultando a ALDATOR (ConsultarVersiones) y permite
''' descargar una versión concreta (DescargarVersion) y abrirla en el gestor
''' de PDFs del sistema.
''' </summary>
Partial Public Class FrmVersiones

    Private ReadOnly _api As AldatorApiClient
    Private ReadOnly _idAldator As Integer

    Public Sub New(api As AldatorApiClient, idAldator As Integer)
        InitializeComponent()
        _api = api
        _idAldator = idAldator
        lblTitulo.Text = "Versiones del AldaTor nº " & idAldator.ToString()
    End Sub

    Private Sub FrmVersiones_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Skips the query when the form is in the designer or when no client was passed, so the
        ' grid stays empty.
        If DesignMode OrElse _api Is Nothing Then Return
        CargarVersiones()
    End Sub

    ''' <summary>Rellena la tabla con el historial devuelto por ALDATOR.</summary>
    Private Sub CargarVersiones()
        Try
            Cursor = Cursors.WaitCursor
            ' Open is disabled before the rows are cleared, so old rows can't be opened while
            ' reloading. Only a successful query with at least one row turns it back on. A failed
            ' or throwing query leaves it off.
            btnAbrir.Enabled = False
            dgvVersiones.Rows.Clear()

            Dim historial = _api.ConsultarVersiones(_idAldator)
            ' A failed reply leaves the grid cleared and shows a warning. The Finally block still
            ' restores the cursor after the Exit Sub.
            If Not historial.Ok Then
                MessageBox.Show("No se pudo consultar el historial:" _
                                & vbCrLf & (If(historial.Error, "(sin mensaje)")),
                                "Versiones del AldaTor", MessageBoxButtons.OK,
                                MessageBoxIcon.Warning)
                lblResumen.Text = "No se pudo cargar el historial."
                Exit Sub
            End If

            For Each v In historial.Versiones
                Dim fila = dgvVersiones.Rows.Add("v" & v.NumVersion.ToString(),
                                                 FormatearFecha(v.FechaCreacion),
                                                 FormatearTamano(v.TamanoBytes),
                                                 If(v.Actual, "Vigente", "Anterior"))
                Dim fr = dgvVersiones.Rows(fila)
                ' The row Tag holds the whole version record. VersionSeleccionada reads it back,
                ' and the open action needs it to know which version number to download.
                fr.Tag = v
                ' Resaltamos la versión vigente para identificarla de un vistazo.
                If v.Actual Then
                    fr.DefaultCellStyle.BackColor = Drawing.Color.Honeydew
                    fr.DefaultCellStyle.Font = New Drawing.Font(dgvVersiones.Font,
                                                                Drawing.FontStyle.Bold)
                End If
            Next

            ' For example, three versions with NumVersionActual = 3 give "3 versión(es)
            ' disponibles · vigente: v3". Without a value, the suffix is left out.
            lblResumen.Text = historial.Versiones.Count.ToString() _
                & " versión(es) disponibles" _
                & If(historial.NumVersionActual.HasValue,
                     " · vigente: v" & historial.NumVersionActual.Value.ToString(), "")
            btnAbrir.Enabled = historial.Versiones.Count > 0
        Catch ex As Exception
            lblResumen.Text = "Error al consultar el historial."
            MessageBox.Show("Error de comunicación con ALDATOR:" & vbCrLf & ex.Message,
                            "Versiones del AldaTor", MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btnRefrescar_Click(sender As Object, e As EventArgs) Handles btnRefrescar.Click
        CargarVersiones()
    End Sub

    Private Sub btnAbrir_Click(sender As Object, e As EventArgs) _
                              Handles btnAbrir.Click, dgvVersiones.DoubleClick
        Dim version = VersionSeleccionada()
        If version Is Nothing Then Return

        Try
            Cursor = Cursors.WaitCursor
            btnAbrir.Enabled = False
            Dim rutaPdf = _api.DescargarVersion(_idAldator, version.NumVersion)
            ' A missing downloaded file is turned into an exception, so it reaches the user
            ' through the same error dialog as any other failure.
            If Not IO.File.Exists(rutaPdf) Then
                Throw New IO.FileNotFoundException(
                    "No se encontró el PDF descargado.", rutaPdf)
            End If
            Process.Start(rutaPdf)
        Catch ex As Exception
            MessageBox.Show("No se pudo abrir la versión v" _
                            & version.NumVersion.ToString() & ":" & vbCrLf & ex.Message,
                            "Versiones del AldaTor", MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
        Finally
            ' The button is re-enabled based on the row count, not on success, so after a failed
            ' download the user can try again.
            btnAbrir.Enabled = dgvVersiones.Rows.Count > 0
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Function VersionSeleccionada() As AldatorVersionInfo
        If dgvVersiones.CurrentRow Is Nothing Then Return Nothing
        ' TryCast gives Nothing when a row has no version record in its Tag. Callers treat that
        ' the same as having no row selected.
        Return TryCast(dgvVersiones.CurrentRow.Tag, AldatorVersionInfo)
    End Function

    Private Shared Function FormatearFecha(valor As String) As String
        Dim fecha As DateTime
        ' TryParse follows the current culture. Text that cannot be parsed is shown exactly as
        ' received, and Nothing becomes an empty string.
        If DateTime.TryParse(valor, fecha) Then
            Return fecha.ToString("dd/MM/yyyy HH:mm")
        End If
        Return If(valor, "")
    End Function

    Private Shared Function FormatearTamano(bytes As Integer) As String
        ' For example, 1,572,864 bytes gives "1.50 MB". 1,500 bytes rounds up to "2 KB". Zero or
        ' negative sizes show "1 KB" because of the Math.Max floor.
        If bytes >= 1024 * 1024 Then
            Return (bytes / (1024.0 * 1024.0)).ToString("0.00") & " MB"
        End If
        Return Math.Max(1, CInt(Math.Ceiling(bytes / 1024.0))).ToString() & " KB"
    End Function

End Class
