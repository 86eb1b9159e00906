<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmNts
    Inherits System.Windows.Forms.Form
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Text = "FORMATO NTS alternativo"
        Font = New Drawing.Font("Segoe UI", 9.0!)
        ClientSize = New Drawing.Size(1000, 720)
        MinimumSize = New Drawing.Size(740, 500)
        StartPosition = FormStartPosition.CenterParent
        AutoScaleMode = AutoScaleMode.Font

        Dim principal As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 4, .Padding = New Padding(12)}
        principal.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        principal.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        principal.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        principal.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        principal.RowStyles.Add(New RowStyle(SizeType.Absolute, 54))

        Dim acciones As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoSize = True, .WrapContents = True}
        btnImportar = New Button With {.Text = "Importar JSON", .Width = 116, .Height = 34}
        btnExportar = New Button With {.Text = "Exportar JSON", .Width = 116, .Height = 34}
        btnGuardar = New Button With {.Text = "Guardar borrador", .Width = 132, .Height = 34}
        btnEnviar = New Button With {.Text = "Enviar NTS", .Width = 120, .Height = 34}
        btnSustituir = New Button With {.Text = "Preparar sustitucion", .Width = 152, .Height = 34}
        btnPdf = New Button With {.Text = "Abrir PDF", .Width = 92, .Height = 34}
        btnGuia = New Button With {.Text = "Documentacion", .Width = 120, .Height = 34}
        acciones.Controls.AddRange(New Control() {btnImportar, btnExportar, btnGuardar, btnEnviar, btnSustituir, btnPdf, btnGuia})

        lblDocumento = New Label With {.Dock = DockStyle.Fill, .AutoSize = True, .Padding = New Padding(0, 8, 0, 10)}
        tabs = New TabControl With {.Dock = DockStyle.Fill}
        Dim jsonTab As New TabPage("JSON del documento")
        Dim respuestaTab As New TabPage("Respuesta del servidor")
        txtJson = New TextBox With {
            .Name = "txtJson",
            .Multiline = True,
            .AcceptsTab = True,
            .AcceptsReturn = True,
            .ScrollBars = ScrollBars.Both,
            .WordWrap = False,
            .Dock = DockStyle.Fill,
            .Font = New Drawing.Font("Consolas", 10.0!),
            .MaxLength = 2097152
        }
        txtRespuesta = New TextBox With {
            .Multiline = True,
            .ReadOnly = True,
            .ScrollBars = ScrollBars.Both,
            .WordWrap = False,
            .Dock = DockStyle.Fill,
            .Font = New Drawing.Font("Consolas", 10.0!)
        }
        jsonTab.Controls.Add(txtJson)
        respuestaTab.Controls.Add(txtRespuesta)
        tabs.TabPages.AddRange(New TabPage() {jsonTab, respuestaTab})

        lblEstado = New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(0, 8, 0, 0), .AutoEllipsis = True}
        principal.Controls.Add(acciones, 0, 0)
        principal.Controls.Add(lblDocumento, 0, 1)
        principal.Controls.Add(tabs, 0, 2)
        principal.Controls.Add(lblEstado, 0, 3)
        Controls.Add(principal)
    End Sub

    Friend WithEvents txtJson As TextBox
    Friend WithEvents txtRespuesta As TextBox
    Friend WithEvents btnImportar As Button
    Friend WithEvents btnExportar As Button
    Friend WithEvents btnGuardar As Button
    Friend WithEvents btnEnviar As Button
    Friend WithEvents btnSustituir As Button
    Friend WithEvents btnPdf As Button
    Friend WithEvents btnGuia As Button
    Friend WithEvents lblEstado As Label
    Friend WithEvents lblDocumento As Label
    Friend WithEvents tabs As TabControl
End Class
