Public Class FrmDetalle

    Private ReadOnly _api As AldatorApiClient
    Private ReadOnly _item As AldatorItem
    Private _consulta As AldatorConsulta

    ' Se pone a True si, desde el detalle, se asigna la fecha de viaje, así lo ve el que llamó
    ' (el maestro) y actualiza la rejilla.
    Public Property Cambiado As Boolean

    ' Constructor vacío (no se usa en runtime), solo para que el Designer pueda instanciar el formulario.
    Public Sub New()
        InitializeComponent()
        ' Cargar is not called here, so the labels and grid keep their designer values.
        _api = Nothing
        _item = New AldatorItem()
        _consulta = New AldatorConsulta()
    End Sub

    ' Constructor real: recibe el cliente ALDATOR, el documento elegido y la consulta ya hecha
    ' (Consultar(id) trae datos maestro + tramos + mercancías de una tacada).
    Public Sub New(api As AldatorApiClient, item As AldatorItem, consulta As AldatorConsulta)
        InitializeComponent()
        _api = api
        _item = item
        _consulta = consulta
        Cargar()
    End Sub

    ' Pinta cabecera y rejilla detallada desde la consulta.
    Private Sub Cargar()
        Me.Text = "AldaTor #" & _item.IdAldator & " · detalle"
        lblCargador.Text = "Cargador: " & _item.CargadorNombre
        lblRuta.Text = "Ruta: " & _item.Origen & "  →  " & _item.Destino
        lblEnlace.Text = "Origen: " & If(_item.OrigenRegistro, "—") & "      Id externo: " & If(_item.IdExterno, "—")

        ' An empty or missing trip date marks a draft. Both branches set the same controls, so a
        ' reload after assigning the date hides the assign controls again.
        If String.IsNullOrEmpty(_consulta.FechaTransporte) Then
            ' SIN fecha = borrador: aviso en rojo muy visible + lo único que se puede hacer aquí
            ' desde cero es asignar una fecha (generar el PDF). El resto de cosas (corregir datos,
            ' re-emitir una versión) se hacen desde el Access.
            lblFecha.Text = "Fecha de viaje: SIN ASIGNAR"
            lblAviso.ForeColor = System.Drawing.Color.FromArgb(&HB0, 0, &H20)
            lblAviso.Text = "⚠  Este documento NO tiene fecha de viaje asignada." & Environment.NewLine &
                            "Es un borrador (viaje futuro): todavía no tiene PDF ni versión oficial." & Environment.NewLine &
                            "Asígnale una fecha aquí abajo para generar el PDF, o hazlo desde el Access."
            btnAbrir.Enabled = False
            lblPonFecha.Visible = True
            dtpFecha.Visible = True
            btnAsignarFecha.Visible = True
        Else
            ' With no version number the label reads "v-".
            Dim ver = If(_consulta.NumVersion.HasValue, _consulta.NumVersion.Value.ToString(), "-")
            lblFecha.Text = "Fecha de viaje: " & _consulta.FechaTransporte & "        Versión: v" & ver &
                             "        Estado: " & DescribirEstado()
            lblAviso.ForeColor = System.Drawing.Color.DimGray
            lblAviso.Text = "URL pública: " & _consulta.Url
            btnAbrir.Enabled = Not String.IsNullOrEmpty(_consulta.Url)
            lblPonFecha.Visible = False
            dtpFecha.Visible = False
            btnAsignarFecha.Visible = False
        End If

        ' Cargar runs again after a date is assigned, so the old rows must be cleared first or
        ' every line would appear twice.
        dgv.Rows.Clear()
        ' Una fila por línea de mercancía, con el tramo al que pertenece (art. 6 exige mercancía por tramo).
        For Each tr In _consulta.Tramos
            Dim rutaTr = tr.Origen & " → " & tr.Destino
            If tr.Lineas.Count = 0 Then
                ' Tramo de mero movimiento interno: se ve en la rejilla aunque no vaya mercancía concreta.
                dgv.Rows.Add(tr.Orden, rutaTr, "(sin mercancía)", "", "", "")
            Else
                For Each ln In tr.Lineas
                    dgv.Rows.Add(tr.Orden, rutaTr, ln.Descripcion,
                                 If(ln.Cantidad.HasValue, ln.Cantidad.Value.ToString(), ""),
                                 ln.Unidad,
                                 If(ln.PesoKg.HasValue, ln.PesoKg.Value.ToString() & " kg", ""))
                Next
            End If
        Next
        ' Both counts come from the query, not from the grid rows. A stage without goods adds a
        ' "(sin mercancía)" row that is not a goods line.
        lblLineas.Text = "Tramos (" & _consulta.NumeroEnvios & ") y mercancías (" & _consulta.Lineas.Count & "):"
    End Sub

    ' Construye un texto legible con el estado a partir de las flags de la consulta.
    Private Function DescribirEstado() As String
        Dim partes As String = ""
        If _consulta.Anulado Then partes &= "ANULADO "
        If _consulta.Terminado Then partes &= "TERMINADO "
        If _consulta.Albaranado Then partes &= "ALBARANADO "
        ' Flags are joined in a fixed order, e.g. Anulado and Terminado give "ANULADO TERMINADO".
        ' Trim drops the trailing space, and no flags give "vigente".
        Return If(partes = "", "vigente", partes.Trim())
    End Function

    Private Sub btnAbrir_Click(sender As Object, e As EventArgs) Handles btnAbrir.Click
        If Not String.IsNullOrEmpty(_consulta.Url) Then
            Process.Start(_consulta.Url)
        End If
    End Sub

    ' Borrador sin fecha de viaje: la asigna y genera el PDF (actualizarfechas = lo único que se
    ' puede hacer desde cero, porque solo ALDATOR genera el PDF). Tras esto el expediente ya es versión
    ' oficial, así que se refresca el detalle y el que llamó (el maestro) ve Cambiado=True para
    ' refrescar la rejilla del maestro.
    Private Sub btnAsignarFecha_Click(sender As Object, e As EventArgs) Handles btnAsignarFecha.Click
        ' With the designer constructor _api is Nothing, and the button then does nothing.
        If _api IsNot Nothing Then
            Try
                Cursor = Cursors.WaitCursor
                ' Only the day is sent. The picker's Value also carries a time of day, which .Date
                ' drops.
                Dim fecha As DateTime = dtpFecha.Value.Date
                Dim r = _api.ActualizarFecha(_item.IdAldator, fecha)
                If r.Ok Then
                    ' Cambiado is set before the re-query so the caller still refreshes its grid
                    ' if Consultar below throws after the date was already accepted.
                    Cambiado = True
                    ' Recargamos la consulta para reflejar versión y estado actualizados.
                    _consulta = _api.Consultar(_item.IdAldator)
                    Cargar()
                    MessageBox.Show("Fecha asignada y PDF generado" &
                                    If(r.NumVersion.HasValue, " (versión v" & r.NumVersion.Value.ToString() & ").", "."),
                                    "AldaTor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("ALDATOR no pudo generar el PDF:" & Environment.NewLine & Environment.NewLine & If(r.Error, "(sin mensaje)") &
                                    Environment.NewLine & Environment.NewLine &
                                    "Suele faltar algún dato obligatorio del art. 6 (cargador, origen, destino, o el peso/cantidad de alguna línea). Complétalo en el Access y reenvíalo.",
                                    "No se pudo asignar la fecha", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Catch ex As Exception
                MessageBox.Show("Error de comunicación con ALDATOR:" & Environment.NewLine & ex.Message,
                                "AldaTor", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' The cursor is restored on success, rejection or exception.
                Cursor = Cursors.Default
            End Try
        End If
    End Sub

End Class
