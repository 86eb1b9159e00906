<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEnvio
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblCargadorNombre = New System.Windows.Forms.Label()
        Me.txtCargadorNombre = New System.Windows.Forms.TextBox()
        Me.lblCargadorNif = New System.Windows.Forms.Label()
        Me.txtCargadorNif = New System.Windows.Forms.TextBox()
        Me.lblCargadorDomicilio = New System.Windows.Forms.Label()
        Me.txtCargadorDomicilio = New System.Windows.Forms.TextBox()
        Me.lblTransNombre = New System.Windows.Forms.Label()
        Me.txtTransNombre = New System.Windows.Forms.TextBox()
        Me.lblTransNif = New System.Windows.Forms.Label()
        Me.txtTransNif = New System.Windows.Forms.TextBox()
        Me.lblFecha = New System.Windows.Forms.Label()
        Me.chkConFecha = New System.Windows.Forms.CheckBox()
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker()
        Me.lblAvisoFecha = New System.Windows.Forms.Label()
        Me.lblTractora = New System.Windows.Forms.Label()
        Me.txtTractora = New System.Windows.Forms.TextBox()
        Me.lblRemolque = New System.Windows.Forms.Label()
        Me.txtRemolque = New System.Windows.Forms.TextBox()
        Me.lblNumAlbaran = New System.Windows.Forms.Label()
        Me.txtNumAlbaran = New System.Windows.Forms.TextBox()
        Me.lblObservaciones = New System.Windows.Forms.Label()
        Me.txtObservaciones = New System.Windows.Forms.TextBox()
        Me.lblModoEdicion = New System.Windows.Forms.Label()
        Me.cboModoEdicion = New System.Windows.Forms.ComboBox()
        Me.lblResumenRuta = New System.Windows.Forms.Label()
        Me.lblTramos = New System.Windows.Forms.Label()
        Me.dgvTramos = New System.Windows.Forms.DataGridView()
        Me.colTramoOrigen = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTramoDestino = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTramoReferencia = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTramoObservaciones = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnAddTramo = New System.Windows.Forms.Button()
        Me.btnDelTramo = New System.Windows.Forms.Button()
        Me.btnSubirTramo = New System.Windows.Forms.Button()
        Me.btnBajarTramo = New System.Windows.Forms.Button()
        Me.lblLineas = New System.Windows.Forms.Label()
        Me.dgvLineas = New System.Windows.Forms.DataGridView()
        Me.colDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCant = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUni = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPeso = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnAddLinea = New System.Windows.Forms.Button()
        Me.btnDelLinea = New System.Windows.Forms.Button()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        CType(Me.dgvTramos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblCargadorNombre
        '
        Me.lblCargadorNombre.AutoSize = True
        Me.lblCargadorNombre.Location = New System.Drawing.Point(12, 15)
        Me.lblCargadorNombre.Text = "Cargador - nombre"
        '
        'txtCargadorNombre
        '
        Me.txtCargadorNombre.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCargadorNombre.Location = New System.Drawing.Point(150, 12)
        Me.txtCargadorNombre.Name = "txtCargadorNombre"
        Me.txtCargadorNombre.Size = New System.Drawing.Size(738, 20)
        '
        'lblCargadorNif
        '
        Me.lblCargadorNif.AutoSize = True
        Me.lblCargadorNif.Location = New System.Drawing.Point(12, 45)
        Me.lblCargadorNif.Text = "Cargador - NIF"
        '
        'txtCargadorNif
        '
        Me.txtCargadorNif.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCargadorNif.Location = New System.Drawing.Point(150, 42)
        Me.txtCargadorNif.Name = "txtCargadorNif"
        Me.txtCargadorNif.Size = New System.Drawing.Size(738, 20)
        '
        'lblCargadorDomicilio
        '
        Me.lblCargadorDomicilio.AutoSize = True
        Me.lblCargadorDomicilio.Location = New System.Drawing.Point(12, 75)
        Me.lblCargadorDomicilio.Text = "Cargador - domicilio"
        '
        'txtCargadorDomicilio
        '
        Me.txtCargadorDomicilio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCargadorDomicilio.Location = New System.Drawing.Point(150, 72)
        Me.txtCargadorDomicilio.Name = "txtCargadorDomicilio"
        Me.txtCargadorDomicilio.Size = New System.Drawing.Size(738, 20)
        '
        'lblTransNombre
        '
        Me.lblTransNombre.AutoSize = True
        Me.lblTransNombre.Location = New System.Drawing.Point(12, 105)
        Me.lblTransNombre.Text = "Transportista - nombre"
        '
        'txtTransNombre
        '
        Me.txtTransNombre.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTransNombre.Location = New System.Drawing.Point(150, 102)
        Me.txtTransNombre.Name = "txtTransNombre"
        Me.txtTransNombre.Size = New System.Drawing.Size(738, 20)
        '
        'lblTransNif
        '
        Me.lblTransNif.AutoSize = True
        Me.lblTransNif.Location = New System.Drawing.Point(12, 135)
        Me.lblTransNif.Text = "Transportista - NIF"
        '
        'txtTransNif
        '
        Me.txtTransNif.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTransNif.Location = New System.Drawing.Point(150, 132)
        Me.txtTransNif.Name = "txtTransNif"
        Me.txtTransNif.Size = New System.Drawing.Size(738, 20)
        '
        'lblFecha
        '
        Me.lblFecha.AutoSize = True
        Me.lblFecha.Location = New System.Drawing.Point(12, 165)
        Me.lblFecha.Text = "Fecha del viaje"
        '
        'chkConFecha
        '
        Me.chkConFecha.AutoSize = True
        Me.chkConFecha.Location = New System.Drawing.Point(150, 162)
        Me.chkConFecha.Name = "chkConFecha"
        Me.chkConFecha.Text = "Con fecha"
        '
        'dtpFecha
        '
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFecha.Location = New System.Drawing.Point(246, 161)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(130, 20)
        '
        'lblAvisoFecha
        '
        Me.lblAvisoFecha.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAvisoFecha.ForeColor = System.Drawing.Color.DimGray
        Me.lblAvisoFecha.Location = New System.Drawing.Point(395, 164)
        Me.lblAvisoFecha.Size = New System.Drawing.Size(493, 18)
        '
        'lblTractora
        '
        Me.lblTractora.AutoSize = True
        Me.lblTractora.Location = New System.Drawing.Point(12, 195)
        Me.lblTractora.Text = "Matrícula tractora"
        '
        'txtTractora
        '
        Me.txtTractora.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTractora.Location = New System.Drawing.Point(150, 192)
        Me.txtTractora.Name = "txtTractora"
        Me.txtTractora.Size = New System.Drawing.Size(738, 20)
        '
        'lblRemolque
        '
        Me.lblRemolque.AutoSize = True
        Me.lblRemolque.Location = New System.Drawing.Point(12, 225)
        Me.lblRemolque.Text = "Matrícula remolque"
        '
        'txtRemolque
        '
        Me.txtRemolque.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRemolque.Location = New System.Drawing.Point(150, 222)
        Me.txtRemolque.Name = "txtRemolque"
        Me.txtRemolque.Size = New System.Drawing.Size(738, 20)
        '
        'lblNumAlbaran
        '
        Me.lblNumAlbaran.AutoSize = True
        Me.lblNumAlbaran.Location = New System.Drawing.Point(12, 255)
        Me.lblNumAlbaran.Text = "Número de albarán"
        '
        'txtNumAlbaran
        '
        Me.txtNumAlbaran.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNumAlbaran.Location = New System.Drawing.Point(150, 252)
        Me.txtNumAlbaran.Name = "txtNumAlbaran"
        Me.txtNumAlbaran.Size = New System.Drawing.Size(738, 20)
        '
        'lblObservaciones
        '
        Me.lblObservaciones.AutoSize = True
        Me.lblObservaciones.Location = New System.Drawing.Point(12, 285)
        Me.lblObservaciones.Text = "Observaciones"
        '
        'txtObservaciones
        '
        Me.txtObservaciones.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtObservaciones.Location = New System.Drawing.Point(150, 282)
        Me.txtObservaciones.Multiline = True
        Me.txtObservaciones.Name = "txtObservaciones"
        Me.txtObservaciones.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtObservaciones.Size = New System.Drawing.Size(738, 45)
        '
        'lblModoEdicion
        '
        Me.lblModoEdicion.AutoSize = True
        Me.lblModoEdicion.Location = New System.Drawing.Point(12, 342)
        Me.lblModoEdicion.Text = "Enlace transportista"
        '
        'cboModoEdicion
        '
        Me.cboModoEdicion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboModoEdicion.Items.AddRange(New Object() {"Fecha y matrículas", "También mercancía, bultos y peso"})
        Me.cboModoEdicion.Location = New System.Drawing.Point(150, 338)
        Me.cboModoEdicion.Name = "cboModoEdicion"
        Me.cboModoEdicion.Size = New System.Drawing.Size(300, 21)
        '
        'lblResumenRuta
        '
        Me.lblResumenRuta.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblResumenRuta.Font = New System.Drawing.Font(Me.Font, System.Drawing.FontStyle.Bold)
        Me.lblResumenRuta.Location = New System.Drawing.Point(12, 373)
        Me.lblResumenRuta.Name = "lblResumenRuta"
        Me.lblResumenRuta.Size = New System.Drawing.Size(876, 20)
        Me.lblResumenRuta.Text = "1 tramo: origen pendiente → destino pendiente"
        '
        'lblTramos
        '
        Me.lblTramos.AutoSize = True
        Me.lblTramos.Location = New System.Drawing.Point(12, 404)
        Me.lblTramos.Text = "Tramos de recogida / entrega"
        '
        'btnAddTramo
        '
        Me.btnAddTramo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddTramo.Location = New System.Drawing.Point(536, 397)
        Me.btnAddTramo.Name = "btnAddTramo"
        Me.btnAddTramo.Size = New System.Drawing.Size(92, 26)
        Me.btnAddTramo.Text = "+ Tramo"
        '
        'btnDelTramo
        '
        Me.btnDelTramo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelTramo.Location = New System.Drawing.Point(634, 397)
        Me.btnDelTramo.Name = "btnDelTramo"
        Me.btnDelTramo.Size = New System.Drawing.Size(92, 26)
        Me.btnDelTramo.Text = "- Tramo"
        '
        'btnSubirTramo
        '
        Me.btnSubirTramo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSubirTramo.Location = New System.Drawing.Point(732, 397)
        Me.btnSubirTramo.Name = "btnSubirTramo"
        Me.btnSubirTramo.Size = New System.Drawing.Size(75, 26)
        Me.btnSubirTramo.Text = "Subir"
        '
        'btnBajarTramo
        '
        Me.btnBajarTramo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBajarTramo.Location = New System.Drawing.Point(813, 397)
        Me.btnBajarTramo.Name = "btnBajarTramo"
        Me.btnBajarTramo.Size = New System.Drawing.Size(75, 26)
        Me.btnBajarTramo.Text = "Bajar"
        '
        'dgvTramos
        '
        Me.dgvTramos.AllowUserToAddRows = False
        Me.dgvTramos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvTramos.AutoGenerateColumns = False
        Me.dgvTramos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvTramos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colTramoOrigen, Me.colTramoDestino, Me.colTramoReferencia, Me.colTramoObservaciones})
        Me.dgvTramos.Location = New System.Drawing.Point(12, 429)
        Me.dgvTramos.MultiSelect = False
        Me.dgvTramos.Name = "dgvTramos"
        Me.dgvTramos.RowHeadersVisible = False
        Me.dgvTramos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvTramos.Size = New System.Drawing.Size(876, 120)
        '
        'colTramoOrigen
        '
        Me.colTramoOrigen.DataPropertyName = "Origen"
        Me.colTramoOrigen.HeaderText = "Origen"
        Me.colTramoOrigen.Name = "colTramoOrigen"
        '
        'colTramoDestino
        '
        Me.colTramoDestino.DataPropertyName = "Destino"
        Me.colTramoDestino.HeaderText = "Destino"
        Me.colTramoDestino.Name = "colTramoDestino"
        '
        'colTramoReferencia
        '
        Me.colTramoReferencia.DataPropertyName = "Referencia"
        Me.colTramoReferencia.FillWeight = 75.0!
        Me.colTramoReferencia.HeaderText = "Referencia"
        Me.colTramoReferencia.Name = "colTramoReferencia"
        '
        'colTramoObservaciones
        '
        Me.colTramoObservaciones.DataPropertyName = "Observaciones"
        Me.colTramoObservaciones.FillWeight = 135.0!
        Me.colTramoObservaciones.HeaderText = "Observaciones del tramo"
        Me.colTramoObservaciones.Name = "colTramoObservaciones"
        '
        'lblLineas
        '
        Me.lblLineas.AutoSize = True
        Me.lblLineas.Location = New System.Drawing.Point(12, 565)
        Me.lblLineas.Text = "Mercancías del tramo 1"
        '
        'btnAddLinea
        '
        Me.btnAddLinea.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddLinea.Location = New System.Drawing.Point(690, 558)
        Me.btnAddLinea.Name = "btnAddLinea"
        Me.btnAddLinea.Size = New System.Drawing.Size(95, 26)
        Me.btnAddLinea.Text = "+ Mercancía"
        '
        'btnDelLinea
        '
        Me.btnDelLinea.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelLinea.Location = New System.Drawing.Point(791, 558)
        Me.btnDelLinea.Name = "btnDelLinea"
        Me.btnDelLinea.Size = New System.Drawing.Size(97, 26)
        Me.btnDelLinea.Text = "- Mercancía"
        '
        'dgvLineas
        '
        Me.dgvLineas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvLineas.AllowUserToAddRows = False
        Me.dgvLineas.AutoGenerateColumns = False
        Me.dgvLineas.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvLineas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDesc, Me.colCant, Me.colUni, Me.colPeso})
        Me.dgvLineas.Location = New System.Drawing.Point(12, 590)
        Me.dgvLineas.Name = "dgvLineas"
        Me.dgvLineas.RowHeadersVisible = False
        Me.dgvLineas.Size = New System.Drawing.Size(876, 120)
        '
        'colDesc
        '
        Me.colDesc.DataPropertyName = "Descripcion"
        Me.colDesc.FillWeight = 200.0!
        Me.colDesc.HeaderText = "Descripción (naturaleza)"
        Me.colDesc.Name = "colDesc"
        '
        'colCant
        '
        Me.colCant.DataPropertyName = "Cantidad"
        Me.colCant.FillWeight = 60.0!
        Me.colCant.HeaderText = "Cantidad"
        Me.colCant.Name = "colCant"
        '
        'colUni
        '
        Me.colUni.DataPropertyName = "Unidad"
        Me.colUni.FillWeight = 70.0!
        Me.colUni.HeaderText = "Unidad"
        Me.colUni.Name = "colUni"
        '
        'colPeso
        '
        Me.colPeso.DataPropertyName = "PesoKg"
        Me.colPeso.FillWeight = 60.0!
        Me.colPeso.HeaderText = "Peso (kg)"
        Me.colPeso.Name = "colPeso"
        '
        'btnGuardar
        '
        Me.btnGuardar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGuardar.Location = New System.Drawing.Point(696, 721)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(92, 30)
        Me.btnGuardar.Text = "Guardar"
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Location = New System.Drawing.Point(796, 721)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(92, 30)
        Me.btnCancelar.Text = "Cancelar"
        '
        'FrmEnvio
        '
        Me.AcceptButton = Me.btnGuardar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(900, 763)
        Me.Controls.Add(Me.lblCargadorNombre)
        Me.Controls.Add(Me.txtCargadorNombre)
        Me.Controls.Add(Me.lblCargadorNif)
        Me.Controls.Add(Me.txtCargadorNif)
        Me.Controls.Add(Me.lblCargadorDomicilio)
        Me.Controls.Add(Me.txtCargadorDomicilio)
        Me.Controls.Add(Me.lblTransNombre)
        Me.Controls.Add(Me.txtTransNombre)
        Me.Controls.Add(Me.lblTransNif)
        Me.Controls.Add(Me.txtTransNif)
        Me.Controls.Add(Me.lblFecha)
        Me.Controls.Add(Me.chkConFecha)
        Me.Controls.Add(Me.dtpFecha)
        Me.Controls.Add(Me.lblAvisoFecha)
        Me.Controls.Add(Me.lblTractora)
        Me.Controls.Add(Me.txtTractora)
        Me.Controls.Add(Me.lblRemolque)
        Me.Controls.Add(Me.txtRemolque)
        Me.Controls.Add(Me.lblNumAlbaran)
        Me.Controls.Add(Me.txtNumAlbaran)
        Me.Controls.Add(Me.lblObservaciones)
        Me.Controls.Add(Me.txtObservaciones)
        Me.Controls.Add(Me.lblModoEdicion)
        Me.Controls.Add(Me.cboModoEdicion)
        Me.Controls.Add(Me.lblResumenRuta)
        Me.Controls.Add(Me.lblTramos)
        Me.Controls.Add(Me.btnAddTramo)
        Me.Controls.Add(Me.btnDelTramo)
        Me.Controls.Add(Me.btnSubirTramo)
        Me.Controls.Add(Me.btnBajarTramo)
        Me.Controls.Add(Me.dgvTramos)
        Me.Controls.Add(Me.lblLineas)
        Me.Controls.Add(Me.btnAddLinea)
        Me.Controls.Add(Me.btnDelLinea)
        Me.Controls.Add(Me.dgvLineas)
        Me.Controls.Add(Me.btnGuardar)
        Me.Controls.Add(Me.btnCancelar)
        Me.MinimumSize = New System.Drawing.Size(760, 715)
        Me.Name = "FrmEnvio"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Viaje"
        CType(Me.dgvTramos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvLineas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblCargadorNombre As System.Windows.Forms.Label
    Friend WithEvents txtCargadorNombre As System.Windows.Forms.TextBox
    Friend WithEvents lblCargadorNif As System.Windows.Forms.Label
    Friend WithEvents txtCargadorNif As System.Windows.Forms.TextBox
    Friend WithEvents lblCargadorDomicilio As System.Windows.Forms.Label
    Friend WithEvents txtCargadorDomicilio As System.Windows.Forms.TextBox
    Friend WithEvents lblTransNombre As System.Windows.Forms.Label
    Friend WithEvents txtTransNombre As System.Windows.Forms.TextBox
    Friend WithEvents lblTransNif As System.Windows.Forms.Label
    Friend WithEvents txtTransNif As System.Windows.Forms.TextBox
    Friend WithEvents lblFecha As System.Windows.Forms.Label
    Friend WithEvents chkConFecha As System.Windows.Forms.CheckBox
    Friend WithEvents dtpFecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblAvisoFecha As System.Windows.Forms.Label
    Friend WithEvents lblTractora As System.Windows.Forms.Label
    Friend WithEvents txtTractora As System.Windows.Forms.TextBox
    Friend WithEvents lblRemolque As System.Windows.Forms.Label
    Friend WithEvents txtRemolque As System.Windows.Forms.TextBox
    Friend WithEvents lblNumAlbaran As System.Windows.Forms.Label
    Friend WithEvents txtNumAlbaran As System.Windows.Forms.TextBox
    Friend WithEvents lblObservaciones As System.Windows.Forms.Label
    Friend WithEvents txtObservaciones As System.Windows.Forms.TextBox
    Friend WithEvents lblModoEdicion As System.Windows.Forms.Label
    Friend WithEvents cboModoEdicion As System.Windows.Forms.ComboBox
    Friend WithEvents lblResumenRuta As System.Windows.Forms.Label
    Friend WithEvents lblTramos As System.Windows.Forms.Label
    Friend WithEvents dgvTramos As System.Windows.Forms.DataGridView
    Friend WithEvents colTramoOrigen As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTramoDestino As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTramoReferencia As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTramoObservaciones As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnAddTramo As System.Windows.Forms.Button
    Friend WithEvents btnDelTramo As System.Windows.Forms.Button
    Friend WithEvents btnSubirTramo As System.Windows.Forms.Button
    Friend WithEvents btnBajarTramo As System.Windows.Forms.Button
    Friend WithEvents lblLineas As System.Windows.Forms.Label
    Friend WithEvents dgvLineas As System.Windows.Forms.DataGridView
    Friend WithEvents colDesc As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCant As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUni As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPeso As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnAddLinea As System.Windows.Forms.Button
    Friend WithEvents btnDelLinea As System.Windows.Forms.Button
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
End Class
