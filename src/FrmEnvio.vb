' Edits one shipment in a dialog: the constructors copy its fields into text boxes and two grids,
' and the save button writes them back once validation passes. The route is an ordered BindingList
' of legs bound to the upper grid. The lower grid is rebound to the goods list of whichever leg is
' current, so goods edits go straight into that leg. The _cargando flag keeps the leg grid's event
' handlers quiet while bindings are rebuilt. On save, legs are renumbered and trimmed, copied back
' with a flattened goods list, and DialogResult is set to OK; the caller then reads the Envio
' property.
Imports System.ComponentModel

Public Class FrmEnvio

    ''' <summary>
    ''' The shipment being edited. It is never replaced, so saving changes the caller's own instance
    ''' in place.
    ''' </summary>
    Private ReadOnly _env As Envio
    ''' <summary>
    ''' Legs in screen order. Position in this list, not Orden, decides the order until
    ''' ActualizarOrdenes or save renumbers them.
    ''' </summary>
    Private _tramos As BindingList(Of EnvioTramo)
    ''' <summary>
    ''' Wrapper over the current leg's Lineas. It is Nothing when no leg is current, and that turns
    ''' the add and delete goods buttons into no-ops.
    ''' </summary>
    Private _lineas As BindingList(Of EnvioLinea)
    ''' <summary>
    ''' True while bindings are rebuilt, so the SelectionChanged and CellValueChanged handlers of
    ''' dgvTramos do nothing.
    ''' </summary>
    Private _cargando As Boolean

    Public Sub New()
        InitializeComponent()
        _env = New Envio()
        CargarEnPantalla()
    End Sub

    Public Sub New(env As Envio)
        InitializeComponent()
        _env = env
        CargarEnPantalla()
    End Sub

    Public ReadOnly Property Envio As Envio
        Get
            Return _env
        End Get
    End Property

    Private Sub CargarEnPantalla()
        _cargando = True

        ' Id 0 is treated as not yet saved; for example, id 42 gives the title "Editar viaje #42".
        Me.Text = If(_env.IdEnvio = 0, "Nuevo viaje", "Editar viaje #" & _env.IdEnvio)

        txtCargadorNombre.Text = _env.CargadorNombre
        txtCargadorNif.Text = _env.CargadorNif
        txtCargadorDomicilio.Text = _env.CargadorDomicilio
        txtTransNombre.Text = _env.TransportistaNombre
        txtTransNif.Text = _env.TransportistaNif
        txtTractora.Text = _env.MatriculaTractora
        txtRemolque.Text = _env.MatriculaRemolque
        txtObservaciones.Text = _env.Observaciones
        txtNumAlbaran.Text = _env.NumAlbaran

        ' Only "carga", in any letter case, selects index 1; any other value, including Nothing,
        ' selects 0, which save writes back as "operativo".
        cboModoEdicion.SelectedIndex =
            If(String.Equals(_env.ModoEdicionTransportista, "carga", StringComparison.OrdinalIgnoreCase), 1, 0)

        chkConFecha.Checked = _env.FechaTransporte.HasValue
        ' The picker always needs a value, so today's date is shown when there is none. It is
        ' discarded on save unless the checkbox is ticked.
        dtpFecha.Value = If(_env.FechaTransporte.HasValue, _env.FechaTransporte.Value, Date.Today)
        ActualizarEstadoFecha()

        ' Tramos: si el envío ya tiene tramos se cargan tal cual; si no (envío
        ' recién migrado o antiguo), se crea un primer tramo con el origen/destino
        ' principales y las mercancías existentes.
        Dim lista As New List(Of EnvioTramo)
        If _env.Tramos.Count > 0 Then
            lista.AddRange(_env.Tramos)
        Else
            Dim tramoInicial As New EnvioTramo With {.Origen = _env.Origen, .Destino = _env.Destino}
            For Each l In _env.Lineas
                tramoInicial.Lineas.Add(l)
            Next
            lista.Add(tramoInicial)
        End If
        If lista.Count = 0 Then lista.Add(New EnvioTramo())

        ' Only the list is new: adding, removing or moving legs leaves _env.Tramos untouched until
        ' save. The EnvioTramo objects are shared with the shipment, though, so edits to their
        ' cells change those objects directly.
        _tramos = New BindingList(Of EnvioTramo)(lista)
        dgvTramos.AutoGenerateColumns = False
        dgvTramos.DataSource = _tramos

        ' Cleared before row 0 is selected; the explicit call below still rebinds the goods grid
        ' if no selection event fires.
        _cargando = False

        If dgvTramos.Rows.Count > 0 Then
            dgvTramos.Rows(0).Selected = True
        End If
        MostrarLineasSeleccionadas()
        ActualizarResumenRuta()
    End Sub

    Private Sub chkConFecha_CheckedChanged(sender As Object, e As EventArgs) _
        Handles chkConFecha.CheckedChanged
        ActualizarEstadoFecha()
    End Sub

    Private Sub ActualizarEstadoFecha()
        dtpFecha.Enabled = chkConFecha.Checked
        lblAvisoFecha.Text = If(chkConFecha.Checked,
                                "Con fecha: ALDATOR validará todos los tramos y generará el PDF.",
                                "Sin fecha: viaje futuro (borrador), sin PDF hasta ponerle fecha.")
    End Sub

    Private Function TramoSeleccionado() As EnvioTramo
        If dgvTramos.CurrentRow Is Nothing Then Return Nothing
        ' Returns Nothing when there is no current row or when the current row is not bound to a
        ' leg.
        Return TryCast(dgvTramos.CurrentRow.DataBoundItem, EnvioTramo)
    End Function

    Private Sub dgvTramos_SelectionChanged(sender As Object, e As EventArgs) _
        Handles dgvTramos.SelectionChanged
        ' Mono vacía la selección al cerrar (Dispose): la rejilla de mercancías ya no se vuelve a enlazar.
        If _cargando OrElse Disposing Then Exit Sub
        MostrarLineasSeleccionadas()
    End Sub

    Private Sub MostrarLineasSeleccionadas()
        _cargando = True
        Dim tramo = TramoSeleccionado()
        If tramo Is Nothing Then
            _lineas = Nothing
            dgvLineas.DataSource = Nothing
            lblLineas.Text = "Mercancías del tramo"
        Else
            _lineas = New BindingList(Of EnvioLinea)(tramo.Lineas)
            dgvLineas.AutoGenerateColumns = False
            dgvLineas.DataSource = _lineas
            ' Row indexes start at zero, so the first leg is labelled 1; Math.Max keeps a negative
            ' index from producing 0.
            Dim num As Integer = Math.Max(1, dgvTramos.CurrentRow.Index + 1)
            lblLineas.Text = "Mercancías del tramo " & num
        End If
        _cargando = False
    End Sub

    Private Sub btnAddTramo_Click(sender As Object, e As EventArgs) Handles btnAddTramo.Click
        ' Commits a cell still being typed, so the previous leg's Destino includes it before it is
        ' copied.
        dgvTramos.EndEdit()
        Dim anterior = TramoSeleccionado()
        Dim tramo As New EnvioTramo()
        ' El origen del nuevo tramo arranca como el destino del anterior.
        If anterior IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(anterior.Destino) Then
            tramo.Origen = anterior.Destino
        End If
        ' Orden is not set here; ActualizarOrdenes or save assigns it later.
        _tramos.Add(tramo)
        dgvTramos.ClearSelection()
        dgvTramos.Rows(dgvTramos.Rows.Count - 1).Selected = True
        ' Making the new row current fires SelectionChanged, which switches the goods grid to the
        ' new leg's empty list.
        dgvTramos.CurrentCell = dgvTramos.Rows(dgvTramos.Rows.Count - 1).Cells(colTramoOrigen.Index)
        ActualizarResumenRuta()
    End Sub

    Private Sub btnDelTramo_Click(sender As Object, e As EventArgs) Handles btnDelTramo.Click
        Dim tramo = TramoSeleccionado()
        If tramo Is Nothing Then Exit Sub
        ' At least one leg must always remain; save relies on this when it reads Tramos(0).
        If _tramos.Count = 1 Then
            MessageBox.Show("El viaje debe conservar al menos un tramo.", "Tramos",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        _tramos.Remove(tramo)
        ' Renumbers after removal; for example, deleting leg 2 of 3 gives the old third leg Orden
        ' 2.
        ActualizarOrdenes()
    End Sub

    Private Sub btnSubirTramo_Click(sender As Object, e As EventArgs) Handles btnSubirTramo.Click
        MoverTramo(-1)
    End Sub

    Private Sub btnBajarTramo_Click(sender As Object, e As EventArgs) Handles btnBajarTramo.Click
        MoverTramo(1)
    End Sub

    Private Sub MoverTramo(delta As Integer)
        Dim tramo = TramoSeleccionado()
        If tramo Is Nothing Then Exit Sub
        Dim i = _tramos.IndexOf(tramo)
        Dim j = i + delta
        ' Example: with three legs, moving index 2 up gives j = 1. Moving the first leg up or the
        ' last leg down falls outside the range and exits.
        If j < 0 OrElse j >= _tramos.Count Then Exit Sub
        ' Events are off between the remove and the insert, so the grid never sees the
        ' intermediate list. ResetBindings then refreshes it once.
        _tramos.RaiseListChangedEvents = False
        _tramos.RemoveAt(i)
        _tramos.Insert(j, tramo)
        _tramos.RaiseListChangedEvents = True
        _tramos.ResetBindings()
        dgvTramos.ClearSelection()
        dgvTramos.Rows(j).Selected = True
        ' Reselects the leg at its new position so it stays current and its goods stay shown.
        dgvTramos.CurrentCell = dgvTramos.Rows(j).Cells(colTramoOrigen.Index)
        ActualizarOrdenes()
    End Sub

    ' Mantiene el campo Orden sincronizado con la posición actual del tramo.
    Private Sub ActualizarOrdenes()
        For i = 0 To _tramos.Count - 1
            _tramos(i).Orden = i + 1
        Next
        ' Orden is written to the objects rather than through the list, so the grid is repainted
        ' explicitly.
        dgvTramos.Refresh()
        ActualizarResumenRuta()
    End Sub

    Private Sub dgvTramos_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) _
        Handles dgvTramos.CellValueChanged
        If _cargando Then Exit Sub
        ActualizarResumenRuta()
    End Sub

    Private Sub ActualizarResumenRuta()
        If _tramos Is Nothing OrElse _tramos.Count = 0 Then
            lblResumenRuta.Text = "Sin recorrido"
            Exit Sub
        End If
        ' The summary uses only the first leg's origin and the last leg's destination; for two
        ' legs it reads, for example, "2 tramos: A → C", with blanks shown as pending.
        Dim origen As String = (If(_tramos(0).Origen, "")).Trim()
        Dim destino As String = (If(_tramos(_tramos.Count - 1).Destino, "")).Trim()
        lblResumenRuta.Text = _tramos.Count & (If(_tramos.Count = 1, " tramo: ", " tramos: ")) &
                              (If(origen = "", "origen pendiente", origen)) & " → " &
                              (If(destino = "", "destino pendiente", destino))
    End Sub

    Private Sub btnAddLinea_Click(sender As Object, e As EventArgs) Handles btnAddLinea.Click
        If _lineas Is Nothing Then Exit Sub
        ' Adding through the wrapper puts the new goods line into the current leg's own Lineas.
        _lineas.Add(New EnvioLinea())
        If dgvLineas.Rows.Count > 0 Then
            dgvLineas.CurrentCell = dgvLineas.Rows(dgvLineas.Rows.Count - 1).Cells(colDesc.Index)
        End If
    End Sub

    Private Sub btnDelLinea_Click(sender As Object, e As EventArgs) Handles btnDelLinea.Click
        ' The grid's placeholder new row has no bound item, so it is skipped.
        If _lineas Is Nothing OrElse dgvLineas.CurrentRow Is Nothing OrElse dgvLineas.CurrentRow.IsNewRow Then Exit Sub
        Dim linea = TryCast(dgvLineas.CurrentRow.DataBoundItem, EnvioLinea)
        If linea IsNot Nothing Then
            _lineas.Remove(linea)
        End If
    End Sub

    ' Si el usuario teclea algo que no es número en cantidad o peso.
    Private Sub dgvLineas_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) _
        Handles dgvLineas.DataError
        ' Swallows the conversion error so a non-numeric entry shows a message instead of
        ' throwing.
        e.ThrowException = False
        MessageBox.Show("Cantidad y peso deben ser números válidos.", "Mercancía",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' Validate and EndEdit commit any pending text box or cell edit before values are read.
        Me.Validate()
        dgvTramos.EndEdit()
        dgvLineas.EndEdit()

        ' The shipper's name is the only field required whether or not the trip has a date.
        If String.IsNullOrWhiteSpace(txtCargadorNombre.Text) Then
            MessageBox.Show("Indica al menos el nombre del cargador.", "Viaje",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtCargadorNombre.Focus()
            Exit Sub
        End If

        ' Limpia mercancías completamente vacías que hayan podido quedar.
        LimpiarLineasVacias()

        ' Trips without a date skip the per-leg checks entirely and are saved as drafts.
        If chkConFecha.Checked AndAlso Not ValidarTramosConFecha() Then Exit Sub

        _env.CargadorNombre = txtCargadorNombre.Text.Trim()
        _env.CargadorNif = txtCargadorNif.Text.Trim()
        _env.CargadorDomicilio = txtCargadorDomicilio.Text.Trim()
        _env.TransportistaNombre = txtTransNombre.Text.Trim()
        _env.TransportistaNif = txtTransNif.Text.Trim()
        _env.MatriculaTractora = txtTractora.Text.Trim()
        _env.MatriculaRemolque = txtRemolque.Text.Trim()
        _env.Observaciones = txtObservaciones.Text.Trim()
        _env.NumAlbaran = txtNumAlbaran.Text.Trim()
        _env.ModoEdicionTransportista = If(cboModoEdicion.SelectedIndex = 1, "carga", "operativo")
        ' Keeps only the date part; the time is dropped.
        _env.FechaTransporte = If(chkConFecha.Checked, CType(dtpFecha.Value.Date, Date?), Nothing)

        ' Reconstruye el recorrido a partir de los tramos de la pantalla: viaje
        ' origen/destino principal (primer tramo conocido y último), lista de
        ' tramos ordenada y mercancías aplanadas para la tabla principal.
        _env.Tramos.Clear()
        _env.Lineas.Clear()
        For i = 0 To _tramos.Count - 1
            Dim tr = _tramos(i)
            ' Orden is recomputed from screen position, and Nothing fields become empty strings
            ' before they are stored.
            tr.Orden = i + 1
            tr.Origen = (If(tr.Origen, "")).Trim()
            tr.Destino = (If(tr.Destino, "")).Trim()
            tr.Referencia = (If(tr.Referencia, "")).Trim()
            tr.Observaciones = (If(tr.Observaciones, "")).Trim()
            _env.Tramos.Add(tr)
            For Each l In tr.Lineas
                ' Goods are flattened in leg order and, within each leg, in row order.
                _env.Lineas.Add(l)
            Next
        Next
        ' The main origin is the first leg's origin and the main destination is the last leg's
        ' destination, even when either is empty.
        _env.Origen = _env.Tramos(0).Origen
        _env.Destino = _env.Tramos(_env.Tramos.Count - 1).Destino

        ' Setting DialogResult closes the modal form; every early exit above leaves it open for
        ' correction.
        Me.DialogResult = DialogResult.OK
    End Sub

    ' Elimina mercancías con todos los campos vacíos (descripción, cantidad,
    ' unidad y peso) para no arrastrar filas fantasma.
    Private Sub LimpiarLineasVacias()
        For Each t In _tramos
            ' Walks backwards so that RemoveAt does not shift rows not yet visited.
            For i = t.Lineas.Count - 1 To 0 Step -1
                Dim l = t.Lineas(i)
                If String.IsNullOrWhiteSpace(l.Descripcion) AndAlso
                   Not l.Cantidad.HasValue AndAlso
                   String.IsNullOrWhiteSpace(l.Unidad) AndAlso
                   Not l.PesoKg.HasValue Then
                    t.Lineas.RemoveAt(i)
                End If
            Next
        Next
    End Sub

    ' Cuando el viaje se registra con fecha ALDATOR valida cada tramo por separado:
    ' necesita un origen, un destino y al menos una mercancía con datos completos
    ' (naturaleza + cantidad y unidad, o peso).
    Private Function ValidarTramosConFecha() As Boolean
        For i = 0 To _tramos.Count - 1
            Dim tramo = _tramos(i)
            ' Stops at the first failing leg and makes it current, which also shows its goods.
            If String.IsNullOrWhiteSpace(tramo.Origen) OrElse String.IsNullOrWhiteSpace(tramo.Destino) Then
                MessageBox.Show("Indica el origen y el destino del tramo " & (i + 1) & ".",
                                "Tramos", MessageBoxButtons.OK, MessageBoxIcon.Information)
                SeleccionarTramo(i)
                Return False
            End If

            If tramo.Lineas.Count = 0 Then
                MessageBox.Show("Añade al menos una mercancía al tramo " & (i + 1) & ".",
                                "Tramos", MessageBoxButtons.OK, MessageBoxIcon.Information)
                SeleccionarTramo(i)
                Return False
            End If

            For Each linea In tramo.Lineas
                Dim naturalezaOk = Not String.IsNullOrWhiteSpace(linea.Descripcion)
                ' Example: a line with PesoKg 1200 passes on weight alone. A line with Cantidad 10
                ' but no Unidad and no weight fails.
                Dim medidaOk = linea.PesoKg.HasValue OrElse
                               (linea.Cantidad.HasValue AndAlso Not String.IsNullOrWhiteSpace(linea.Unidad))
                If naturalezaOk AndAlso medidaOk Then Continue For

                MessageBox.Show("Completa la descripción y el peso o cantidad/unidad de todas las mercancías del tramo " & (i + 1) & ".",
                                "Tramos", MessageBoxButtons.OK, MessageBoxIcon.Information)
                SeleccionarTramo(i)
                Return False
            Next
        Next

        Return True
    End Function

    Private Sub SeleccionarTramo(indice As Integer)
        dgvTramos.ClearSelection()
        ' The index must be a valid row; callers pass the loop index over _tramos, which matches
        ' the bound rows.
        dgvTramos.Rows(indice).Selected = True
        dgvTramos.CurrentCell = dgvTramos.Rows(indice).Cells(colTramoOrigen.Index)
    End Sub
End Class
