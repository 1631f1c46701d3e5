' Stand-in for the Jet OLE DB provider (Microsoft.Jet.OLEDB.4.0): a transaction of the SQLite connection behind an OleDbConnection.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbTransaction
        Friend Connection As OleDbConnection
        Friend Sqlite As SqliteTransaction

        Friend Sub New(ByVal conn As OleDbConnection, ByVal trans As SqliteTransaction)
            Connection = conn
            Sqlite = trans
        End Sub

        Public Sub Commit()
            Sqlite.Commit()
        End Sub

        Public Sub Rollback()
            Sqlite.Rollback()
        End Sub
    End Class

End Namespace
