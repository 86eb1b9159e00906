' Main window that lists shipments stored in a local Access database and drives their ALDATOR
' integration. The constructor only resolves the database path; Load creates or opens the
' database, seeds configuration defaults, builds the API client from the stored values and fills
' the grid. Most toolbar handlers read the selected row's id, reload that shipment from the
' database and send NTS-linked shipments to FrmNts. Otherwise they call the API inside
' EjecutarConEspera, write the returned integration fields back and rebuild the grid. _api and
' _origenRegistro are read from stored configuration, so they hold nothing useful until Load has
' called ReconstruirApi.
Imports System.Drawing.Drawing2D
Imports System.Text

Public Class FrmPrincipal
    ''' <summary>
    ''' Assigned once in the constructor and used by every handler for all reads and writes of
    ''' shipments, NTS data and configuration.
    ''' </summary>
    Private ReadOnly _db As AccesoAccess
    ''' <summary>
    ''' Nothing until ReconstruirApi runs. It is replaced with a new instance, not changed in place,
    ''' whenever configuration is reloaded.
    ''' </summary>
    Private _api As AldatorApiClient
    ''' <summary>
    ''' Source tag sent with create and update calls; ReconstruirApi overwrites this initial value
    ''' from stored configuration.
    ''' </summary>
    Private _origenRegistro As String = "APP_ESCRITORIO_ACCESS"

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent because it sets images on the designer-created buttons.
        ConfigurarBotones()
        ' A missing or empty setting falls back to the default file name. A relative path is
        ' resolved against the executable's folder, e.g. "datos\x.accdb" becomes
        ' StartupPath\datos\x.accdb, so the working directory does not matter.
        Dim ruta = System.Configuration.ConfigurationManager.AppSettings("AccessDbPath")
        If String.IsNullOrEmpty(ruta) Then ruta = "AldatorEjemplo.accdb"
        If Not System.IO.Path.IsPathRooted(ruta) Then
            ruta = System.IO.Path.Combine(Application.StartupPath, ruta)
        End If
        ' Only the access object is built here; the file is opened or created later, in Load.
        _db = New AccesoAccess(ruta)
    End Sub

    ''' <summary>
    ''' Reads the stored values, not the app settings, so changes saved through FrmConfig take
    ''' effect the next time this runs.
    ''' </summary>
    Private Sub ReconstruirApi()
        Dim url = _db.GetConfig("ApiBaseUrl", "https://servicio.example/api.php")
        Dim clave = _db.GetConfig("ApiKey", "")
        _origenRegistro = _db.GetConfig("OrigenRegistro", "APP_ESCRITORIO_ACCESS")
        _api = New AldatorApiClient(url, clave)
    End Sub

    Private Sub FrmPrincipal_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Order matters: the database must exist before configuration is seeded, and
        ' ReconstruirApi must run after seeding so it reads the seeded values.
        Try
            _db.AsegurarBaseDatos()
            ' If with two arguments returns the first when it is not Nothing. A missing app
            ' setting therefore uses the literal default, while an empty one is kept as empty.
            _db.SetConfigSiVacio("ApiBaseUrl", If(System.Configuration.ConfigurationManager.AppSettings("ApiBaseUrl"), "https://servicio.example/api.php"))
            _db.SetConfigSiVacio("ApiKey", If(System.Configuration.ConfigurationManager.AppSettings("ApiKey"), ""))
            _db.SetConfigSiVacio("OrigenRegistro", "APP_ESCRITORIO_ACCESS")
            ReconstruirApi()
            Refrescar()
            ' The status line always shows the database path and source. A warning is appended
            ' while the stored key is empty.
            Estado("BD: " & _db.Ruta & "   |   Origen: " & _origenRegistro &
                   If(String.IsNullOrEmpty(_db.GetConfig("ApiKey", "")), "   |   ⚠ Configura la clave (botón Configuración)", ""))
        Catch ex As Exception
            ' A failure stops the sequence, so the steps after the failing one (client, grid,
            ' status) are not performed.
            MessageBox.Show("No se pudo abrir/crear el Access:" & vbCrLf & vbCrLf & ex.Message,
                            "ALDATOR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Refrescar()
        ' Rebuilds every row from the database, which also drops the current selection; callers
        ' that need it reselect with SeleccionarEnvio.
        dgv.Rows.Clear()
        For Each env In _db.ListarEnvios()
            ' One NTS lookup per shipment. A shipment already sent to ALDATOR shows "Habitual".
            ' Otherwise a linked NTS shows "NTS pendiente" or "NTS", an unlinked one with a body
            ' shows "Borrador NTS", and the rest show "Habitual". The URL column uses the NTS
            ' document URL whenever DocId is non-empty.
            Dim nts = _db.ObtenerNts(env.IdEnvio)
            ' The cell order must match the designer columns: Id, Cargador, Ruta, Fecha, AldatorId,
            ' Version, Url, then the added Formato. Only multi-leg shipments get a prefix, e.g. 3
            ' legs gives "[3 tramos] A → B".
            dgv.Rows.Add(env.IdEnvio, env.CargadorNombre, If(env.NumeroTramos > 1, "[" & env.NumeroTramos & " tramos] ", "") & env.Origen & " → " & env.Destino,
                          If(env.FechaTransporte.HasValue, env.FechaTransporte.Value.ToString("dd/MM/yyyy"), "(futuro)"),
                          If(env.AldatorId.HasValue, env.AldatorId.Value.ToString(), ""),
                          If(env.AldatorVersion.HasValue, "v" & env.AldatorVersion.Value.ToString(), ""),
                          If(nts.DocId <> "", nts.UrlDocumento, env.AldatorUrlEdicion),
                          If(env.EnviadoAAldator, "Habitual", If(nts.Vinculado, If(nts.Pendiente, "NTS pendiente", "NTS"), If(nts.Cuerpo <> "", "Borrador NTS", "Habitual"))))
        Next
    End Sub

    Private Function IdSeleccionado() As Integer
        ' 0 means "nothing selected" to every caller, so shipment ids are treated as nonzero. The
        ' id comes from the first (Id) cell.
        If dgv.CurrentRow Is Nothing Then Return 0
        Return CInt(dgv.CurrentRow.Cells(0).Value)
    End Function

    Private Sub SeleccionarEnvio(idEnvio As Integer)
        ' Stops at the first row whose Id matches and makes it current, so IdSeleccionado then
        ' returns it; no match leaves the selection unchanged.
        For Each fila As DataGridViewRow In dgv.Rows
            If CInt(fila.Cells(0).Value) = idEnvio Then
                fila.Selected = True
                dgv.CurrentCell = fila.Cells(0)
                Return
            End If
        Next
    End Sub

    Private Sub Estado(msg As String)
        lblEstado.Text = msg
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        ' A fresh Envio is edited and saved only when the dialog returns OK; cancelling discards
        ' it.
        Using f As New FrmEnvio(New Envio())
            If f.ShowDialog(Me) = DialogResult.OK Then
                _db.GuardarEnvio(f.Envio)
                Refrescar()
                Estado("Envío creado en el Access.")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Also wired to the grid's double-click. The shipment is reloaded from the database instead of
    ''' being read from the grid cells.
    ''' </summary>
    Private Sub btnEditar_Click(sender As Object, e As EventArgs) Handles btnEditar.Click, dgv.DoubleClick
        Dim id = IdSeleccionado(): If id = 0 Then Return
        Dim env = _db.ObtenerEnvio(id): If env Is Nothing Then Return
        If AbrirNtsSiVinculado(env) Then Return
        Using f As New FrmEnvio(env)
            If f.ShowDialog(Me) = DialogResult.OK Then
                _db.GuardarEnvio(f.Envio)
                Refrescar()
                Estado("Envío #" & id & " modificado en el Access.")
            End If
        End Using
    End Sub

    Private Sub btnDuplicar_Click(sender As Object, e As EventArgs) Handles btnDuplicar.Click
        Dim id = IdSeleccionado(): If id = 0 Then Return
        ' DuplicarEnvio reports failure as 0. On success the copy is selected, so the next button
        ' acts on the copy and not on the original.
        Dim nuevoId = _db.DuplicarEnvio(id)
        If nuevoId = 0 Then
            MessageBox.Show("No se ha podido duplicar el envío seleccionado.",
                            "ALDATOR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Refrescar()
        SeleccionarEnvio(nuevoId)
        Estado("Envío #" & id & " duplicado como envío #" & nuevoId & ". Sin vinculación previa con ALDATOR.")
    End Sub

    Private Sub btnBorrar_Click(sender As Object, e As EventArgs) Handles btnBorrar.Click
        Dim id = IdSeleccionado(): If id = 0 Then Return
        ' Deletion is refused while an NTS submission is pending; otherwise the user must confirm.
        If _db.ObtenerNts(id).Pendiente Then
            MessageBox.Show("Resuelva primero el envio NTS pendiente desde FORMATO NTS alternativo.", "ALDATOR") : Return
        End If
        If MessageBox.Show("¿Borrar el envío #" & id & " del Access?",
                           "ALDATOR", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            _db.BorrarEnvio(id)
            Refrescar()
            Estado("Envío #" & id & " borrado.")
        End If
    End Sub

    Private Sub btnRefrescar_Click(sender As Object, e As EventArgs) Handles btnRefrescar.Click
        Refrescar()
    End Sub

    Private Sub btnNts_Click(sender As Object, e As EventArgs) Handles btnNts.Click
        ' Opens the NTS dialog for any selected shipment, linked or not, unlike
        ' AbrirNtsSiVinculado.
        Dim id = IdSeleccionado()
        If id = 0 Then Return
        AbrirNts(_db.ObtenerEnvio(id))
    End Sub

    Private Sub AbrirNts(env As Envio)
        ' Running the dialog inside EjecutarConEspera turns any exception from it, or from the
        ' refresh, into a message box. The shipment is reselected because Refrescar clears the
        ' selection.
        EjecutarConEspera(Sub()
                              Using f As New FrmNts(_db, _api, env)
                                  f.ShowDialog(Me)
                              End Using
                              Refrescar()
                              SeleccionarEnvio(env.IdEnvio)
                          End Sub)
    End Sub

    ''' <summary>
    ''' Shipments linked to NTS are handled only through FrmNts. Callers return immediately when
    ''' this returns True, so the usual ALDATOR action never runs for them.
    ''' </summary>
    Private Function AbrirNtsSiVinculado(env As Envio) As Boolean
        ' A Nothing shipment returns False, so the caller goes on to its own checks.
        If env Is Nothing OrElse Not _db.ObtenerNts(env.IdEnvio).Vinculado Then Return False
        AbrirNts(env)
        Return True
    End Function

    Private Sub btnCrearAldator_Click(sender As Object, e As EventArgs) Handles btnCrearAldator.Click
        Dim id = IdSeleccionado(): If id = 0 Then Return
        Dim env = _db.ObtenerEnvio(id)
        If AbrirNtsSiVinculado(env) Then Return
        ' Any answer other than Yes cancels. Creating again stores the new idAldator and token over
        ' the old ones.
        If env.EnviadoAAldator AndAlso
           MessageBox.Show("Este envío ya tiene un AldaTor (idAldator " & env.AldatorId.Value & "). ¿Crear otro nuevo igualmente?",
                           "ALDATOR", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        EjecutarConEspera(Sub()
                              ' The local id is sent as the external reference, e.g. shipment 42
                              ' sends "42". On success every integration field from the response
                              ' is stored, and the status line says whether a PDF was produced.
                              Dim r = _api.Crear(env, _origenRegistro, env.IdEnvio.ToString())
                              If r.Ok Then
                                  _db.GuardarIntegracion(id, r.IdAldator, r.Token, r.UrlDocumento, r.UrlEdicion, r.EstadoCumplimentacion, r.FechaFinalizacion, r.NumVersion)
                                  Refrescar()
                                  Dim textoVersion = If(r.NumVersion.HasValue, "v" & r.NumVersion.Value.ToString(), "sin versión")
                                  Estado("Creado en ALDATOR: idAldator " & If(r.IdAldator.HasValue, r.IdAldator.Value.ToString(), "?") & " · " & textoVersion &
                                         If(r.Pdf, " · PDF generado", " · SIN PDF (viaje futuro: falta la fecha de viaje)"))
                              Else
                                  MostrarError("crear", r.Error, r.RawJson)
                              End If
                          End Sub)
    End Sub

    Private Sub btnActualizarAldator_Click(sender As Object, e As EventArgs) Handles btnActualizarAldator.Click
        Dim id = IdSeleccionado(): If id = 0 Then Return
        Dim env = _db.ObtenerEnvio(id)
        If AbrirNtsSiVinculado(env) Then Return
        ' Update needs a shipment already created in ALDATOR; the stored idAldator identifies the
        ' document to revise.
        If Not env.EnviadoAAldator Then
            MessageBox.Show("Primero crea el AldaTor (botón 'Crear en ALDATOR').", "ALDATOR", MessageBoxButtons.OK, MessageBoxIcon.Information) : Return
        End If

        EjecutarConEspera(Sub()
                              ' Sends the current local data under the stored idAldator. A
                              ' response without a version number is reported as a future trip.
                              Dim r = _api.Actualizar(env.AldatorId.Value, env, _origenRegistro, env.IdEnvio.ToString())
                              If r.Ok Then
                                  _db.GuardarIntegracion(id, r.IdAldator, r.Token, r.UrlDocumento, r.UrlEdicion, r.EstadoCumplimentacion, r.FechaFinalizacion, r.NumVersion)
                                  Refrescar()
                                  Dim textoVersion = If(r.NumVersion.HasValue, "nueva versión v" & r.NumVersion.Value.ToString(), "sin versión (viaje futuro)")
                                  Estado("Actualizado en ALDATOR: idAldator " & env.AldatorId.Value & " · " & textoVersion)
                              Else
                                  MostrarError("actualizar", r.Error, r.RawJson)
                              End If
                          End Sub)
    End Sub

    Private Sub btnConsultar_Click(sender As Object, e As EventArgs) Handles btnConsultar.Click
        Dim id = IdSeleccionado(): If id = 0 Then Return
        Dim env = _db.ObtenerEnvio(id)
        If AbrirNtsSiVinculado(env) Then Return
        If Not env.EnviadoAAldator Then
            MessageBox.Show("Este envío aún no se ha creado en ALDATOR.", "ALDATOR", MessageBoxButtons.OK, MessageBoxIcon.Information) : Return
        End If

        EjecutarConEspera(Sub()
                              ' A read-only query. Stored fields are refreshed from the response,
                              ' but the locally stored token is written back in place of any token
                              ' in the response.
                              Dim r = _api.Consultar(env.AldatorId.Value)
                              If Not r.Ok Then
                                  MostrarError("consultar", r.Error, r.RawJson) : Return
                              End If
                              _db.GuardarIntegracion(id, r.IdAldator, env.AldatorToken, r.UrlDocumento, r.UrlEdicion, r.EstadoCumplimentacion, r.FechaFinalizacion, r.NumVersion)
                              Refrescar()

                              ' Informe del estado en ALDATOR (incluye el desglose por tramos).
                              Dim sb As New System.Text.StringBuilder()
                              ' Missing strings fall back to placeholders through If(x, y). The
                              ' state line joins whichever flags are set, e.g. Terminado with
                              ' delivery note 123 gives "TERMINADO ALBARANADO(123)", and it stays
                              ' empty when none are set.
                              sb.AppendLine("idAldator: " & r.IdAldator.Value)
                              sb.AppendLine("Versión: v" & If(Not r.NumVersion.HasValue, "-", r.NumVersion.Value.ToString()))
                              sb.AppendLine("Fecha transporte: " & If(r.FechaTransporte, "(futuro)"))
                              sb.AppendLine("Estado: " & If(r.Anulado, "ANULADO ", "") & If(r.Terminado, "TERMINADO ", "") & If(r.Albaranado, "ALBARANADO(" & r.NumAlbaran & ")", ""))
                              sb.AppendLine("Documento: " & If(r.UrlDocumento, "(todavía sin PDF)"))
                              sb.AppendLine("Cumplimentación: " & If(r.EstadoCumplimentacion, "sin enlace"))
                              sb.AppendLine("Enlace transportista: " & If(r.UrlEdicion, "(sin enlace)"))
                              If Not String.IsNullOrWhiteSpace(r.FechaFinalizacion) Then
                                  sb.AppendLine("Finalizado: " & r.FechaFinalizacion)
                              End If
                              sb.AppendLine()
                              sb.AppendLine("Tramos en ALDATOR: " & r.NumeroEnvios)
                              ' Each leg is listed by its Orden with "?" for a missing origin or
                              ' destination; a reference is shown in brackets only when it is not
                              ' blank. Item quantity with its unit, and weight in kg, appear only
                              ' when they have values.
                              For Each tramo In r.Tramos
                                  sb.AppendLine("  " & tramo.Orden & ". " & If(tramo.Origen, "?") & " → " & If(tramo.Destino, "?") & If(String.IsNullOrWhiteSpace(tramo.Referencia), "", "  [" & tramo.Referencia & "]"))
                                  For Each lin In tramo.Lineas
                                      sb.AppendLine("      · " & lin.Descripcion & If(lin.Cantidad.HasValue, "  " & lin.Cantidad.Value.ToString() & " " & lin.Unidad, "") & If(lin.PesoKg.HasValue, "  " & lin.PesoKg.Value.ToString() & " kg", ""))
                                  Next
                              Next
                              MessageBox.Show(sb.ToString(), "Estado del AldaTor en ALDATOR", MessageBoxButtons.OK, MessageBoxIcon.Information)
                          End Sub)
    End Sub

    Private Sub btnAbrirEdicion_Click(sender As Object, e As EventArgs) Handles btnAbrirEdicion.Click
        Dim id = IdSeleccionado(): If id = 0 Then Return
        Dim env = _db.ObtenerEnvio(id)
        If AbrirNtsSiVinculado(env) Then Return
        If env Is Nothing OrElse Not env.EnviadoAAldator Then
            MessageBox.Show("Este envío aún no se ha creado en ALDATOR.", "ALDATOR", MessageBoxButtons.OK, MessageBoxIcon.Information) : Return
        End If
        EjecutarConEspera(Sub()
                              ' Asks for a link in the shipment's own editing mode. The token
                              ' falls back to the stored one when the response has none, and the
                              ' link opens only if the returned URL is not blank.
                              Dim r = _api.ObtenerEnlaceEdicion(env.AldatorId.Value, env.ModoEdicionTransportista)
                              If Not r.Ok Then
                                  MostrarError("obtener enlace", r.Error, r.RawJson)
                                  Return
                              End If
                              _db.GuardarIntegracion(id, r.IdAldator, If(r.Token, env.AldatorToken), r.UrlDocumento, r.UrlEdicion, r.EstadoCumplimentacion, r.FechaFinalizacion, r.NumVersion)
                              Refrescar()
                              If Not String.IsNullOrWhiteSpace(r.UrlEdicion) Then Process.Start(r.UrlEdicion)
                          End Sub)
    End Sub

    Private Sub btnAbrirPdf_Click(sender As Object, e As EventArgs) Handles btnAbrirPdf.Click
        Dim id = IdSeleccionado(): If id = 0 Then Return
        Dim env = _db.ObtenerEnvio(id)
        Dim nts = _db.ObtenerNts(id)
        ' An NTS document URL takes precedence over the ALDATOR URL. This handler does not redirect
        ' linked shipments to FrmNts.
        If nts.UrlDocumento <> "" Then
            Process.Start(nts.UrlDocumento)
            Return
        End If
        ' Without an NTS document URL the stored ALDATOR PDF URL is used; with neither, the user
        ' is told no URL exists yet.
        If String.IsNullOrEmpty(env.AldatorUrl) Then
            MessageBox.Show("Este envío no tiene URL de ALDATOR todavía.", "ALDATOR",
                            MessageBoxButtons.OK, MessageBoxIcon.Information) : Return
        End If
        Process.Start(env.AldatorUrl)
    End Sub

    Private Sub btnVersiones_Click(sender As Object, e As EventArgs) Handles btnVersiones.Click
        Dim id = IdSeleccionado(): If id = 0 Then Return
        Dim env = _db.ObtenerEnvio(id)
        If AbrirNtsSiVinculado(env) Then Return
        If env Is Nothing OrElse Not env.EnviadoAAldator Then
            MessageBox.Show("Este envío aún no se ha creado en ALDATOR.", "ALDATOR", MessageBoxButtons.OK, MessageBoxIcon.Information) : Return
        End If
        ' The versions dialog gets the current client and idAldator directly, without the wait
        ' wrapper.
        Using f As New FrmVersiones(_api, env.AldatorId.Value)
            f.ShowDialog(Me)
        End Using
    End Sub

    Private Sub btnServidor_Click(sender As Object, e As EventArgs) Handles btnServidor.Click
        ' Receives the client as last built by ReconstruirApi, with its URL and key.
        Using f As New FrmServidor(_api)
            f.ShowDialog(Me)
        End Using
    End Sub

    Private Sub btnConfig_Click(sender As Object, e As EventArgs) Handles btnConfig.Click
        Using f As New FrmConfig(_db)
            ' The client and source are rebuilt only when the dialog is accepted; on cancel the
            ' current client stays in use.
            If f.ShowDialog(Me) = DialogResult.OK Then
                ReconstruirApi()
                Estado("Configuración guardada. Origen: " & _origenRegistro)
            End If
        End Using
    End Sub

    Private Sub ConfigurarBotones()
        ' Each button gets a drawn glyph icon. The create and NTS buttons share "↑", and the two
        ' edit buttons share "✎"; only colour tells them apart.
        ConfigurarBoton(btnNuevo, "+", Color.SeaGreen)
        ConfigurarBoton(btnEditar, "✎", Color.SteelBlue)
        ConfigurarBoton(btnDuplicar, "⧉", Color.MediumPurple)
        ConfigurarBoton(btnBorrar, "×", Color.Firebrick)
        ConfigurarBoton(btnRefrescar, "↻", Color.SteelBlue)
        ConfigurarBoton(btnCrearAldator, "↑", Color.SeaGreen)
        ConfigurarBoton(btnActualizarAldator, "⇧", Color.DarkOrange)
        ConfigurarBoton(btnConsultar, "?", Color.DimGray)
        ConfigurarBoton(btnAbrirPdf, "↗", Color.SteelBlue)
        ConfigurarBoton(btnAbrirEdicion, "✎", Color.DarkGoldenrod)
        ConfigurarBoton(btnVersiones, "≡", Color.Teal)
        ConfigurarBoton(btnServidor, "☁", Color.SteelBlue)
        ConfigurarBoton(btnConfig, "⚙", Color.DimGray)
        ConfigurarBoton(btnNts, "↑", Color.Teal)
    End Sub

    Private Shared Sub ConfigurarBoton(boton As Button, simbolo As String, color As Color)
        ' The icon sits at the left, before the caption, with 2-pixel side padding.
        boton.Image = CrearIcono(simbolo, color)
        boton.ImageAlign = ContentAlignment.MiddleLeft
        boton.TextImageRelation = TextImageRelation.ImageBeforeText
        boton.Padding = New Padding(2, 0, 2, 0)
    End Sub

    Private Shared Function CrearIcono(simbolo As String, color As Color) As Bitmap
        ' Draws the symbol centred in an 18×18 bitmap with anti-aliasing. The graphics, font,
        ' brush and format are disposed here; the bitmap is returned to be kept as the button's
        ' image.
        Dim icono As New Bitmap(18, 18)
        Using lienzo As Graphics = Graphics.FromImage(icono)
            lienzo.SmoothingMode = SmoothingMode.AntiAlias
            lienzo.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit

            Using fuente As New Font("Segoe UI Symbol", 10.0F, FontStyle.Bold, GraphicsUnit.Point)
                Using brocha As New SolidBrush(color)
                    Using formato As New StringFormat With {
                        .Alignment = StringAlignment.Center,
                        .LineAlignment = StringAlignment.Center
                    }
                        lienzo.DrawString(simbolo, fuente, brocha, New RectangleF(0, 0, 18, 18), formato)
                    End Using
                End Using
            End Using
        End Using
        Return icono
    End Function

    ''' <summary>
    ''' Runs synchronously on the UI thread. Any exception, including database errors from the
    ''' action, is reported as a ALDATOR communication error. The cursor is reset in Finally either
    ''' way.
    ''' </summary>
    Private Sub EjecutarConEspera(accion As Action)
        Try
            ' The wait cursor is set inside Try, so Finally restores the default cursor even when
            ' the action throws.
            Cursor = Cursors.WaitCursor
            accion()
        Catch ex As Exception
            MessageBox.Show("Error de comunicación con ALDATOR:" & vbCrLf & vbCrLf & ex.Message,
                            "ALDATOR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub MostrarError(op As String, mensaje As String, raw As String)
        ' Used when the API answers but rejects the operation (Ok is False), as opposed to
        ' exceptions, which EjecutarConEspera reports. A Nothing message shows "(sin mensaje)",
        ' and the raw response is appended for diagnosis.
        MessageBox.Show("ALDATOR rechazó la operación '" & op & "':" & vbCrLf & vbCrLf &
                        (If(mensaje, "(sin mensaje)")) & vbCrLf & vbCrLf &
                        "Respuesta: " & raw, "ALDATOR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

End Class
