' Stores shipments, their legs and load lines in a Microsoft Access file through OLE DB, along
' with a key/value configuration table and one document-state row per shipment. AsegurarBaseDatos
' must run first: it creates the file if it is missing, creates or migrates the tables, and seeds
' two sample shipments when the Envio table is empty. Every public method opens its own
' short-lived connection through AbrirConexion, and the ACE provider that first succeeds is
' remembered in _proveedor for all later calls. GuardarEnvio replaces a shipment's legs and lines
' inside one transaction, and ObtenerEnvio rebuilds the same tree when reading. GuardarNts guards
' the document-state row with a revision counter.
Imports System.Data.OleDb
Imports System.IO
Imports System.Runtime.InteropServices

Public Class AccesoAccess

    ''' <summary>
    ''' Path to the .accdb file, fixed at construction. It is used both as the OLE DB Data Source
    ''' and for the File.Exists and File.Delete checks.
    ''' </summary>
    Private ReadOnly _ruta As String
    ' Proveedor con el que se consiguió abrir o crear el Access. Se fija de
    ' forma perezosa (ver AbrirConexion y CrearFicheroVacio).
    Private _proveedor As String

    ' Proveedores probados en orden (ACE 12 y luego ACE 16) al abrir el Access
    ' y al crear el fichero si no existe. El primero que funcione queda fijado.
    Private Shared ReadOnly ProveedoresPosibles() As String = {
        "Microsoft.ACE.OLEDB.12.0",
        "Microsoft.ACE.OLEDB.16.0"}

    ''' <summary>
    ''' Only records the path. Nothing touches the file until AsegurarBaseDatos or a data method
    ''' opens a connection.
    ''' </summary>
    Public Sub New(rutaAccdb As String)
        _ruta = rutaAccdb
    End Sub

    Public ReadOnly Property Ruta() As String
        Get
            Return _ruta
        End Get
    End Property

    ''' <summary>
    ''' For a provider "Microsoft.ACE.OLEDB.12.0" and a path C:\datos\envios.accdb, this yields
    ''' "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=C:\datos\envios.accdb;". ADOX Create uses the
    ''' same string.
    ''' </summary>
    Private Function CadenaConexion(proveedor As String) As String
        Return "Provider=" & proveedor & ";Data Source=" & _ruta & ";"
    End Function

    ' Abre la conexión. Si el proveedor con el que se creó o se validó el
    ' fichero ya se conoce, se usa directamente (sin volver a probar todos
    ' los proveedores). Si no, los prueba en orden y se queda fijado el
    ' primero que funciona.
    Private Function AbrirConexion() As OleDbConnection
        ' Once a provider is pinned, a failure to open is not retried with the other providers and
        ' the raw OLE DB exception reaches the caller.
        If _proveedor IsNot Nothing Then
            Dim directa As New OleDbConnection(CadenaConexion(_proveedor))
            directa.Open()
            Return directa
        End If

        ' Keeps only the last failure, so the final message describes the 16.0 provider's error
        ' when both fail.
        Dim ultimoError As Exception = Nothing
        For Each prov In ProveedoresPosibles
            Try
                Dim cn As New OleDbConnection(CadenaConexion(prov))
                cn.Open()
                ' The provider is pinned only after Open succeeds, so a failed probe never leaves
                ' a half-set provider behind.
                _proveedor = prov
                Return cn
            Catch ex As Exception
                ultimoError = ex
            End Try
        Next

        ' IntPtr.Size is 8 in a 64-bit process and 4 in a 32-bit one, so the message names the
        ' bitness of the engine that must be installed to match the running process.
        Throw New Exception("No se pudo abrir el Access. Compruebe que Microsoft Access Database Engine (ACE OLE DB) de " & If(IntPtr.Size = 8, "64", "32") & " bits está instalado. Detalle: " & If(ultimoError IsNot Nothing, ultimoError.Message, ""))
    End Function

    ' Crea la BD si no existe y genera las tablas que falten.
    ' Idempotente: se puede llamar en cada arranque. Pensado para
    ' instalación "plug and play" sin script SQL externo.
    Public Sub AsegurarBaseDatos()
        ' The order matters. Creating the file pins the provider, the tables must exist before
        ' SembrarSiVacio counts rows in Envio, and the new columns must be in place before any
        ' read that uses them.
        If Not File.Exists(_ruta) Then CrearFicheroVacio()
        CrearTablasSiFaltan()
        SembrarSiVacio()
    End Sub

    Private Sub CrearFicheroVacio()
        Dim ultimoError As Exception = Nothing
        For Each prov In ProveedoresPosibles
            Try
                ' Creación del fichero vía ADOX (las tablas se crean después
                ' con OLE DB). El primer proveedor que cree el fichero queda
                ' fijado para las siguientes conexiones.
                Dim tCat As Type = Type.GetTypeFromProgID("ADOX.Catalog")
                ' GetTypeFromProgID returns Nothing for an unregistered ProgID, so this throws
                ' explicitly, and the Catch below moves on to the next provider.
                If tCat Is Nothing Then Throw New Exception("ADOX.Catalog no está registrado (instala MDAC/ADO).")
                Dim cat As Object = Activator.CreateInstance(tCat)
                ' Late-bound call to Catalog.Create with the full connection string. InvokeMember
                ' wraps any COM failure in a TargetInvocationException, which is why the final
                ' message uses GetBaseException.
                tCat.InvokeMember("Create", Reflection.BindingFlags.InvokeMethod, Nothing, cat, New Object() {CadenaConexion(prov)})
                ' Releases the COM catalog at once, so it does not wait for garbage collection
                ' before the provider's handle on the new file is dropped.
                Marshal.ReleaseComObject(cat)
                ' Pins the provider that created the file, so the following AbrirConexion call
                ' opens directly without probing.
                _proveedor = prov
                Return
            Catch ex As Exception
                ultimoError = ex
                ' Si el fichero llegó a crearse pero algo falló después, se
                ' borra para que el siguiente proveedor pueda intentarlo
                ' limpiamente.
                If File.Exists(_ruta) Then File.Delete(_ruta)
            End Try
        Next
        Throw New Exception("No se pudo crear el fichero Access (ADOX/ACE de " & If(IntPtr.Size = 8, "64", "32") & " bits). Detalle: " & If(ultimoError IsNot Nothing, ultimoError.GetBaseException().Message, ""))
    End Sub

    Private Sub CrearTablasSiFaltan()
        Using cn = AbrirConexion()
            ' The table-name set is case-insensitive, so "envio" and "Envio" both match.
            Dim existentes = TablasExistentes(cn)

            ' Si quedó la tabla Envio antigua (sin tramos, sin líneas o sin
            ' IdTramo en las líneas), se elimina para recrearla con el
            ' esquema actual.
            If existentes.Contains("Envio") Then
                Dim tieneTramos = existentes.Contains("EnvioTramo")
                Dim tieneLineas = existentes.Contains("EnvioLinea")
                ' OrElse short-circuits, so the column check on EnvioLinea runs only when that
                ' table exists. Any missing piece rebuilds all three tables, and every shipment,
                ' leg and line stored in them is lost.
                If Not tieneTramos OrElse Not tieneLineas OrElse Not ColumnasExistentes(cn, "EnvioLinea").Contains("IdTramo") Then
                    ' Children are dropped before Envio, and each table is dropped only if it was
                    ' found, because DROP TABLE on a missing table would throw.
                    If tieneLineas Then Ejecutar(cn, "DROP TABLE EnvioLinea")
                    If tieneTramos Then Ejecutar(cn, "DROP TABLE EnvioTramo")
                    Ejecutar(cn, "DROP TABLE Envio")
                    ' The set is refreshed after the drops, so the CREATE steps below see the
                    ' dropped tables as missing and recreate them.
                    existentes = TablasExistentes(cn)
                End If
            End If

            ' The integration columns (Aldator*) are created here with the table. GuardarEnvio
            ' never writes them; only GuardarIntegracion does.
            If Not existentes.Contains("Envio") Then
                Ejecutar(cn, "CREATE TABLE Envio ( IdEnvio AUTOINCREMENT CONSTRAINT PK_Envio PRIMARY KEY, " &
                    "CargadorNombre TEXT(150), CargadorNif TEXT(20), CargadorDomicilio TEXT(200), " &
                    "TransportistaNombre TEXT(150), TransportistaNif TEXT(20), Origen TEXT(150), Destino TEXT(150), " &
                    "FechaTransporte DATETIME, MatriculaTractora TEXT(15), MatriculaRemolque TEXT(15), " &
                    "Observaciones MEMO, NumAlbaran TEXT(30), ModoEdicionTransportista TEXT(20), AldatorId LONG, AldatorToken TEXT(32), AldatorUrl TEXT(255), " &
                    "AldatorUrlEdicion TEXT(255), AldatorEstadoCumplimentacion TEXT(20), AldatorFechaFinalizacion DATETIME, " &
                    "AldatorVersion LONG, AldatorEnviadoEl DATETIME )")
            End If

            ' Adds the four columns that older Envio tables may lack. On a table just created
            ' above all four already exist, so no ALTER runs.
            Dim colsEnvioActuales = ColumnasExistentes(cn, "Envio")
            If Not colsEnvioActuales.Contains("ModoEdicionTransportista") Then
                Ejecutar(cn, "ALTER TABLE Envio ADD COLUMN ModoEdicionTransportista TEXT(20)")
            End If
            If Not colsEnvioActuales.Contains("AldatorUrlEdicion") Then
                Ejecutar(cn, "ALTER TABLE Envio ADD COLUMN AldatorUrlEdicion TEXT(255)")
            End If
            If Not colsEnvioActuales.Contains("AldatorEstadoCumplimentacion") Then
                Ejecutar(cn, "ALTER TABLE Envio ADD COLUMN AldatorEstadoCumplimentacion TEXT(20)")
            End If
            If Not colsEnvioActuales.Contains("AldatorFechaFinalizacion") Then
                Ejecutar(cn, "ALTER TABLE Envio ADD COLUMN AldatorFechaFinalizacion DATETIME")
            End If

            If Not existentes.Contains("EnvioTramo") Then
                ' No foreign keys are declared. Legs are tied to their shipment only by the
                ' IdEnvio value, so every delete path has to clear them explicitly.
                Ejecutar(cn, "CREATE TABLE EnvioTramo ( IdTramo AUTOINCREMENT CONSTRAINT PK_EnvioTramo PRIMARY KEY, " &
                    "IdEnvio LONG, Orden LONG, Origen TEXT(150), Destino TEXT(150), Referencia TEXT(100), Observaciones MEMO )")
            End If

            If Not existentes.Contains("EnvioLinea") Then
                ' Lines carry both IdEnvio and IdTramo, which lets all lines of a shipment be
                ' deleted or read with a single IdEnvio filter.
                Ejecutar(cn, "CREATE TABLE EnvioLinea ( IdLinea AUTOINCREMENT CONSTRAINT PK_EnvioLinea PRIMARY KEY, " &
                    "IdEnvio LONG, IdTramo LONG, Orden LONG, Descripcion TEXT(200), Cantidad DOUBLE, Unidad TEXT(30), PesoKg DOUBLE )")
            End If

            ' Tabla de configuración clave/valor
            If Not existentes.Contains("Config") Then
                ' Clave is the primary key, so each key holds at most one value. SetConfig relies
                ' on this when it chooses between UPDATE and INSERT.
                Ejecutar(cn, "CREATE TABLE Config (Clave TEXT(50) CONSTRAINT PK_Config PRIMARY KEY, Valor MEMO)")
            End If

            ' Estado del documento NTS de cada envío.
            If Not existentes.Contains("EnvioNts") Then
                ' IdEnvio is the primary key, so each shipment has at most one document-state row.
                ' Revision is the optimistic-concurrency counter used by GuardarNts.
                Ejecutar(cn, "CREATE TABLE EnvioNts (IdEnvio LONG CONSTRAINT PK_EnvioNts PRIMARY KEY, Cuerpo MEMO, DocId TEXT(36), Numero TEXT(40), UrlDocumento TEXT(255), ClaveOperacion TEXT(36), Contexto TEXT(64), Pendiente YESNO, Respuesta MEMO, Revision LONG)")
            End If
        End Using
    End Sub

    ' Lectura y escritura de configuración clave/valor.
    Public Function GetConfig(clave As String, Optional porDefecto As String = "") As String
        Using cn = AbrirConexion()
            ' The key is sent as a 50-character wide-text parameter, matching Clave TEXT(50).
            Using cmd As New OleDbCommand("SELECT Valor FROM Config WHERE Clave = ?", cn)
                cmd.Parameters.Add("?", OleDbType.VarWChar, 50).Value = clave
                Dim v = cmd.ExecuteScalar()
                ' ExecuteScalar returns Nothing when no row matches and DBNull when Valor is NULL.
                ' Both cases give porDefecto; an empty stored string comes back as "".
                If v Is Nothing OrElse v Is DBNull.Value Then Return porDefecto
                Return v.ToString()
            End Using
        End Using
    End Function

    Public Sub SetConfig(clave As String, valor As String)
        Using cn = AbrirConexion()
            Dim existe As Boolean
            ' Checks first and then writes on the same connection with no transaction, so the
            ' outcome depends on no other writer touching the same key in between.
            Using cmd As New OleDbCommand("SELECT COUNT(*) FROM Config WHERE Clave = ?", cn)
                cmd.Parameters.Add("?", OleDbType.VarWChar, 50).Value = clave
                existe = Convert.ToInt32(cmd.ExecuteScalar()) > 0
            End Using
            ' In the INSERT the columns are listed as Valor then Clave, the same order as the
            ' UPDATE's placeholders. OLE DB binds "?" by position, so one parameter list serves
            ' both statements.
            Dim sql = If(existe, "UPDATE Config SET Valor = ? WHERE Clave = ?", "INSERT INTO Config (Valor, Clave) VALUES (?, ?)")
            Using cmd2 As New OleDbCommand(sql, cn)
                ' A Nothing value is stored as "" rather than NULL, so a later GetConfig returns
                ' "" and not the caller's default.
                cmd2.Parameters.Add("?", OleDbType.LongVarWChar).Value = If(valor Is Nothing, "", valor)
                cmd2.Parameters.Add("?", OleDbType.VarWChar, 50).Value = clave
                cmd2.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub SetConfigSiVacio(clave As String, valor As String)
        ' Passing Nothing as the default makes a missing row or a NULL value distinguishable. A
        ' key already holding "" counts as set and is not overwritten.
        If GetConfig(clave, Nothing) Is Nothing Then SetConfig(clave, valor)
    End Sub

    Private Shared Function TablasExistentes(cn As OleDbConnection) As HashSet(Of String)
        Dim conjunto As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' The restriction array is catalog, schema, table name, table type. "TABLE" keeps user
        ' tables only, so views and system tables are excluded.
        Dim dt = cn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
        For Each fila As DataRow In dt.Rows
            conjunto.Add(CStr(fila("TABLE_NAME")))
        Next
        Return conjunto
    End Function

    Private Shared Function ColumnasExistentes(cn As OleDbConnection, tabla As String) As HashSet(Of String)
        Dim conjunto As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Filters by table name only. For a table that does not exist the result is an empty set,
        ' so every Contains check on it is False.
        Dim dt = cn.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, tabla, Nothing})
        For Each fila As DataRow In dt.Rows
            conjunto.Add(CStr(fila("COLUMN_NAME")))
        Next
        Return conjunto
    End Function

    ' Ejemplo de demostración (plug and play): un envío con varios tramos
    ' y varias líneas por tramo, y otro de un solo tramo.
    ' Solo se siembra si el fichero NO contiene envíos; si se borran
    ' ambos ejemplos y se reinicia, vuelven a sembrarse.
    Private Sub SembrarSiVacio()
        Using cn = AbrirConexion()
            ' Any existing row, sample or real, skips seeding. Seeding therefore runs only when
            ' Envio is completely empty.
            If Convert.ToInt32(New OleDbCommand("SELECT COUNT(*) FROM Envio", cn).ExecuteScalar()) > 0 Then Return
        End Using

        ' Envío de ejemplo 1: dos tramos (León->Valladolid->Salamanca).
        Dim e1 As New Envio() With {
            .CargadorNombre = "Harinas Leonesas SL", .CargadorNif = "B24010101",
            .CargadorDomicilio = "Pol. Ind. León Oeste, nave 12, León",
            .FechaTransporte = Date.Today.AddDays(3),
            .MatriculaTractora = "1234-ABC", .MatriculaRemolque = "R-5678",
            .Observaciones = "Entrega en muelle 3, mañana."}
        Dim t1 As New EnvioTramo() With {.Origen = "León", .Destino = "Valladolid", .Referencia = "PED-1001-A", .Observaciones = "Descarga parcial en el primer punto."}
        t1.Lineas.Add(New EnvioLinea() With {.Descripcion = "Harina de trigo T-45", .Cantidad = 40, .Unidad = "sacos", .PesoKg = 1000})
        Dim t2 As New EnvioTramo() With {.Origen = "Valladolid", .Destino = "Salamanca", .Referencia = "PED-1001-B"}
        t2.Lineas.Add(New EnvioLinea() With {.Descripcion = "Sémola", .Cantidad = 10, .Unidad = "sacos", .PesoKg = 250})
        e1.Tramos.Add(t1)
        e1.Tramos.Add(t2)

        ' Envío de ejemplo 2: un tramo.
        Dim e2 As New Envio() With {
            .CargadorNombre = "Muebles Coyanza SL", .CargadorNif = "B24040404",
            .CargadorDomicilio = "Ctra. Valencia km 3, Valencia de Don Juan",
            .MatriculaTractora = "9012-XYZ"}
        Dim t3 As New EnvioTramo() With {.Origen = "Valencia de Don Juan", .Destino = "Madrid"}
        t3.Lineas.Add(New EnvioLinea() With {.Descripcion = "Mobiliario embalado", .Cantidad = 8, .Unidad = "palés"})
        e2.Tramos.Add(t3)

        ' Each sample goes through GuardarEnvio, so it gets the same summary rules as user data.
        ' e1's header becomes León to Salamanca from its first and last legs, and both samples
        ' store the mode "operativo".
        GuardarEnvio(e1)
        GuardarEnvio(e2)
    End Sub

    Public Function ListarEnvios() As List(Of Envio)
        Dim lista As New List(Of Envio)()
        Using cn = AbrirConexion()
            ' Reads headers only, newest IdEnvio first. NumeroTramos comes from the correlated
            ' subquery, and the Tramos and Lineas collections are left empty.
            Using rd = New OleDbCommand("SELECT e.*, (SELECT COUNT(*) FROM EnvioTramo t WHERE t.IdEnvio=e.IdEnvio) AS NumeroTramos FROM Envio e ORDER BY e.IdEnvio DESC", cn).ExecuteReader()
                While rd.Read()
                    lista.Add(LeerEnvio(rd))
                End While
            End Using
        End Using
        Return lista
    End Function

    Public Function ObtenerEnvio(idEnvio As Integer) As Envio
        Using cn = AbrirConexion()
            Dim env As Envio = Nothing
            ' Uses the same query shape as ListarEnvios, because LeerEnvio expects the
            ' NumeroTramos column to be present.
            Using cmd As New OleDbCommand("SELECT e.*, (SELECT COUNT(*) FROM EnvioTramo t WHERE t.IdEnvio=e.IdEnvio) AS NumeroTramos FROM Envio e WHERE e.IdEnvio = ?", cn)
                cmd.Parameters.AddWithValue("?", idEnvio)
                Using rd = cmd.ExecuteReader()
                    If rd.Read() Then env = LeerEnvio(rd)
                End Using
            End Using
            ' A missing shipment returns Nothing before any leg or line query runs.
            If env Is Nothing Then Return Nothing

            Dim mapaTramos As New Dictionary(Of Integer, EnvioTramo)()
            ' Legs are sorted by Orden with IdTramo as a tie-breaker, so legs sharing an Orden
            ' keep their insertion order.
            Using cmd2 As New OleDbCommand("SELECT * FROM EnvioTramo WHERE IdEnvio = ? ORDER BY Orden, IdTramo", cn)
                cmd2.Parameters.AddWithValue("?", idEnvio)
                Using rd2 = cmd2.ExecuteReader()
                    While rd2.Read()
                        Dim t As New EnvioTramo() With {
                            .IdTramo = GetInt(rd2, "IdTramo"),
                            .IdEnvio = idEnvio,
                            .Orden = GetInt(rd2, "Orden"),
                            .Origen = GetStr(rd2, "Origen"),
                            .Destino = GetStr(rd2, "Destino"),
                            .Referencia = GetStr(rd2, "Referencia"),
                            .Observaciones = GetStr(rd2, "Observaciones")}
                        env.Tramos.Add(t)
                        ' The map lets each line below be routed to its leg by IdTramo without a
                        ' linear search.
                        mapaTramos(t.IdTramo) = t
                    End While
                End Using
            End Using

            ' Un envio guardado por la version anterior puede no tener tramos
            ' reales. El resumen de cabecera lo conserva como un unico tramo.
            If env.Tramos.Count = 0 Then env.Tramos.Add(New EnvioTramo() With {.IdEnvio = idEnvio, .Orden = 1, .Origen = env.Origen, .Destino = env.Destino})

            ' Lines are sorted by leg first, so each leg's Lineas list comes out in Orden order.
            Using cmd3 As New OleDbCommand("SELECT * FROM EnvioLinea WHERE IdEnvio = ? ORDER BY IdTramo, Orden, IdLinea", cn)
                cmd3.Parameters.AddWithValue("?", idEnvio)
                Using rd3 = cmd3.ExecuteReader()
                    While rd3.Read()
                        Dim l As New EnvioLinea() With {
                            .IdLinea = GetInt(rd3, "IdLinea"),
                            .IdEnvio = idEnvio,
                            .IdTramo = GetInt(rd3, "IdTramo"),
                            .Orden = GetInt(rd3, "Orden"),
                            .Descripcion = GetStr(rd3, "Descripcion"),
                            .Cantidad = GetDblN(rd3, "Cantidad"),
                            .Unidad = GetStr(rd3, "Unidad"),
                            .PesoKg = GetDblN(rd3, "PesoKg")}
                        Dim tramo As EnvioTramo = Nothing
                        ' A line whose IdTramo matches no loaded leg, such as 0 from older data or
                        ' the synthesized leg with IdTramo 0, is attached to the first leg, so no
                        ' line is dropped.
                        If Not mapaTramos.TryGetValue(l.IdTramo, tramo) Then tramo = env.Tramos(0)
                        tramo.Lineas.Add(l)
                        ' Each line is added to both its leg and the flat env.Lineas list.
                        ' PrepararResumen rebuilds the flat list when the shipment is saved, so
                        ' lines are never doubled.
                        env.Lineas.Add(l)
                    End While
                End Using
            End Using
            Return env
        End Using
    End Function

    ''' <summary>
    ''' Returns the shipment id. A new shipment (IdEnvio 0) is inserted and its autonumber is
    ''' written back into env, the leg objects and the line objects.
    ''' </summary>
    Public Function GuardarEnvio(env As Envio) As Integer
        ' Asegura al menos un tramo para conservar una vista legible de la
        ' ruta y actualiza el resumen de cabecera desde el primer/ultimo tramo.
        PrepararResumen(env)

        Using cn = AbrirConexion()
            ' All writes share this transaction. If an exception leaves it uncommitted, disposing
            ' it rolls back the header, leg and line changes together.
            Using tr = cn.BeginTransaction()
                ' IdEnvio 0 means the shipment has never been stored, which is how DuplicarEnvio
                ' forces an insert.
                If env.IdEnvio = 0 Then
                    Dim sqlInsert = "INSERT INTO Envio (CargadorNombre,CargadorNif,CargadorDomicilio,TransportistaNombre,TransportistaNif,Origen,Destino,FechaTransporte,MatriculaTractora,MatriculaRemolque,Observaciones,NumAlbaran,ModoEdicionTransportista) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)"
                    Using cmd As New OleDbCommand(sqlInsert, cn, tr)
                        AnadirParamsCabecera(cmd, env)
                        cmd.ExecuteNonQuery()
                    End Using
                    ' @@IDENTITY on the same connection returns the autonumber just produced by
                    ' the INSERT above.
                    Using cmdId As New OleDbCommand("SELECT @@IDENTITY", cn, tr)
                        env.IdEnvio = Convert.ToInt32(cmdId.ExecuteScalar())
                    End Using
                Else
                    Dim sqlUpdate = "UPDATE Envio SET CargadorNombre=?,CargadorNif=?,CargadorDomicilio=?,TransportistaNombre=?,TransportistaNif=?,Origen=?,Destino=?,FechaTransporte=?,MatriculaTractora=?,MatriculaRemolque=?,Observaciones=?,NumAlbaran=?,ModoEdicionTransportista=? WHERE IdEnvio=?"
                    Using cmd As New OleDbCommand(sqlUpdate, cn, tr)
                        AnadirParamsCabecera(cmd, env)
                        ' WHERE IdEnvio is the fourteenth placeholder, so the id is added after
                        ' the thirteen header parameters.
                        cmd.Parameters.AddWithValue("?", env.IdEnvio)
                        cmd.ExecuteNonQuery()
                    End Using
                End If

                ' Reemplaza la ruta completa y sus líneas en una sola operación:
                ' al editar un envio no deben quedar restos de versiones previas.
                Using cmdDl As New OleDbCommand("DELETE FROM EnvioLinea WHERE IdEnvio=?", cn, tr)
                    cmdDl.Parameters.AddWithValue("?", env.IdEnvio)
                    cmdDl.ExecuteNonQuery()
                End Using
                ' Lines are removed before legs, matching the delete order used by BorrarEnvio.
                Using cmdDt As New OleDbCommand("DELETE FROM EnvioTramo WHERE IdEnvio=?", cn, tr)
                    cmdDt.Parameters.AddWithValue("?", env.IdEnvio)
                    cmdDt.ExecuteNonQuery()
                End Using

                ' Legs are renumbered 1..n in list order, whatever their previous Orden values.
                ' For two legs the stored Orden values are 1 and 2.
                Dim idxT = 1
                For Each t In env.Tramos
                    Using cmdT As New OleDbCommand("INSERT INTO EnvioTramo (IdEnvio,Orden,Origen,Destino,Referencia,Observaciones) VALUES (?,?,?,?,?,?)", cn, tr)
                        cmdT.Parameters.AddWithValue("?", env.IdEnvio)
                        cmdT.Parameters.AddWithValue("?", idxT)
                        cmdT.Parameters.AddWithValue("?", If(t.Origen, ""))
                        cmdT.Parameters.AddWithValue("?", If(t.Destino, ""))
                        ' An empty Referencia or Observaciones is stored as NULL, while Origen and
                        ' Destino are stored as "" when Nothing.
                        cmdT.Parameters.AddWithValue("?", If(String.IsNullOrEmpty(t.Referencia), CType(DBNull.Value, Object), CType(t.Referencia, Object)))
                        cmdT.Parameters.AddWithValue("?", If(String.IsNullOrEmpty(t.Observaciones), CType(DBNull.Value, Object), CType(t.Observaciones, Object)))
                        cmdT.ExecuteNonQuery()
                    End Using
                    Using cmdI As New OleDbCommand("SELECT @@IDENTITY", cn, tr)
                        ' Every save produces new leg ids. The new IdTramo is needed right away as
                        ' the foreign value for this leg's lines.
                        t.IdTramo = Convert.ToInt32(cmdI.ExecuteScalar())
                    End Using
                    t.IdEnvio = env.IdEnvio
                    t.Orden = idxT

                    Dim idxL = 1
                    For Each l In t.Lineas
                        Using cmdL As New OleDbCommand("INSERT INTO EnvioLinea (IdEnvio,IdTramo,Orden,Descripcion,Cantidad,Unidad,PesoKg) VALUES (?,?,?,?,?,?,?)", cn, tr)
                            cmdL.Parameters.AddWithValue("?", env.IdEnvio)
                            cmdL.Parameters.AddWithValue("?", t.IdTramo)
                            cmdL.Parameters.AddWithValue("?", idxL)
                            cmdL.Parameters.AddWithValue("?", If(l.Descripcion, ""))
                            ' Nullable amounts go as DBNull when unset, so "no quantity" stays
                            ' distinct from 0.
                            cmdL.Parameters.AddWithValue("?", If(l.Cantidad.HasValue, CType(l.Cantidad.Value, Object), CType(DBNull.Value, Object)))
                            cmdL.Parameters.AddWithValue("?", If(String.IsNullOrEmpty(l.Unidad), CType(DBNull.Value, Object), CType(l.Unidad, Object)))
                            cmdL.Parameters.AddWithValue("?", If(l.PesoKg.HasValue, CType(l.PesoKg.Value, Object), CType(DBNull.Value, Object)))
                            cmdL.ExecuteNonQuery()
                        End Using
                        l.IdEnvio = env.IdEnvio
                        l.IdTramo = t.IdTramo
                        l.Orden = idxL
                        idxL += 1
                    Next
                    idxT += 1
                Next

                ' Only reached when every statement succeeded. The in-memory Orden and id values
                ' set above stay in place even if the commit throws.
                tr.Commit()
            End Using
        End Using

        Return env.IdEnvio
    End Function

    ' Duplica cabecera, recorrido y líneas como nuevo borrador. No copia datos
    ' de ALDATOR ni operaciones para evitar cruzar identificadores entre envíos.
    Public Function DuplicarEnvio(idEnvio As Integer) As Integer
        ' Returns 0 when the source shipment does not exist.
        Dim origen = ObtenerEnvio(idEnvio)
        If origen Is Nothing Then Return 0

        ' Clearing the shipment id makes GuardarEnvio insert a new row. Clearing the integration
        ' fields keeps the copy from pointing at the source's external record.
        origen.IdEnvio = 0
        origen.AldatorId = Nothing
        origen.AldatorToken = Nothing
        origen.AldatorUrl = Nothing
        origen.AldatorUrlEdicion = Nothing
        origen.AldatorEstadoCumplimentacion = Nothing
        origen.AldatorFechaFinalizacion = Nothing
        origen.AldatorVersion = Nothing
        origen.AldatorEnviadoEl = Nothing

        For Each t In origen.Tramos
            t.IdTramo = 0
            t.IdEnvio = 0
            For Each l In t.Lineas
                l.IdLinea = 0
                l.IdTramo = 0
                l.IdEnvio = 0
            Next
        Next
        ' GuardarEnvio rebuilds the flat Lineas list from the legs, so the lines loaded into both
        ' collections by ObtenerEnvio are saved once.
        Dim idNuevo = GuardarEnvio(origen)

        ' Copia solo el cuerpo del documento NTS, con un número de documento
        ' nuevo para que una clave anterior no reanude un trámite antiguo.
        Dim nts = ObtenerNts(idEnvio)
        ' In VB string comparison Nothing equals "", so a missing or empty body skips the copy.
        If nts.Cuerpo <> "" Then
            Dim documento = ServicioNtsAccess.LeerDocumento(nts.Cuerpo)
            documento.Remove("documentoOrigenId")
            ' The new number is "ACCESS-" followed by the 32 hex digits of a new Guid in "N"
            ' format (no hyphens).
            documento("numeroDocumento") = "ACCESS-" & Guid.NewGuid().ToString("N")
            ' Raises the serializer limit to 2,097,152 characters (2 × 1024 × 1024), so large
            ' document bodies can be serialized.
            Dim serializador As New System.Web.Script.Serialization.JavaScriptSerializer() With {.MaxJsonLength = 2097152}
            ' Only IdEnvio and Cuerpo are set, so the identifier, operation key, pending flag and
            ' response are not carried over. With Revision 0, GuardarNts inserts the row.
            GuardarNts(New EstadoNts() With {.IdEnvio = idNuevo, .Cuerpo = ServicioNtsAccess.Formatear(serializador.Serialize(documento))})
        End If
        Return idNuevo
    End Function

    Public Sub BorrarEnvio(idEnvio As Integer)
        Dim estadoNts = ObtenerNts(idEnvio)
        ' The check happens before any connection is opened, so a pending document leaves the
        ' shipment and all its rows untouched.
        If estadoNts.Pendiente Then Throw New InvalidOperationException("Resuelva primero el envio NTS pendiente; no se puede perder su clave de reintento.")

        Using cn = AbrirConexion()
            Using tr = cn.BeginTransaction()
                ' Deletes dependent rows first and the header last, all in one transaction. An id
                ' with no rows deletes nothing and raises no error.
                Using cmdNts As New OleDbCommand("DELETE FROM EnvioNts WHERE IdEnvio=?", cn, tr)
                    cmdNts.Parameters.AddWithValue("?", idEnvio)
                    cmdNts.ExecuteNonQuery()
                End Using
                Using cmdDl As New OleDbCommand("DELETE FROM EnvioLinea WHERE IdEnvio=?", cn, tr)
                    cmdDl.Parameters.AddWithValue("?", idEnvio)
                    cmdDl.ExecuteNonQuery()
                End Using
                Using cmdDt As New OleDbCommand("DELETE FROM EnvioTramo WHERE IdEnvio=?", cn, tr)
                    cmdDt.Parameters.AddWithValue("?", idEnvio)
                    cmdDt.ExecuteNonQuery()
                End Using
                Using cmdDe As New OleDbCommand("DELETE FROM Envio WHERE IdEnvio=?", cn, tr)
                    cmdDe.Parameters.AddWithValue("?", idEnvio)
                    cmdDe.ExecuteNonQuery()
                End Using
                tr.Commit()
            End Using
        End Using
    End Sub

    ' Guarda solo los campos de la integración ALDATOR sobre el envío, sin tocar el resto.
    Public Sub GuardarIntegracion(idEnvio As Integer, aldatorId As Integer?, token As String, url As String, urlEdicion As String, estadoCumplimentacion As String, fechaFinalizacion As String, version As Integer?)
        ' Only the ALDATOR columns are updated, so header, leg and line data are left as they are.
        Using cn = AbrirConexion()
            ' Parameters are added in placeholder order, because OLE DB binds "?" by position and
            ' the idEnvio parameter must come last.
            Dim sql = "UPDATE Envio SET AldatorId=?, AldatorToken=?, AldatorUrl=?, AldatorUrlEdicion=?, AldatorEstadoCumplimentacion=?, AldatorFechaFinalizacion=?, AldatorVersion=?, AldatorEnviadoEl=?" & " WHERE IdEnvio=?"
            Using cmd As New OleDbCommand(sql, cn)
                cmd.Parameters.Add("?", OleDbType.Integer).Value = If(aldatorId IsNot Nothing, CType(aldatorId.Value, Object), CType(DBNull.Value, Object))
                cmd.Parameters.Add("?", OleDbType.VarWChar, 32).Value = If(String.IsNullOrEmpty(token), CType(DBNull.Value, Object), CType(token, Object))
                cmd.Parameters.Add("?", OleDbType.VarWChar, 255).Value = If(String.IsNullOrEmpty(url), CType(DBNull.Value, Object), CType(url, Object))
                cmd.Parameters.Add("?", OleDbType.VarWChar, 255).Value = If(String.IsNullOrEmpty(urlEdicion), CType(DBNull.Value, Object), CType(urlEdicion, Object))
                cmd.Parameters.Add("?", OleDbType.VarWChar, 20).Value = If(String.IsNullOrEmpty(estadoCumplimentacion), CType(DBNull.Value, Object), CType(estadoCumplimentacion, Object))
                Dim fechaFin As Date
                ' The date arrives as text and is parsed with the current culture. Nothing, "" or
                ' unparseable text stores NULL instead of throwing.
                cmd.Parameters.Add("?", OleDbType.Date).Value = If(DateTime.TryParse(fechaFinalizacion, fechaFin), CType(fechaFin, Object), CType(DBNull.Value, Object))
                cmd.Parameters.Add("?", OleDbType.Integer).Value = If(version IsNot Nothing, CType(version.Value, Object), CType(DBNull.Value, Object))
                ' AldatorEnviadoEl is set to the local time on every call, whatever the other values
                ' are.
                cmd.Parameters.Add("?", OleDbType.Date).Value = DateTime.Now
                ' An id with no matching row updates nothing, and no error is raised.
                cmd.Parameters.Add("?", OleDbType.Integer).Value = idEnvio
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' Parámetros de la cabecera del envío, en el orden de las columnas del
    ' INSERT y del UPDATE.
    Private Shared Sub AnadirParamsCabecera(cmd As OleDbCommand, env As Envio)
        ' Cargador fields, Origen, Destino and MatriculaTractora become "" when Nothing. The
        ' optional fields below become NULL when empty.
        cmd.Parameters.AddWithValue("?", If(env.CargadorNombre, ""))
        cmd.Parameters.AddWithValue("?", If(env.CargadorNif, ""))
        cmd.Parameters.AddWithValue("?", If(env.CargadorDomicilio, ""))
        cmd.Parameters.AddWithValue("?", If(String.IsNullOrEmpty(env.TransportistaNombre), CType(DBNull.Value, Object), CType(env.TransportistaNombre, Object)))
        cmd.Parameters.AddWithValue("?", If(String.IsNullOrEmpty(env.TransportistaNif), CType(DBNull.Value, Object), CType(env.TransportistaNif, Object)))
        cmd.Parameters.AddWithValue("?", If(env.Origen, ""))
        cmd.Parameters.AddWithValue("?", If(env.Destino, ""))
        cmd.Parameters.AddWithValue("?", If(env.FechaTransporte.HasValue, CType(env.FechaTransporte.Value, Object), CType(DBNull.Value, Object)))
        cmd.Parameters.AddWithValue("?", If(env.MatriculaTractora, ""))
        cmd.Parameters.AddWithValue("?", If(String.IsNullOrEmpty(env.MatriculaRemolque), CType(DBNull.Value, Object), CType(env.MatriculaRemolque, Object)))
        cmd.Parameters.AddWithValue("?", If(String.IsNullOrEmpty(env.Observaciones), CType(DBNull.Value, Object), CType(env.Observaciones, Object)))
        cmd.Parameters.AddWithValue("?", If(String.IsNullOrEmpty(env.NumAlbaran), CType(DBNull.Value, Object), CType(env.NumAlbaran, Object)))
        ' Only "carga" in any letter case is kept, stored in lowercase. Every other value,
        ' including Nothing, is stored as "operativo".
        cmd.Parameters.AddWithValue("?", If(String.Equals(env.ModoEdicionTransportista, "carga", StringComparison.OrdinalIgnoreCase), "carga", "operativo"))
    End Sub

    Private Shared Sub PrepararResumen(env As Envio)
        ' A shipment built without legs gets one leg from its header route, and its flat lines are
        ' moved into that leg, so the loops below and in GuardarEnvio always have at least one
        ' leg.
        If env.Tramos.Count = 0 Then
            Dim tramoUnico As New EnvioTramo() With {.Origen = env.Origen, .Destino = env.Destino}
            For Each linea In env.Lineas : tramoUnico.Lineas.Add(linea) : Next
            env.Tramos.Add(tramoUnico)
        End If

        ' The header route is derived from the legs. For legs León to Valladolid and Valladolid to
        ' Salamanca, the header becomes León to Salamanca.
        env.Origen = env.Tramos(0).Origen
        env.Destino = env.Tramos(env.Tramos.Count - 1).Destino

        ' Regenera la lista plana de líneas manteniendo su orden real.
        env.Lineas.Clear()
        ' Numbers legs and lines from 1 in list order. The flat list holds the same line objects
        ' as the legs, not copies.
        Dim idxT = 1
        For Each tramo In env.Tramos
            tramo.Orden = idxT
            Dim idxL = 1
            For Each linea In tramo.Lineas
                linea.Orden = idxL
                env.Lineas.Add(linea)
                idxL += 1
            Next
            idxT += 1
        Next
    End Sub

    ' ----- helpers de mapeo (devuelven el tipo correcto, Nothing si DBNull) -----

    Private Shared Function LeerEnvio(rd As IDataRecord) As Envio
        ' Requires the NumeroTramos column from the queries in ListarEnvios and ObtenerEnvio.
        ' GetOrdinal throws if a named column is not in the reader. A NULL edit mode reads as
        ' "operativo".
        Return New Envio() With {
            .IdEnvio = GetInt(rd, "IdEnvio"),
            .NumeroTramos = GetInt(rd, "NumeroTramos"),
            .CargadorNombre = GetStr(rd, "CargadorNombre"),
            .CargadorNif = GetStr(rd, "CargadorNif"),
            .CargadorDomicilio = GetStr(rd, "CargadorDomicilio"),
            .TransportistaNombre = GetStr(rd, "TransportistaNombre"),
            .TransportistaNif = GetStr(rd, "TransportistaNif"),
            .Origen = GetStr(rd, "Origen"),
            .Destino = GetStr(rd, "Destino"),
            .FechaTransporte = GetDateN(rd, "FechaTransporte"),
            .MatriculaTractora = GetStr(rd, "MatriculaTractora"),
            .MatriculaRemolque = GetStr(rd, "MatriculaRemolque"),
            .Observaciones = GetStr(rd, "Observaciones"),
            .NumAlbaran = GetStr(rd, "NumAlbaran"),
            .ModoEdicionTransportista = If(GetStr(rd, "ModoEdicionTransportista"), "operativo"),
            .AldatorId = GetIntN(rd, "AldatorId"),
            .AldatorToken = GetStr(rd, "AldatorToken"),
            .AldatorUrl = GetStr(rd, "AldatorUrl"),
            .AldatorUrlEdicion = GetStr(rd, "AldatorUrlEdicion"),
            .AldatorEstadoCumplimentacion = GetStr(rd, "AldatorEstadoCumplimentacion"),
            .AldatorFechaFinalizacion = GetDateN(rd, "AldatorFechaFinalizacion"),
            .AldatorVersion = GetIntN(rd, "AldatorVersion"),
            .AldatorEnviadoEl = GetDateN(rd, "AldatorEnviadoEl")}
    End Function

    Private Shared Function Col(rd As IDataRecord, nombre As String) As Object
        ' Looks up the column by name, so readers built with SELECT * or e.* work regardless of
        ' column order. A NULL value becomes Nothing for the typed helpers below.
        Dim i = rd.GetOrdinal(nombre)
        If rd.IsDBNull(i) Then Return Nothing
        Return rd.GetValue(i)
    End Function

    Private Shared Function GetStr(rd As IDataRecord, n As String) As String
        Dim v = Col(rd, n)
        Return If(v Is Nothing, Nothing, v.ToString())
    End Function

    Private Shared Function GetInt(rd As IDataRecord, n As String) As Integer
        Dim v = Col(rd, n)
        ' A NULL number reads as 0. GetIntN keeps NULL as Nothing where 0 would be a valid value.
        Return If(v Is Nothing, 0, Convert.ToInt32(v))
    End Function

    Private Shared Function GetIntN(rd As IDataRecord, n As String) As Integer?
        Dim v = Col(rd, n)
        ' Convert is used instead of a direct cast, so Access numeric types other than Int32 are
        ' also accepted.
        Return If(v Is Nothing, CType(Nothing, Integer?), Convert.ToInt32(v))
    End Function

    Private Shared Function GetDblN(rd As IDataRecord, n As String) As Double?
        Dim v = Col(rd, n)
        Return If(v Is Nothing, CType(Nothing, Double?), Convert.ToDouble(v))
    End Function

    Private Shared Function GetDateN(rd As IDataRecord, n As String) As Date?
        Dim v = Col(rd, n)
        Return If(v Is Nothing, CType(Nothing, Date?), Convert.ToDateTime(v))
    End Function

    ''' <summary>
    ''' Runs DDL or other statements with no transaction and no parameters, so it only suits fixed
    ''' SQL text.
    ''' </summary>
    Private Shared Sub Ejecutar(cn As OleDbConnection, sql As String)
        Using cmd As New OleDbCommand(sql, cn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub


    Public Function ObtenerNts(id As Integer) As EstadoNts
        ' When no row exists, only IdEnvio is set, so Revision keeps its initial value. GuardarNts
        ' then takes the INSERT branch when that value is 0.
        Dim e As New EstadoNts() With {.IdEnvio = id}
        Using cn = AbrirConexion()
            Using cmd As New OleDbCommand("SELECT * FROM EnvioNts WHERE IdEnvio=?", cn)
                cmd.Parameters.AddWithValue("?", id)
                Using rd = cmd.ExecuteReader()
                    If Not rd.Read() Then Return e
                    ' Convert.ToString turns a DBNull column into "", unlike GetStr, so NULL text
                    ' fields read back as empty strings here.
                    e.Cuerpo = Convert.ToString(rd("Cuerpo"))
                    e.DocId = Convert.ToString(rd("DocId"))
                    e.Numero = Convert.ToString(rd("Numero"))
                    e.UrlDocumento = Convert.ToString(rd("UrlDocumento"))
                    e.ClaveOperacion = Convert.ToString(rd("ClaveOperacion"))
                    e.Contexto = Convert.ToString(rd("Contexto"))
                    e.Pendiente = Convert.ToBoolean(rd("Pendiente"))
                    e.Respuesta = Convert.ToString(rd("Respuesta"))
                    e.Revision = Convert.ToInt32(rd("Revision"))
                End Using
            End Using
        End Using
        Return e
    End Function

    ' Control de concurrencia optimista mediante el número de revisión.
    Public Sub GuardarNts(e As EstadoNts)
        Using cn = AbrirConexion()
            ' Revision 0 means no row is stored yet, and an INSERT for an IdEnvio that already has
            ' a row fails on the primary key. In both statements IdEnvio is the tenth placeholder,
            ' so the shared parameter list lines up.
            Dim sql = If(e.Revision = 0,
                "INSERT INTO EnvioNts(Cuerpo,DocId,Numero,UrlDocumento,ClaveOperacion,Contexto,Pendiente,Respuesta,Revision,IdEnvio) VALUES(?,?,?,?,?,?,?,?,?,?)",
                "UPDATE EnvioNts SET Cuerpo=?,DocId=?,Numero=?,UrlDocumento=?,ClaveOperacion=?,Contexto=?,Pendiente=?,Respuesta=?,Revision=? WHERE IdEnvio=? AND Revision=?")
            Using cmd As New OleDbCommand(sql, cn)
                cmd.Parameters.Add("?", OleDbType.LongVarWChar).Value = e.Cuerpo
                cmd.Parameters.Add("?", OleDbType.VarWChar, 36).Value = e.DocId
                cmd.Parameters.Add("?", OleDbType.VarWChar, 40).Value = e.Numero
                cmd.Parameters.Add("?", OleDbType.VarWChar, 255).Value = e.UrlDocumento
                cmd.Parameters.Add("?", OleDbType.VarWChar, 36).Value = e.ClaveOperacion
                cmd.Parameters.Add("?", OleDbType.VarWChar, 64).Value = e.Contexto
                cmd.Parameters.Add("?", OleDbType.Boolean).Value = e.Pendiente
                cmd.Parameters.Add("?", OleDbType.LongVarWChar).Value = e.Respuesta
                ' The stored revision is always the caller's value plus one. For Revision 3 the
                ' row is written with 4, but only where it still holds 3.
                cmd.Parameters.Add("?", OleDbType.Integer).Value = e.Revision + 1
                cmd.Parameters.Add("?", OleDbType.Integer).Value = e.IdEnvio
                ' The expected old revision is added only for the UPDATE, whose eleventh
                ' placeholder matches it. The INSERT has ten placeholders.
                If e.Revision > 0 Then cmd.Parameters.Add("?", OleDbType.Integer).Value = e.Revision
                ' Zero affected rows means another save already moved the revision on. The method
                ' then throws and the caller's object keeps its old revision.
                If cmd.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("El registro ha cambiado en otra ventana. Cierre y vuelva a abrir NTS.")
                ' Keeps the in-memory revision in step with the row, so the next GuardarNts on the
                ' same object matches it.
                e.Revision += 1
            End Using
        End Using
    End Sub

End Class
