' Stand-in for the Access database engine (the Jet 4.0 and ACE 12.0 OLE DB providers) behind
' System.Data.OleDb, which Mono does not implement. It hands the work to SQLite through
' Mono.Data.Sqlite: the "Data Source" of the OLE DB connection string names the database file,
' which here is an SQLite database; the Provider and the Jet password are not used. Only the
' members that the library calls are here. Compiled only outside Windows (see the .vbproj).
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Class OleDbConnection
        Implements IDisposable

        Friend ReadOnly conexionSqlite As SqliteConnection
        ' SQLite deja abierto el archivo mientras viva una sentencia preparada; OLE DB lo suelta al cerrar.
        Friend ReadOnly comandos As New List(Of SqliteCommand)

        Public Sub New(cadena As String)
            Dim partes As New Common.DbConnectionStringBuilder With {.ConnectionString = cadena}
            ' Como Access, falla al abrir una base que no existe en lugar de crearla.
            Dim cadenaSqlite As New SqliteConnectionStringBuilder With {.DataSource = partes("Data Source"), .FailIfMissing = True}
            conexionSqlite = New SqliteConnection(cadenaSqlite.ConnectionString)
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return conexionSqlite.State
            End Get
        End Property

        Public Sub Open()
            conexionSqlite.Open()
        End Sub

        Public Sub Close()
            comandos.ForEach(Sub(comando) comando.Dispose())
            conexionSqlite.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
            conexionSqlite.Dispose()
        End Sub
    End Class

    Class OleDbCommand
        Private ReadOnly comando As SqliteCommand

        Public Sub New(sql As String, conexion As OleDbConnection)
            comando = New SqliteCommand(sql, conexion.conexionSqlite)
            conexion.comandos.Add(comando)
            Parameters = New OleDbParameterCollection(comando)
        End Sub

        Public ReadOnly Property Parameters As OleDbParameterCollection

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(comando.ExecuteReader())
        End Function
    End Class

    Class OleDbParameterCollection
        Private ReadOnly comando As SqliteCommand

        Public Sub New(comando As SqliteCommand)
            Me.comando = comando
        End Sub

        ' OLE DB enlaza los ? por posicion: el nombre no se pasa, y SQLite enlaza igual los ? sin nombre.
        Public Sub AddWithValue(nombre As String, valor As Object)
            comando.Parameters.Add(New SqliteParameter With {.Value = valor})
        End Sub
    End Class

    Class OleDbDataReader
        Private ReadOnly lector As SqliteDataReader

        Public Sub New(lector As SqliteDataReader)
            Me.lector = lector
        End Sub

        Default Public ReadOnly Property Item(nombre As String) As Object
            Get
                Return lector(nombre)
            End Get
        End Property

        Default Public ReadOnly Property Item(indice As Integer) As Object
            Get
                Return lector(indice)
            End Get
        End Property

        Public ReadOnly Property FieldCount As Integer
            Get
                Return lector.FieldCount
            End Get
        End Property

        Public Function Read() As Boolean
            Return lector.Read()
        End Function

        Public Sub Close()
            lector.Close()
        End Sub
    End Class

End Namespace
