<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfig
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblUrl As System.Windows.Forms.Label
    Friend WithEvents txtUrl As System.Windows.Forms.TextBox
    Friend WithEvents lblApiKey As System.Windows.Forms.Label
    Friend WithEvents txtApiKey As System.Windows.Forms.TextBox
    Friend WithEvents lblOrigen As System.Windows.Forms.Label
    Friend WithEvents txtOrigen As System.Windows.Forms.TextBox
    Friend WithEvents lblAyuda As System.Windows.Forms.Label
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button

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
        Me.lblUrl = New System.Windows.Forms.Label()
        Me.txtUrl = New System.Windows.Forms.TextBox()
        Me.lblApiKey = New System.Windows.Forms.Label()
        Me.txtApiKey = New System.Windows.Forms.TextBox()
        Me.lblOrigen = New System.Windows.Forms.Label()
        Me.txtOrigen = New System.Windows.Forms.TextBox()
        Me.lblAyuda = New System.Windows.Forms.Label()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        '
        'lblUrl
        '
        Me.lblUrl.AutoSize = True
        Me.lblUrl.SetBounds(12, 18, 130, 18)
        Me.lblUrl.Text = "URL de la API"
        '
        'txtUrl
        '
        Me.txtUrl.SetBounds(150, 15, 420, 22)
        '
        'lblApiKey
        '
        Me.lblApiKey.AutoSize = True
        Me.lblApiKey.SetBounds(12, 50, 130, 18)
        Me.lblApiKey.Text = "Clave de API"
        '
        'txtApiKey
        '
        Me.txtApiKey.SetBounds(150, 47, 420, 22)
        '
        'lblOrigen
        '
        Me.lblOrigen.AutoSize = True
        Me.lblOrigen.SetBounds(12, 82, 130, 18)
        Me.lblOrigen.Text = "Origen (este sistema)"
        '
        'txtOrigen
        '
        Me.txtOrigen.SetBounds(150, 79, 420, 22)
        '
        'lblAyuda
        '
        Me.lblAyuda.SetBounds(150, 106, 420, 54)
        Me.lblAyuda.ForeColor = System.Drawing.Color.DimGray
        Me.lblAyuda.Text = "La clave se obtiene en el panel de administración de ALDATOR (botón ""API""). El ""Ori" &
    "gen"" identifica a este sistema en el servidor (se guarda junto a cada AldaTor como " &
    "clave de enlace con el id del Access)."
        '
        'btnGuardar
        '
        Me.btnGuardar.Text = "Guardar"
        Me.btnGuardar.SetBounds(384, 172, 90, 30)
        '
        'btnCancelar
        '
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.SetBounds(480, 172, 90, 30)
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'FrmConfig
        '
        Me.AcceptButton = Me.btnGuardar
        Me.CancelButton = Me.btnCancelar
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 216)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configuración"
        Me.Controls.Add(Me.lblUrl)
        Me.Controls.Add(Me.txtUrl)
        Me.Controls.Add(Me.lblApiKey)
        Me.Controls.Add(Me.txtApiKey)
        Me.Controls.Add(Me.lblOrigen)
        Me.Controls.Add(Me.txtOrigen)
        Me.Controls.Add(Me.lblAyuda)
        Me.Controls.Add(Me.btnGuardar)
        Me.Controls.Add(Me.btnCancelar)

    End Sub

End Class
