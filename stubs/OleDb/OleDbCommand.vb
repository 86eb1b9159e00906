' Sustituto del proveedor OLE DB del motor de Access (ACE) para las máquinas que no lo tienen
' (Mono en Linux): los datos se guardan en SQLite mediante Mono.Data.Sqlite. Solo tiene los miembros
' que usa AccesoAccess.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbCommand
        Implements IDisposable

        Private ReadOnly _sqlite As SqliteCommand
        Private ReadOnly _parametros As OleDbParameterCollection

        Public Sub New(sql As String, conexion As OleDbConnection, Optional transaccion As Common.DbTransaction = Nothing)
            _sqlite = New SqliteCommand(Traducir(sql), conexion.Sqlite, CType(transaccion, SqliteTransaction))
            _parametros = New OleDbParameterCollection(_sqlite.Parameters)
        End Sub

        Public ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return _parametros
            End Get
        End Property

        ''' <summary>
        ''' El SQL de Access que SQLite no entiende se traduce aquí y en ningún otro sitio: una clave
        ''' AUTOINCREMENT pasa a INTEGER (se numera sola) y @@IDENTITY a last_insert_rowid().
        ''' </summary>
        Private Shared Function Traducir(sql As String) As String
            Return sql.Replace("AUTOINCREMENT", "INTEGER").Replace("SELECT @@IDENTITY", "SELECT last_insert_rowid()")
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return _sqlite.ExecuteNonQuery()
        End Function

        Public Function ExecuteScalar() As Object
            Return _sqlite.ExecuteScalar()
        End Function

        Public Function ExecuteReader() As Common.DbDataReader
            Return _sqlite.ExecuteReader()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _sqlite.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' OLE DB enlaza los "?" solo por posición: los parámetros se pasan a SQLite sin nombre, en el
    ''' orden en que se añaden, y su tipo lo da el valor.
    ''' </summary>
    Public Class OleDbParameterCollection
        Private ReadOnly _sqlite As SqliteParameterCollection

        Friend Sub New(parametrosSqlite As SqliteParameterCollection)
            _sqlite = parametrosSqlite
        End Sub

        Public Function Add(nombre As String, tipo As OleDbType, Optional tamano As Integer = 0) As SqliteParameter
            Dim p As New SqliteParameter()
            _sqlite.Add(p)
            Return p
        End Function

        Public Function AddWithValue(nombre As String, valor As Object) As SqliteParameter
            Dim p As New SqliteParameter() With {.Value = valor}
            _sqlite.Add(p)
            Return p
        End Function
    End Class

    Public Enum OleDbType
        [Boolean]
        [Date]
        [Integer]
        LongVarWChar
        VarWChar
    End Enum

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As Guid = Guid.NewGuid()
        Public Shared ReadOnly Columns As Guid = Guid.NewGuid()
    End Class

End Namespace
