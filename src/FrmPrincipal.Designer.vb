<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmPrincipal
    Inherits System.Windows.Forms.Form

    Friend WithEvents pnlBotones As System.Windows.Forms.Panel
    Friend WithEvents btnNuevo As System.Windows.Forms.Button
    Friend WithEvents btnEditar As System.Windows.Forms.Button
    Friend WithEvents btnDuplicar As System.Windows.Forms.Button
    Friend WithEvents btnBorrar As System.Windows.Forms.Button
    Friend WithEvents btnRefrescar As System.Windows.Forms.Button
    Friend WithEvents btnCrearAldator As System.Windows.Forms.Button
    Friend WithEvents btnActualizarAldator As System.Windows.Forms.Button
    Friend WithEvents btnConsultar As System.Windows.Forms.Button
    Friend WithEvents btnAbrirPdf As System.Windows.Forms.Button
    Friend WithEvents btnAbrirEdicion As System.Windows.Forms.Button
    Friend WithEvents btnVersiones As System.Windows.Forms.Button
    Friend WithEvents btnServidor As System.Windows.Forms.Button
    Friend WithEvents btnConfig As System.Windows.Forms.Button
    Friend WithEvents btnNts As System.Windows.Forms.Button
    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents lblEstado As System.Windows.Forms.Label
    Friend WithEvents colId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCargador As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRuta As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFecha As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAldatorId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colVersion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUrl As System.Windows.Forms.DataGridViewTextBoxColumn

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

    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.pnlBotones = New System.Windows.Forms.Panel()
        Me.btnNuevo = New System.Windows.Forms.Button()
        Me.btnEditar = New System.Windows.Forms.Button()
        Me.btnDuplicar = New System.Windows.Forms.Button()
        Me.btnBorrar = New System.Windows.Forms.Button()
        Me.btnRefrescar = New System.Windows.Forms.Button()
        Me.btnCrearAldator = New System.Windows.Forms.Button()
        Me.btnActualizarAldator = New System.Windows.Forms.Button()
        Me.btnConsultar = New System.Windows.Forms.Button()
        Me.btnAbrirPdf = New System.Windows.Forms.Button()
        Me.btnAbrirEdicion = New System.Windows.Forms.Button()
        Me.btnVersiones = New System.Windows.Forms.Button()
        Me.btnServidor = New System.Windows.Forms.Button()
        Me.btnConfig = New System.Windows.Forms.Button()
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.colId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCargador = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRuta = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFecha = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAldatorId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colVersion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUrl = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblEstado = New System.Windows.Forms.Label()
        Me.pnlBotones.SuspendLayout()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlBotones
        '
        Me.pnlBotones.Controls.Add(Me.btnNuevo)
        Me.btnNts = New Button With {.Name = "btnNts", .Text = "FORMATO NTS alternativo", .Location = New Point(8, 50), .Size = New Size(228, 34), .TabIndex = 13}
        Me.pnlBotones.Controls.Add(Me.btnNts)
        Me.pnlBotones.Controls.Add(Me.btnEditar)
        Me.pnlBotones.Controls.Add(Me.btnDuplicar)
        Me.pnlBotones.Controls.Add(Me.btnBorrar)
        Me.pnlBotones.Controls.Add(Me.btnRefrescar)
        Me.pnlBotones.Controls.Add(Me.btnCrearAldator)
        Me.pnlBotones.Controls.Add(Me.btnActualizarAldator)
        Me.pnlBotones.Controls.Add(Me.btnConsultar)
        Me.pnlBotones.Controls.Add(Me.btnAbrirPdf)
        Me.pnlBotones.Controls.Add(Me.btnAbrirEdicion)
        Me.pnlBotones.Controls.Add(Me.btnVersiones)
        Me.pnlBotones.Controls.Add(Me.btnServidor)
        Me.pnlBotones.Controls.Add(Me.btnConfig)
        Me.pnlBotones.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlBotones.Location = New System.Drawing.Point(0, 0)
        Me.pnlBotones.Name = "pnlBotones"
        Me.pnlBotones.Padding = New System.Windows.Forms.Padding(6)
        Me.pnlBotones.Size = New System.Drawing.Size(1520, 94)
        Me.pnlBotones.TabIndex = 1
        '
        'btnNuevo
        '
        Me.btnNuevo.Location = New System.Drawing.Point(8, 8)
        Me.btnNuevo.Name = "btnNuevo"
        Me.btnNuevo.Size = New System.Drawing.Size(82, 34)
        Me.btnNuevo.TabIndex = 0
        Me.btnNuevo.Text = "Nuevo"
        Me.btnNuevo.UseVisualStyleBackColor = True
        '
        'btnEditar
        '
        Me.btnEditar.Location = New System.Drawing.Point(96, 8)
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.Size = New System.Drawing.Size(82, 34)
        Me.btnEditar.TabIndex = 1
        Me.btnEditar.Text = "Editar"
        Me.btnEditar.UseVisualStyleBackColor = True
        '
        'btnDuplicar
        '
        Me.btnDuplicar.Location = New System.Drawing.Point(184, 8)
        Me.btnDuplicar.Name = "btnDuplicar"
        Me.btnDuplicar.Size = New System.Drawing.Size(100, 34)
        Me.btnDuplicar.TabIndex = 2
        Me.btnDuplicar.Text = "Duplicar"
        Me.btnDuplicar.UseVisualStyleBackColor = True
        '
        'btnBorrar
        '
        Me.btnBorrar.Location = New System.Drawing.Point(290, 8)
        Me.btnBorrar.Name = "btnBorrar"
        Me.btnBorrar.Size = New System.Drawing.Size(82, 34)
        Me.btnBorrar.TabIndex = 3
        Me.btnBorrar.Text = "Borrar"
        Me.btnBorrar.UseVisualStyleBackColor = True
        '
        'btnRefrescar
        '
        Me.btnRefrescar.Location = New System.Drawing.Point(378, 8)
        Me.btnRefrescar.Name = "btnRefrescar"
        Me.btnRefrescar.Size = New System.Drawing.Size(94, 34)
        Me.btnRefrescar.TabIndex = 4
        Me.btnRefrescar.Text = "Refrescar"
        Me.btnRefrescar.UseVisualStyleBackColor = True
        '
        'btnCrearAldator
        '
        Me.btnCrearAldator.Location = New System.Drawing.Point(484, 8)
        Me.btnCrearAldator.Name = "btnCrearAldator"
        Me.btnCrearAldator.Size = New System.Drawing.Size(112, 34)
        Me.btnCrearAldator.TabIndex = 5
        Me.btnCrearAldator.Text = "Crear ALDATOR"
        Me.btnCrearAldator.UseVisualStyleBackColor = True
        '
        'btnActualizarAldator
        '
        Me.btnActualizarAldator.Location = New System.Drawing.Point(602, 8)
        Me.btnActualizarAldator.Name = "btnActualizarAldator"
        Me.btnActualizarAldator.Size = New System.Drawing.Size(128, 34)
        Me.btnActualizarAldator.TabIndex = 6
        Me.btnActualizarAldator.Text = "Actualizar ALDATOR"
        Me.btnActualizarAldator.UseVisualStyleBackColor = True
        '
        'btnConsultar
        '
        Me.btnConsultar.Location = New System.Drawing.Point(736, 8)
        Me.btnConsultar.Name = "btnConsultar"
        Me.btnConsultar.Size = New System.Drawing.Size(94, 34)
        Me.btnConsultar.TabIndex = 7
        Me.btnConsultar.Text = "Consultar"
        Me.btnConsultar.UseVisualStyleBackColor = True
        '
        'btnAbrirPdf
        '
        Me.btnAbrirPdf.Location = New System.Drawing.Point(836, 8)
        Me.btnAbrirPdf.Name = "btnAbrirPdf"
        Me.btnAbrirPdf.Size = New System.Drawing.Size(112, 34)
        Me.btnAbrirPdf.TabIndex = 8
        Me.btnAbrirPdf.Text = "Abrir PDF/URL"
        Me.btnAbrirPdf.UseVisualStyleBackColor = True
        '
        'btnAbrirEdicion
        '
        Me.btnAbrirEdicion.Location = New System.Drawing.Point(954, 8)
        Me.btnAbrirEdicion.Name = "btnAbrirEdicion"
        Me.btnAbrirEdicion.Size = New System.Drawing.Size(144, 34)
        Me.btnAbrirEdicion.TabIndex = 9
        Me.btnAbrirEdicion.Text = "Enlace transportista"
        Me.btnAbrirEdicion.UseVisualStyleBackColor = True
        '
        'btnVersiones
        '
        Me.btnVersiones.Location = New System.Drawing.Point(1104, 8)
        Me.btnVersiones.Name = "btnVersiones"
        Me.btnVersiones.Size = New System.Drawing.Size(108, 34)
        Me.btnVersiones.TabIndex = 10
        Me.btnVersiones.Text = "Versiones"
        Me.btnVersiones.UseVisualStyleBackColor = True
        '
        'btnServidor
        '
        Me.btnServidor.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnServidor.Location = New System.Drawing.Point(1218, 8)
        Me.btnServidor.Name = "btnServidor"
        Me.btnServidor.Size = New System.Drawing.Size(154, 34)
        Me.btnServidor.TabIndex = 11
        Me.btnServidor.Text = "DeCAs servidor"
        Me.btnServidor.UseVisualStyleBackColor = True
        '
        'btnConfig
        '
        Me.btnConfig.Location = New System.Drawing.Point(1378, 8)
        Me.btnConfig.Name = "btnConfig"
        Me.btnConfig.Size = New System.Drawing.Size(132, 34)
        Me.btnConfig.TabIndex = 12
        Me.btnConfig.Text = "Configuración"
        Me.btnConfig.UseVisualStyleBackColor = True
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colId, Me.colCargador, Me.colRuta, Me.colFecha, Me.colAldatorId, Me.colVersion, Me.colUrl})
        Me.dgv.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "colFormato", .HeaderText = "Formato", .FillWeight = 65})
        Me.dgv.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv.Location = New System.Drawing.Point(0, 52)
        Me.dgv.MultiSelect = False
        Me.dgv.Name = "dgv"
        Me.dgv.ReadOnly = True
        Me.dgv.RowHeadersVisible = False
        Me.dgv.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv.Size = New System.Drawing.Size(1520, 574)
        Me.dgv.TabIndex = 0
        '
        'colId
        '
        Me.colId.FillWeight = 30.0!
        Me.colId.HeaderText = "Id"
        Me.colId.Name = "colId"
        Me.colId.ReadOnly = True
        '
        'colCargador
        '
        Me.colCargador.FillWeight = 130.0!
        Me.colCargador.HeaderText = "Cargador"
        Me.colCargador.Name = "colCargador"
        Me.colCargador.ReadOnly = True
        '
        'colRuta
        '
        Me.colRuta.FillWeight = 130.0!
        Me.colRuta.HeaderText = "Origen -> Destino"
        Me.colRuta.Name = "colRuta"
        Me.colRuta.ReadOnly = True
        '
        'colFecha
        '
        Me.colFecha.FillWeight = 60.0!
        Me.colFecha.HeaderText = "Fecha viaje"
        Me.colFecha.Name = "colFecha"
        Me.colFecha.ReadOnly = True
        '
        'colAldatorId
        '
        Me.colAldatorId.FillWeight = 45.0!
        Me.colAldatorId.HeaderText = "AldaTor id"
        Me.colAldatorId.Name = "colAldatorId"
        Me.colAldatorId.ReadOnly = True
        '
        'colVersion
        '
        Me.colVersion.FillWeight = 45.0!
        Me.colVersion.HeaderText = "Version"
        Me.colVersion.Name = "colVersion"
        Me.colVersion.ReadOnly = True
        '
        'colUrl
        '
        Me.colUrl.FillWeight = 200.0!
        Me.colUrl.HeaderText = "Enlace documento / transportista"
        Me.colUrl.Name = "colUrl"
        Me.colUrl.ReadOnly = True
        '
        'lblEstado
        '
        Me.lblEstado.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblEstado.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblEstado.Location = New System.Drawing.Point(0, 626)
        Me.lblEstado.Name = "lblEstado"
        Me.lblEstado.Padding = New System.Windows.Forms.Padding(6, 0, 0, 0)
        Me.lblEstado.Size = New System.Drawing.Size(1520, 24)
        Me.lblEstado.TabIndex = 2
        Me.lblEstado.Text = "Listo."
        Me.lblEstado.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FrmPrincipal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1520, 650)
        Me.Controls.Add(Me.dgv)
        Me.Controls.Add(Me.pnlBotones)
        Me.Controls.Add(Me.lblEstado)
        Me.MinimumSize = New System.Drawing.Size(1510, 480)
        Me.Name = "FrmPrincipal"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ALDATOR - Ejemplo de integracion (VB.NET + Access)"
        Me.pnlBotones.ResumeLayout(False)
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
