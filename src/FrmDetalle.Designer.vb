<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDetalle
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
        Me.lblCargador = New System.Windows.Forms.Label()
        Me.lblRuta = New System.Windows.Forms.Label()
        Me.lblFecha = New System.Windows.Forms.Label()
        Me.lblEnlace = New System.Windows.Forms.Label()
        Me.lblAviso = New System.Windows.Forms.Label()
        Me.lblPonFecha = New System.Windows.Forms.Label()
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker()
        Me.btnAsignarFecha = New System.Windows.Forms.Button()
        Me.lblLineas = New System.Windows.Forms.Label()
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.colTramo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRuta = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCant = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUni = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPeso = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnAbrir = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblCargador
        '
        Me.lblCargador.AutoSize = True
        Me.lblCargador.Location = New System.Drawing.Point(12, 12)
        Me.lblCargador.Name = "lblCargador"
        Me.lblCargador.Size = New System.Drawing.Size(56, 13)
        Me.lblCargador.Text = "Cargador:"
        '
        'lblRuta
        '
        Me.lblRuta.AutoSize = True
        Me.lblRuta.Location = New System.Drawing.Point(12, 34)
        Me.lblRuta.Name = "lblRuta"
        Me.lblRuta.Size = New System.Drawing.Size(36, 13)
        Me.lblRuta.Text = "Ruta:"
        '
        'lblFecha
        '
        Me.lblFecha.AutoSize = True
        Me.lblFecha.Location = New System.Drawing.Point(12, 56)
        Me.lblFecha.Name = "lblFecha"
        Me.lblFecha.Size = New System.Drawing.Size(85, 13)
        Me.lblFecha.Text = "Fecha de viaje:"
        '
        'lblEnlace
        '
        Me.lblEnlace.AutoSize = True
        Me.lblEnlace.ForeColor = System.Drawing.Color.DimGray
        Me.lblEnlace.Location = New System.Drawing.Point(12, 78)
        Me.lblEnlace.Name = "lblEnlace"
        Me.lblEnlace.Size = New System.Drawing.Size(43, 13)
        Me.lblEnlace.Text = "Origen:"
        '
        'lblAviso
        '
        Me.lblAviso.Location = New System.Drawing.Point(12, 102)
        Me.lblAviso.Name = "lblAviso"
        Me.lblAviso.Size = New System.Drawing.Size(614, 54)
        '
        'lblPonFecha
        '
        Me.lblPonFecha.AutoSize = True
        Me.lblPonFecha.Location = New System.Drawing.Point(12, 164)
        Me.lblPonFecha.Name = "lblPonFecha"
        Me.lblPonFecha.Size = New System.Drawing.Size(125, 13)
        Me.lblPonFecha.Text = "Asignar fecha de viaje:"
        Me.lblPonFecha.Visible = False
        '
        'dtpFecha
        '
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFecha.Location = New System.Drawing.Point(180, 160)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(120, 20)
        Me.dtpFecha.Visible = False
        '
        'btnAsignarFecha
        '
        Me.btnAsignarFecha.Location = New System.Drawing.Point(310, 158)
        Me.btnAsignarFecha.Name = "btnAsignarFecha"
        Me.btnAsignarFecha.Size = New System.Drawing.Size(150, 26)
        Me.btnAsignarFecha.Text = "Asignar y generar PDF"
        Me.btnAsignarFecha.UseVisualStyleBackColor = True
        Me.btnAsignarFecha.Visible = False
        '
        'lblLineas
        '
        Me.lblLineas.AutoSize = True
        Me.lblLineas.Location = New System.Drawing.Point(12, 194)
        Me.lblLineas.Name = "lblLineas"
        Me.lblLineas.Size = New System.Drawing.Size(119, 13)
        Me.lblLineas.Text = "Lineas de mercancia:"
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colTramo, Me.colRuta, Me.colDesc, Me.colCant, Me.colUni, Me.colPeso})
        Me.dgv.Location = New System.Drawing.Point(12, 216)
        Me.dgv.Name = "dgv"
        Me.dgv.ReadOnly = True
        Me.dgv.RowHeadersVisible = False
        Me.dgv.Size = New System.Drawing.Size(614, 218)
        '
        'colTramo
        '
        Me.colTramo.FillWeight = 35.0!
        Me.colTramo.HeaderText = "Nº"
        Me.colTramo.Name = "colTramo"
        Me.colTramo.ReadOnly = True
        '
        'colRuta
        '
        Me.colRuta.FillWeight = 145.0!
        Me.colRuta.HeaderText = "Origen → Destino"
        Me.colRuta.Name = "colRuta"
        Me.colRuta.ReadOnly = True
        '
        'colDesc
        '
        Me.colDesc.FillWeight = 150.0!
        Me.colDesc.HeaderText = "Descripcion (naturaleza)"
        Me.colDesc.Name = "colDesc"
        Me.colDesc.ReadOnly = True
        '
        'colCant
        '
        Me.colCant.FillWeight = 60.0!
        Me.colCant.HeaderText = "Cantidad"
        Me.colCant.Name = "colCant"
        Me.colCant.ReadOnly = True
        '
        'colUni
        '
        Me.colUni.FillWeight = 70.0!
        Me.colUni.HeaderText = "Unidad"
        Me.colUni.Name = "colUni"
        Me.colUni.ReadOnly = True
        '
        'colPeso
        '
        Me.colPeso.FillWeight = 70.0!
        Me.colPeso.HeaderText = "Peso"
        Me.colPeso.Name = "colPeso"
        Me.colPeso.ReadOnly = True
        '
        'btnAbrir
        '
        Me.btnAbrir.Location = New System.Drawing.Point(430, 446)
        Me.btnAbrir.Name = "btnAbrir"
        Me.btnAbrir.Size = New System.Drawing.Size(110, 30)
        Me.btnAbrir.Text = "Abrir PDF/URL"
        Me.btnAbrir.UseVisualStyleBackColor = True
        '
        'btnCerrar
        '
        Me.btnCerrar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCerrar.Location = New System.Drawing.Point(548, 446)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(90, 30)
        Me.btnCerrar.Text = "Cerrar"
        Me.btnCerrar.UseVisualStyleBackColor = True
        '
        'FrmDetalle
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCerrar
        Me.ClientSize = New System.Drawing.Size(648, 490)
        Me.Controls.Add(Me.lblCargador)
        Me.Controls.Add(Me.lblRuta)
        Me.Controls.Add(Me.lblFecha)
        Me.Controls.Add(Me.lblEnlace)
        Me.Controls.Add(Me.lblAviso)
        Me.Controls.Add(Me.lblPonFecha)
        Me.Controls.Add(Me.dtpFecha)
        Me.Controls.Add(Me.btnAsignarFecha)
        Me.Controls.Add(Me.lblLineas)
        Me.Controls.Add(Me.dgv)
        Me.Controls.Add(Me.btnAbrir)
        Me.Controls.Add(Me.btnCerrar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmDetalle"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Detalle del AldaTor"
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblCargador As System.Windows.Forms.Label
    Friend WithEvents lblRuta As System.Windows.Forms.Label
    Friend WithEvents lblFecha As System.Windows.Forms.Label
    Friend WithEvents lblEnlace As System.Windows.Forms.Label
    Friend WithEvents lblAviso As System.Windows.Forms.Label
    Friend WithEvents lblPonFecha As System.Windows.Forms.Label
    Friend WithEvents dtpFecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnAsignarFecha As System.Windows.Forms.Button
    Friend WithEvents lblLineas As System.Windows.Forms.Label
    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents colTramo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRuta As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDesc As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCant As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUni As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPeso As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnAbrir As System.Windows.Forms.Button
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
End Class
