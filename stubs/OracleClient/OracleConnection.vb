' Stand-in for Oracle's client (System.Data.OracleClient), handing on to MariaDB through MySqlConnector.
Imports MySqlConnector

Namespace System.Data.OracleClient

    Public Class OracleConnection
        Friend Inner As New MySqlConnection()
        ' The transaction now open, used by every command on this connection.
        Friend Current As OracleTransaction

        Public Property ConnectionString As String
            Get
                Return Inner.ConnectionString
            End Get
            Set(value As String)
                Inner.ConnectionString = value
            End Set
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            Inner.Open()
            ' Opening also switches the MariaDB session to its ORACLE SQL mode, a step the Oracle
            ' client does not take.
            Using cmd As New MySqlCommand("SET SESSION sql_mode='ORACLE'", Inner)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Function BeginTransaction() As OracleTransaction
            Current = New OracleTransaction(Me, Inner.BeginTransaction())
            Return Current
        End Function
    End Class

    Public Class OracleTransaction
        Friend Inner As MySqlTransaction
        Private Conn As OracleConnection

        Friend Sub New(conn As OracleConnection, inner As MySqlTransaction)
            Me.Conn = conn
            Me.Inner = inner
        End Sub

        Public Sub Commit()
            Inner.Commit()
            Conn.Current = Nothing
        End Sub

        Public Sub Rollback()
            Inner.Rollback()
            Conn.Current = Nothing
        End Sub
    End Class

End Namespace
