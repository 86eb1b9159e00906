' Sustituto del proveedor OLE DB del motor de Access (ACE) para las máquinas que no lo tienen
' (Mono en Linux): los datos se guardan en SQLite mediante Mono.Data.Sqlite. Solo tiene los miembros
' que usa AccesoAccess.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Friend ReadOnly Sqlite As SqliteConnection

        ''' <summary>
        ''' Solo se usa el Data Source de la cadena. El fichero debe existir, como con el motor real.
        ''' </summary>
        Public Sub New(cadenaConexion As String)
            Dim cadena As New Common.DbConnectionStringBuilder() With {.ConnectionString = cadenaConexion}
            Dim destino As New SqliteConnectionStringBuilder() With {.DataSource = CStr(cadena("Data Source")), .FailIfMissing = True}
            Sqlite = New SqliteConnection(destino.ToString())
        End Sub

        Public Sub Open()
            Sqlite.Open()
        End Sub

        Public Function BeginTransaction() As Common.DbTransaction
            Return Sqlite.BeginTransaction()
        End Function

        ''' <summary>
        ''' Tables: las tablas del fichero (TABLE_NAME). Columns: las columnas de la tabla que indica
        ''' la tercera restricción (COLUMN_NAME); ninguna si la tabla no existe.
        ''' </summary>
        Public Function GetOleDbSchemaTable(esquema As Guid, restricciones As Object()) As DataTable
            Dim tabla As New DataTable()
            Using cmd As New SqliteCommand(Sqlite)
                If esquema = OleDbSchemaGuid.Tables Then
                    tabla.Columns.Add("TABLE_NAME")
                    cmd.CommandText = "SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite!_%' ESCAPE '!'"
                Else
                    tabla.Columns.Add("COLUMN_NAME")
                    cmd.CommandText = "SELECT name FROM pragma_table_info(?)"
                    cmd.Parameters.Add(New SqliteParameter() With {.Value = restricciones(2)})
                End If
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        tabla.Rows.Add(rd.GetString(0))
                    End While
                End Using
            End Using
            Return tabla
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Sqlite.Dispose()
        End Sub
    End Class

End Namespace
