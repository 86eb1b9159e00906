<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmServidor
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.btnRefrescar = New System.Windows.Forms.Button()
        Me.lblCampoFecha = New System.Windows.Forms.Label()
        Me.cboFechaCampo = New System.Windows.Forms.ComboBox()
        Me.lblDesde = New System.Windows.Forms.Label()
        Me.dtpDesde = New System.Windows.Forms.DateTimePicker()
        Me.lblHasta = New System.Windows.Forms.Label()
        Me.dtpHasta = New System.Windows.Forms.DateTimePicker()
        Me.chkSoloNoPlanificados = New System.Windows.Forms.CheckBox()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.btnDetalle = New System.Windows.Forms.Button()
        Me.btnAbrir = New System.Windows.Forms.Button()
        Me.btnVersiones = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.colId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCreado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colModificado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRegistro = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFecha = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCargador = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRuta = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMerc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colVersion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEstado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOrigen = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIdExt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUrl = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlTop.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.btnRefrescar)
        Me.pnlTop.Controls.Add(Me.lblCampoFecha)
        Me.pnlTop.Controls.Add(Me.cboFechaCampo)
        Me.pnlTop.Controls.Add(Me.lblDesde)
        Me.pnlTop.Controls.Add(Me.dtpDesde)
        Me.pnlTop.Controls.Add(Me.lblHasta)
        Me.pnlTop.Controls.Add(Me.dtpHasta)
        Me.pnlTop.Controls.Add(Me.chkSoloNoPlanificados)
        Me.pnlTop.Controls.Add(Me.lblTotal)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(980, 68)
        '
        'btnRefrescar
        '
        Me.btnRefrescar.Location = New System.Drawing.Point(8, 6)
        Me.btnRefrescar.Name = "btnRefrescar"
        Me.btnRefrescar.Size = New System.Drawing.Size(96, 28)
        Me.btnRefrescar.Text = "Refrescar"
        Me.btnRefrescar.UseVisualStyleBackColor = True
        '
        'lblCampoFecha
        '
        Me.lblCampoFecha.AutoSize = True
        Me.lblCampoFecha.Location = New System.Drawing.Point(116, 13)
        Me.lblCampoFecha.Name = "lblCampoFecha"
        Me.lblCampoFecha.Size = New System.Drawing.Size(88, 13)
        Me.lblCampoFecha.Text = "Filtrar por fecha"
        '
        'cboFechaCampo
        '
        Me.cboFechaCampo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFechaCampo.FormattingEnabled = True
        Me.cboFechaCampo.Location = New System.Drawing.Point(210, 9)
        Me.cboFechaCampo.Name = "cboFechaCampo"
        Me.cboFechaCampo.Size = New System.Drawing.Size(112, 21)
        '
        'lblDesde
        '
        Me.lblDesde.AutoSize = True
        Me.lblDesde.Location = New System.Drawing.Point(336, 13)
        Me.lblDesde.Name = "lblDesde"
        Me.lblDesde.Size = New System.Drawing.Size(76, 13)
        Me.lblDesde.Text = "desde"
        '
        'dtpDesde
        '
        Me.dtpDesde.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpDesde.Location = New System.Drawing.Point(382, 9)
        Me.dtpDesde.Name = "dtpDesde"
        Me.dtpDesde.ShowCheckBox = True
        Me.dtpDesde.Size = New System.Drawing.Size(110, 20)
        Me.dtpDesde.Checked = False
        '
        'lblHasta
        '
        Me.lblHasta.AutoSize = True
        Me.lblHasta.Location = New System.Drawing.Point(504, 13)
        Me.lblHasta.Name = "lblHasta"
        Me.lblHasta.Size = New System.Drawing.Size(34, 13)
        Me.lblHasta.Text = "hasta"
        '
        'dtpHasta
        '
        Me.dtpHasta.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpHasta.Location = New System.Drawing.Point(545, 9)
        Me.dtpHasta.Name = "dtpHasta"
        Me.dtpHasta.ShowCheckBox = True
        Me.dtpHasta.Size = New System.Drawing.Size(110, 20)
        Me.dtpHasta.Checked = False
        '
        'chkSoloNoPlanificados
        '
        Me.chkSoloNoPlanificados.AutoSize = True
        Me.chkSoloNoPlanificados.Location = New System.Drawing.Point(670, 11)
        Me.chkSoloNoPlanificados.Name = "chkSoloNoPlanificados"
        Me.chkSoloNoPlanificados.Size = New System.Drawing.Size(128, 17)
        Me.chkSoloNoPlanificados.Text = "Solo no planificados"
        Me.chkSoloNoPlanificados.UseVisualStyleBackColor = True
        '
        'lblTotal
        '
        Me.lblTotal.AutoSize = True
        Me.lblTotal.Location = New System.Drawing.Point(8, 44)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Size = New System.Drawing.Size(59, 13)
        Me.lblTotal.Text = "Cargando..."
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.btnDetalle)
        Me.pnlBottom.Controls.Add(Me.btnAbrir)
        Me.pnlBottom.Controls.Add(Me.btnVersiones)
        Me.pnlBottom.Controls.Add(Me.btnCerrar)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 496)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(980, 44)
        '
        'btnDetalle
        '
        Me.btnDetalle.Location = New System.Drawing.Point(8, 8)
        Me.btnDetalle.Name = "btnDetalle"
        Me.btnDetalle.Size = New System.Drawing.Size(150, 28)
        Me.btnDetalle.Text = "Ver detalle / lineas"
        Me.btnDetalle.UseVisualStyleBackColor = True
        '
        'btnAbrir
        '
        Me.btnAbrir.Location = New System.Drawing.Point(168, 8)
        Me.btnAbrir.Name = "btnAbrir"
        Me.btnAbrir.Size = New System.Drawing.Size(130, 28)
        Me.btnAbrir.Text = "Abrir PDF/URL"
        Me.btnAbrir.UseVisualStyleBackColor = True
        '
        'btnVersiones
        '
        Me.btnVersiones.Location = New System.Drawing.Point(306, 8)
        Me.btnVersiones.Name = "btnVersiones"
        Me.btnVersiones.Size = New System.Drawing.Size(120, 28)
        Me.btnVersiones.Text = "Versiones"
        Me.btnVersiones.UseVisualStyleBackColor = True
        '
        'btnCerrar
        '
        Me.btnCerrar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCerrar.Location = New System.Drawing.Point(434, 8)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(96, 28)
        Me.btnCerrar.Text = "Cerrar"
        Me.btnCerrar.UseVisualStyleBackColor = True
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colId, Me.colCreado, Me.colModificado, Me.colRegistro, Me.colFecha, Me.colCargador, Me.colRuta, Me.colMerc, Me.colVersion, Me.colEstado, Me.colOrigen, Me.colIdExt, Me.colUrl})
        Me.dgv.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv.Location = New System.Drawing.Point(0, 68)
        Me.dgv.MultiSelect = False
        Me.dgv.Name = "dgv"
        Me.dgv.ReadOnly = True
        Me.dgv.RowHeadersVisible = False
        Me.dgv.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv.Size = New System.Drawing.Size(980, 428)
        '
        'colId
        '
        Me.colId.FillWeight = 30.0!
        Me.colId.HeaderText = "Id"
        Me.colId.Name = "colId"
        Me.colId.ReadOnly = True
        '
        'colCreado
        '
        Me.colCreado.FillWeight = 70.0!
        Me.colCreado.HeaderText = "Creado"
        Me.colCreado.Name = "colCreado"
        Me.colCreado.ReadOnly = True
        '
        'colModificado
        '
        Me.colModificado.FillWeight = 70.0!
        Me.colModificado.HeaderText = "Modificado"
        Me.colModificado.Name = "colModificado"
        Me.colModificado.ReadOnly = True
        '
        'colRegistro
        '
        Me.colRegistro.FillWeight = 60.0!
        Me.colRegistro.HeaderText = "Registro"
        Me.colRegistro.Name = "colRegistro"
        Me.colRegistro.ReadOnly = True
        '
        'colFecha
        '
        Me.colFecha.FillWeight = 55.0!
        Me.colFecha.HeaderText = "Fecha viaje"
        Me.colFecha.Name = "colFecha"
        Me.colFecha.ReadOnly = True
        '
        'colCargador
        '
        Me.colCargador.FillWeight = 120.0!
        Me.colCargador.HeaderText = "Cargador"
        Me.colCargador.Name = "colCargador"
        Me.colCargador.ReadOnly = True
        '
        'colRuta
        '
        Me.colRuta.FillWeight = 110.0!
        Me.colRuta.HeaderText = "Origen -> Destino"
        Me.colRuta.Name = "colRuta"
        Me.colRuta.ReadOnly = True
        '
        'colMerc
        '
        Me.colMerc.FillWeight = 140.0!
        Me.colMerc.HeaderText = "Mercancia"
        Me.colMerc.Name = "colMerc"
        Me.colMerc.ReadOnly = True
        '
        'colVersion
        '
        Me.colVersion.FillWeight = 45.0!
        Me.colVersion.HeaderText = "Version"
        Me.colVersion.Name = "colVersion"
        Me.colVersion.ReadOnly = True
        '
        'colEstado
        '
        Me.colEstado.FillWeight = 65.0!
        Me.colEstado.HeaderText = "Estado"
        Me.colEstado.Name = "colEstado"
        Me.colEstado.ReadOnly = True
        '
        'colOrigen
        '
        Me.colOrigen.FillWeight = 110.0!
        Me.colOrigen.HeaderText = "Origen (sistema)"
        Me.colOrigen.Name = "colOrigen"
        Me.colOrigen.ReadOnly = True
        '
        'colIdExt
        '
        Me.colIdExt.FillWeight = 55.0!
        Me.colIdExt.HeaderText = "Id externo"
        Me.colIdExt.Name = "colIdExt"
        Me.colIdExt.ReadOnly = True
        '
        'colUrl
        '
        Me.colUrl.FillWeight = 150.0!
        Me.colUrl.HeaderText = "URL publica"
        Me.colUrl.Name = "colUrl"
        Me.colUrl.ReadOnly = True
        '
        'FrmServidor
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCerrar
        Me.ClientSize = New System.Drawing.Size(980, 540)
        Me.Controls.Add(Me.dgv)
        Me.Controls.Add(Me.pnlTop)
        Me.Controls.Add(Me.pnlBottom)
        Me.MinimumSize = New System.Drawing.Size(760, 360)
        Me.Name = "FrmServidor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DeCAs existentes en el servidor (ALDATOR)"
        Me.pnlTop.ResumeLayout(False)
        Me.pnlTop.PerformLayout()
        Me.pnlBottom.ResumeLayout(False)
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents btnRefrescar As System.Windows.Forms.Button
    Friend WithEvents lblCampoFecha As System.Windows.Forms.Label
    Friend WithEvents cboFechaCampo As System.Windows.Forms.ComboBox
    Friend WithEvents lblDesde As System.Windows.Forms.Label
    Friend WithEvents dtpDesde As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblHasta As System.Windows.Forms.Label
    Friend WithEvents dtpHasta As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkSoloNoPlanificados As System.Windows.Forms.CheckBox
    Friend WithEvents lblTotal As System.Windows.Forms.Label
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents btnDetalle As System.Windows.Forms.Button
    Friend WithEvents btnAbrir As System.Windows.Forms.Button
    Friend WithEvents btnVersiones As System.Windows.Forms.Button
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents colId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCreado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colModificado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRegistro As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFecha As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCargador As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRuta As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMerc As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colVersion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colEstado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colOrigen As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIdExt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUrl As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
