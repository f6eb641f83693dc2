' Stand-in for the Jet OLE DB provider, which Linux lacks: the members users_vote calls, handed on to
' Mono.Data.Sqlite, so voting.mdb is a SQLite file.
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb
    Public Class OleDbConnection
        Friend ReadOnly sqlite As SqliteConnection
        Sub New(ByVal connstring As String)
            ' The string goes to SqliteConnection unchanged, so it is parsed with SQLite keywords,
            ' whereas the real OleDbConnection requires a Provider entry.
            sqlite = New SqliteConnection(connstring)
        End Sub
        Public ReadOnly Property State As ConnectionState
            Get
                Return sqlite.State
            End Get
        End Property
        Public Sub Open()
            sqlite.Open()
        End Sub
        Public Sub Close()
            sqlite.Close()
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Friend sqlite As SqliteParameterCollection
        Public Sub Clear()
            sqlite.Clear()
        End Sub
        ' The name is dropped: Mono.Data.Sqlite binds unnamed parameters to the "?" marks by position.
        Public Sub AddWithValue(ByVal name As String, ByVal value As Object)
            ' Unlike System.Data.OleDb, where AddWithValue is a function returning the new
            ' OleDbParameter, this stub returns nothing.
            sqlite.Add(New SqliteParameter With {.Value = value})
        End Sub
    End Class

    Public Class OleDbCommand
        Friend ReadOnly sqlite As SqliteCommand
        Public ReadOnly Parameters As OleDbParameterCollection
        Sub New(ByVal text As String, ByVal conn As OleDbConnection)
            sqlite = New SqliteCommand(text, conn.sqlite)
            Parameters = New OleDbParameterCollection With {.sqlite = sqlite.Parameters}
        End Sub
        Public Property CommandText As String
            Get
                Return sqlite.CommandText
            End Get
            Set(ByVal value As String)
                sqlite.CommandText = value
            End Set
        End Property
        Public Function ExecuteNonQuery() As Integer
            Return sqlite.ExecuteNonQuery()
        End Function
        Public Function ExecuteScalar() As Object
            Return sqlite.ExecuteScalar()
        End Function
        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader With {.sqlite = sqlite.ExecuteReader()}
        End Function
    End Class

    Public Class OleDbDataReader
        Friend sqlite As SqliteDataReader
        Public ReadOnly Property IsClosed As Boolean
            Get
                Return sqlite.IsClosed
            End Get
        End Property
        Public Sub Close()
            sqlite.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Public SelectCommand As OleDbCommand
        Sub New(ByVal text As String, ByVal conn As OleDbConnection)
            SelectCommand = New OleDbCommand(text, conn)
        End Sub
        Public Function Fill(ByVal dt As DataTable) As Integer
            Return New SqliteDataAdapter(SelectCommand.sqlite).Fill(dt)
        End Function
    End Class
End Namespace
