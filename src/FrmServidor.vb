''' <summary>
''' Listado de los DeCAs existentes en el servidor, con filtro de fechas.
''' Sin extremos de rango marcados no se envía filtro de fecha; con 'Desde'/'Hasta'
''' el filtro se pasa al servidor al refrescar.
''' </summary>
Public Class FrmServidor

    Private ReadOnly _api As AldatorApiClient
    Private _items As New List(Of AldatorItem)()
    Private _actualizandoFiltros As Boolean

    ' Diseñador de WinForms
    Public Sub New()
        InitializeComponent()
        InicializarFiltros()
        _api = Nothing
    End Sub

    Public Sub New(api As AldatorApiClient)
        InitializeComponent()
        InicializarFiltros()
        _api = api
    End Sub

    Private Sub InicializarFiltros()
        ' Campos de fecha disponibles: Creación, Modificación, Registro y Transporte.
        If cboFechaCampo.Items.Count = 0 Then
            cboFechaCampo.Items.AddRange(New Object() {"Creacion", "Modificacion", "Registro", "Transporte"})
        End If
        cboFechaCampo.SelectedIndex = 0
        ' Rango inicial de los últimos 30 días, pero desmarcado: sin extremos
        ' marcados no se filtra por fecha.
        dtpDesde.Value = Date.Today.AddDays(-30)
        dtpHasta.Value = Date.Today
        dtpDesde.Checked = False
        dtpHasta.Checked = False
        ActualizarEstadoFiltros()
    End Sub

    Private Function FechaCampoSeleccionado() As String
        Select Case cboFechaCampo.SelectedIndex
            Case 1 : Return "modificacion"
            Case 2 : Return "registro"
            Case 3 : Return "transporte"
            ' Also covers SelectedIndex = -1, when nothing is selected.
            Case Else : Return "creacion" ' 0 o índice cualquiera
        End Select
    End Function

    Private Sub ActualizarEstadoFiltros()
        ' Mantiene los dos filtros mutuamente excluyentes:
        ' - "Solo no planificados" y "Filtrar por Transporte" no pueden estar activos a la vez.
        ' - Con "Filtrar por Transporte" activo, "Solo no planificados" se fuerza a false
        '   (un AldaTor no planificado no tiene fecha de transporte, así que nunca casaría).
        ' - Con "Solo no planificados" activo, "Filtrar por Transporte" se fuerza a Creación.
        If _actualizandoFiltros Then Return
        Try
            ' Setting Checked or SelectedIndex below re-raises the change handlers; the flag makes
            ' them return at once, so they cannot re-enter this method recursively. The Finally
            ' resets it even if a setter throws.
            _actualizandoFiltros = True
            Dim filtraTransporte As Boolean = (FechaCampoSeleccionado() = "transporte")
            If filtraTransporte Then
                chkSoloNoPlanificados.Checked = False
                chkSoloNoPlanificados.Enabled = False
            Else
                chkSoloNoPlanificados.Enabled = True
            End If
            If chkSoloNoPlanificados.Checked Then
                If filtraTransporte Then
                    cboFechaCampo.SelectedIndex = 0 ' los no planificados filtran por Creación
                End If
            End If
        Finally
            _actualizandoFiltros = False
        End Try
    End Sub

    Private Sub cboFechaCampo_SelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles cboFechaCampo.SelectedIndexChanged
        If _actualizandoFiltros Then Return
        ' El usuario ha cambiado el campo de fecha: respetamos su elección, salvo que
        ' colisione con "Solo no planificados" (mutuamente excluyentes).
        If chkSoloNoPlanificados.Checked AndAlso FechaCampoSeleccionado() = "transporte" Then
            ' Setting the index raises SelectedIndexChanged again with the flag off, and that
            ' nested call runs ActualizarEstadoFiltros, so returning here avoids running it twice.
            cboFechaCampo.SelectedIndex = 0
            Return
        End If
        ActualizarEstadoFiltros()
    End Sub

    Private Sub chkSoloNoPlanificados_CheckedChanged(sender As Object, e As EventArgs) _
        Handles chkSoloNoPlanificados.CheckedChanged
        If _actualizandoFiltros Then Return
        If chkSoloNoPlanificados.Checked AndAlso FechaCampoSeleccionado() = "transporte" Then
            ' This assignment re-enters cboFechaCampo_SelectedIndexChanged, which also calls
            ' ActualizarEstadoFiltros before the call below runs.
            cboFechaCampo.SelectedIndex = 0
        End If
        ActualizarEstadoFiltros()
    End Sub

    Private Sub FrmServidor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Me.DesignMode Then Return
        ' Built with the parameterless constructor, the form has no client, so nothing is loaded.
        If _api Is Nothing Then Return
        Refrescar()
    End Sub

    Private Sub Refrescar()
        If _api Is Nothing Then Return

        ' .Date drops the time of day, so the range compares whole days. An unchecked picker gives
        ' Nothing, leaving that end open.
        Dim desde As Date? = If(dtpDesde.Checked, dtpDesde.Value.Date, CType(Nothing, Date?))
        Dim hasta As Date? = If(dtpHasta.Checked, dtpHasta.Value.Date, CType(Nothing, Date?))
        ' Checked before any server call, so an inverted range never reaches the API and the grid
        ' keeps its previous rows.
        If desde.HasValue AndAlso hasta.HasValue AndAlso desde.Value > hasta.Value Then
            MessageBox.Show("La fecha desde no puede ser posterior a la fecha hasta.",
                            "Filtro", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Try
            Me.Cursor = Cursors.WaitCursor
            ' Campo de fecha del filtro: solo aplica cuando hay algún extremo del
            ' rango definido.
            Dim campoFecha As String = If(desde.HasValue OrElse hasta.HasValue, FechaCampoSeleccionado(), Nothing)
            ' Only the first 200 items are requested, at offset 0. When the server holds more,
            ' lblTotal shows both figures, for example "Total en el servidor: 350 · mostrados:
            ' 200".
            Dim r = _api.Listar(200, 0, campoFecha, desde, hasta, chkSoloNoPlanificados.Checked)
            If Not r.Ok Then
                MessageBox.Show("ALDATOR devolvió error:" & vbCrLf & (If(r.Error, "(sin mensaje)")),
                                "DeCAs en servidor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            ' The list and grid are replaced only after a successful reply. On an error or
            ' exception the previous rows stay visible.
            _items = r.Items
            dgv.Rows.Clear()
            For Each it In r.Items
                ' Estados del AldaTor (solo informativos en el listado): Anulado /
                ' Terminado / Albaranado.
                Dim ruta As String = (If(it.NumeroEnvios > 1, "[" & it.NumeroEnvios & " tramos] ", "")) & it.Origen & " → " & it.Destino
                Dim estado As String = DescribirEstado(it)
                Dim fila As Integer = dgv.Rows.Add(
                    it.IdAldator,
                    it.FechaCreacion,
                    it.FechaModificacion,
                    it.FechaRegistro,
                    If(String.IsNullOrEmpty(it.FechaTransporte), "(futuro)", it.FechaTransporte),
                    it.CargadorNombre,
                    ruta,
                    it.Mercancia,
                    If(it.NumVersion.HasValue, "v" & it.NumVersion.Value.ToString(), ""),
                    estado,
                    it.OrigenRegistro,
                    it.IdExterno,
                    it.Url
                )
                ' ItemSeleccionado reads the AldatorItem back from this Tag, so every row must carry
                ' one.
                dgv.Rows(fila).Tag = it
            Next
            lblTotal.Text = "Total en el servidor: " & r.Total & "   ·   mostrados: " & r.Items.Count & "   (doble clic = ver detalle y líneas)"
        Catch ex As Exception
            MessageBox.Show("Error de comunicación con ALDATOR:" & vbCrLf & ex.Message,
                            "DeCAs en servidor", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ' Etiqueta corta con los estados activos del AldaTor, para mostrar como columna.
    ' Varios pueden coexistir (por ejemplo un AldaTor Anulado y Terminado a la vez).
    Private Shared Function DescribirEstado(it As AldatorItem) As String
        Dim s As String = ""
        If it.Anulado Then s &= "ANULADO "
        If it.Terminado Then s &= "TERMINADO "
        If it.Albaranado Then s &= "ALBARANADO "
        ' Anulado plus Terminado gives "ANULADO TERMINADO". With no flags set the cell shows "—"
        ' instead of staying empty.
        Return If(s = "", "—", s.Trim())
    End Function

    Private Sub btnRefrescar_Click(sender As Object, e As EventArgs) Handles btnRefrescar.Click
        Refrescar()
    End Sub

    Private Sub btnAbrir_Click(sender As Object, e As EventArgs) Handles btnAbrir.Click
        Dim it = ItemSeleccionado()
        If it Is Nothing Then Return
        ' Sin versión no hay PDF que abrir.
        If Not it.NumVersion.HasValue Then
            MessageBox.Show("El AldaTor #" & it.IdAldator & " no tiene fecha de viaje asignada (es un borrador / viaje futuro)," & vbCrLf &
                            "así que todavía NO tiene PDF. Se generará cuando se le asigne una fecha de viaje.",
                            "Sin PDF", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        If Not String.IsNullOrEmpty(it.Url) Then
            Dim destino As System.Uri = Nothing
            ' Only absolute http or https addresses are launched. Any other value is ignored
            ' without a message.
            If System.Uri.TryCreate(it.Url, System.UriKind.Absolute, destino) AndAlso
               (destino.Scheme = System.Uri.UriSchemeHttp OrElse destino.Scheme = System.Uri.UriSchemeHttps) Then
                System.Diagnostics.Process.Start(destino.AbsoluteUri)
            End If
        End If
    End Sub

    Private Sub btnVersiones_Click(sender As Object, e As EventArgs) Handles btnVersiones.Click
        Dim it = ItemSeleccionado()
        If it Is Nothing Then Return
        Using f As New FrmVersiones(_api, it.IdAldator)
            f.ShowDialog(Me)
        End Using
    End Sub

    Private Sub btnDetalle_Click(sender As Object, e As EventArgs) Handles btnDetalle.Click, dgv.DoubleClick
        Dim it = ItemSeleccionado()
        If it Is Nothing Then Return
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim c = _api.Consultar(it.IdAldator)
            If Not c.Ok Then
                MessageBox.Show("No se pudo consultar el detalle:" & vbCrLf & (If(c.Error, "(sin mensaje)")),
                                "Detalle", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            Using f As New FrmDetalle(_api, it, c)
                ' 'Cambiado' indica que el AldaTor se modificó en el servidor: se refresca el listado.
                f.ShowDialog(Me)
                ' Reloads the grid only when the detail dialog reports a change.
                If f.Cambiado Then Refrescar()
            End Using
        Catch ex As Exception
            MessageBox.Show("Error de comunicación con ALDATOR:" & vbCrLf & ex.Message,
                            "Detalle", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Function ItemSeleccionado() As AldatorItem
        If dgv.CurrentRow Is Nothing Then Return Nothing
        ' TryCast gives Nothing for a row whose Tag is not a AldatorItem, and the callers then do
        ' nothing.
        Return TryCast(dgv.CurrentRow.Tag, AldatorItem)
    End Function

End Class
