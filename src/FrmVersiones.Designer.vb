<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmVersiones
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.pnlCabecera = New System.Windows.Forms.Panel()
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.lblResumen = New System.Windows.Forms.Label()
        Me.dgvVersiones = New System.Windows.Forms.DataGridView()
        Me.colVersion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFecha = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTamano = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEstado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlBotones = New System.Windows.Forms.Panel()
        Me.btnRefrescar = New System.Windows.Forms.Button()
        Me.btnAbrir = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.pnlCabecera.SuspendLayout()
        CType(Me.dgvVersiones, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlCabecera
        '
        Me.pnlCabecera.Controls.Add(Me.lblTitulo)
        Me.pnlCabecera.Controls.Add(Me.lblResumen)
        Me.pnlCabecera.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlCabecera.Location = New System.Drawing.Point(0, 0)
        Me.pnlCabecera.Name = "pnlCabecera"
        Me.pnlCabecera.Padding = New System.Windows.Forms.Padding(14, 10, 14, 8)
        Me.pnlCabecera.Size = New System.Drawing.Size(680, 64)
        Me.pnlCabecera.TabIndex = 0
        '
        'lblTitulo
        '
        Me.lblTitulo.AutoSize = True
        Me.lblTitulo.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitulo.Location = New System.Drawing.Point(14, 10)
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.Size = New System.Drawing.Size(156, 20)
        Me.lblTitulo.TabIndex = 0
        Me.lblTitulo.Text = "Versiones del AldaTor"
        '
        'lblResumen
        '
        Me.lblResumen.AutoSize = True
        Me.lblResumen.ForeColor = System.Drawing.Color.DimGray
        Me.lblResumen.Location = New System.Drawing.Point(15, 37)
        Me.lblResumen.Name = "lblResumen"
        Me.lblResumen.Size = New System.Drawing.Size(65, 13)
        Me.lblResumen.TabIndex = 1
        Me.lblResumen.Text = "Consultando..."
        '
        'dgvVersiones
        '
        Me.dgvVersiones.AllowUserToAddRows = False
        Me.dgvVersiones.AllowUserToDeleteRows = False
        Me.dgvVersiones.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvVersiones.BackgroundColor = System.Drawing.Color.White
        Me.dgvVersiones.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colVersion, Me.colFecha, Me.colTamano, Me.colEstado})
        Me.dgvVersiones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvVersiones.Location = New System.Drawing.Point(0, 64)
        Me.dgvVersiones.MultiSelect = False
        Me.dgvVersiones.Name = "dgvVersiones"
        Me.dgvVersiones.ReadOnly = True
        Me.dgvVersiones.RowHeadersVisible = False
        Me.dgvVersiones.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvVersiones.Size = New System.Drawing.Size(680, 300)
        Me.dgvVersiones.TabIndex = 1
        '
        'colVersion
        '
        Me.colVersion.FillWeight = 55.0!
        Me.colVersion.HeaderText = "Versión"
        Me.colVersion.Name = "colVersion"
        Me.colVersion.ReadOnly = True
        '
        'colFecha
        '
        Me.colFecha.FillWeight = 125.0!
        Me.colFecha.HeaderText = "Fecha de generación"
        Me.colFecha.Name = "colFecha"
        Me.colFecha.ReadOnly = True
        '
        'colTamano
        '
        Me.colTamano.FillWeight = 70.0!
        Me.colTamano.HeaderText = "Tamaño"
        Me.colTamano.Name = "colTamano"
        Me.colTamano.ReadOnly = True
        '
        'colEstado
        '
        Me.colEstado.FillWeight = 80.0!
        Me.colEstado.HeaderText = "Estado"
        Me.colEstado.Name = "colEstado"
        Me.colEstado.ReadOnly = True
        '
        'pnlBotones
        '
        Me.pnlBotones.Controls.Add(Me.btnRefrescar)
        Me.pnlBotones.Controls.Add(Me.btnAbrir)
        Me.pnlBotones.Controls.Add(Me.btnCerrar)
        Me.pnlBotones.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBotones.Location = New System.Drawing.Point(0, 364)
        Me.pnlBotones.Name = "pnlBotones"
        Me.pnlBotones.Padding = New System.Windows.Forms.Padding(10, 9, 10, 9)
        Me.pnlBotones.Size = New System.Drawing.Size(680, 52)
        Me.pnlBotones.TabIndex = 2
        '
        'btnRefrescar
        '
        Me.btnRefrescar.Location = New System.Drawing.Point(10, 10)
        Me.btnRefrescar.Name = "btnRefrescar"
        Me.btnRefrescar.Size = New System.Drawing.Size(100, 31)
        Me.btnRefrescar.TabIndex = 0
        Me.btnRefrescar.Text = "Refrescar"
        Me.btnRefrescar.UseVisualStyleBackColor = True
        '
        'btnAbrir
        '
        Me.btnAbrir.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAbrir.Location = New System.Drawing.Point(414, 10)
        Me.btnAbrir.Name = "btnAbrir"
        Me.btnAbrir.Size = New System.Drawing.Size(150, 31)
        Me.btnAbrir.TabIndex = 1
        Me.btnAbrir.Text = "Abrir PDF seleccionado"
        Me.btnAbrir.UseVisualStyleBackColor = True
        '
        'btnCerrar
        '
        Me.btnCerrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCerrar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCerrar.Location = New System.Drawing.Point(570, 10)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(100, 31)
        Me.btnCerrar.TabIndex = 2
        Me.btnCerrar.Text = "Cerrar"
        Me.btnCerrar.UseVisualStyleBackColor = True
        '
        'FrmVersiones
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCerrar
        Me.ClientSize = New System.Drawing.Size(680, 416)
        Me.Controls.Add(Me.dgvVersiones)
        Me.Controls.Add(Me.pnlCabecera)
        Me.Controls.Add(Me.pnlBotones)
        Me.MinimumSize = New System.Drawing.Size(560, 340)
        Me.Name = "FrmVersiones"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Historial de versiones PDF"
        Me.pnlCabecera.ResumeLayout(False)
        Me.pnlCabecera.PerformLayout()
        CType(Me.dgvVersiones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBotones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlCabecera As Panel
    Friend WithEvents lblTitulo As Label
    Friend WithEvents lblResumen As Label
    Friend WithEvents dgvVersiones As DataGridView
    Friend WithEvents colVersion As DataGridViewTextBoxColumn
    Friend WithEvents colFecha As DataGridViewTextBoxColumn
    Friend WithEvents colTamano As DataGridViewTextBoxColumn
    Friend WithEvents colEstado As DataGridViewTextBoxColumn
    Friend WithEvents pnlBotones As Panel
    Friend WithEvents btnRefrescar As Button
    Friend WithEvents btnAbrir As Button
    Friend WithEvents btnCerrar As Button
End Class
