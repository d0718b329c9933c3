' Stand-in for Oracle's client (System.Data.OracleClient), handing on to MariaDB through MySqlConnector.
Imports MySqlConnector

Namespace System.Data.OracleClient

    Public Class OracleCommand
        Public Property CommandText As String
        Public Property Connection As OracleConnection
        ' Kept for the program; the connection's open transaction is the one used.
        Public Property Transaction As OracleTransaction
        Public ReadOnly Property Parameters As New OracleParameterCollection()

        Public Function ExecuteReader() As OracleDataReader
            Dim table As New DataTable()
            Using cmd = MakeCommand(), r = cmd.ExecuteReader()
                ' The table sits in a DataSet that does not enforce constraints, and the keys taken
                ' from the reader's schema are dropped, so repeated or joined rows load as they are.
                Dim ds As New DataSet()
                ds.EnforceConstraints = False
                ds.Tables.Add(table)
                table.Load(r)
            End Using
            table.PrimaryKey = Nothing
            table.Constraints.Clear()
            Return New OracleDataReader(table)
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd = MakeCommand()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using cmd = MakeCommand()
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Private Function MakeCommand() As MySqlCommand
            Dim cmd As New MySqlCommand(ToMySql(CommandText), Connection.Inner)
            If Connection.Current IsNot Nothing Then cmd.Transaction = Connection.Current.Inner
            For Each p As OracleParameter In Parameters.Items
                cmd.Parameters.AddWithValue("@" & p.ParameterName, p.Value)
            Next
            Return cmd
        End Function

        ' Turns Oracle binds (:NAME) into MySqlConnector's (@NAME), leaving quoted literals alone.
        Private Shared Function ToMySql(sql As String) As String
            Dim sb As New Text.StringBuilder()
            Dim quoted As Boolean = False
            For i As Integer = 0 To sql.Length - 1
                Dim c As Char = sql(i)
                If c = "'"c Then quoted = Not quoted
                If c = ":"c AndAlso Not quoted AndAlso i + 1 < sql.Length AndAlso (Char.IsLetter(sql(i + 1)) OrElse sql(i + 1) = "_"c) Then
                    sb.Append("@"c)
                Else
                    sb.Append(c)
                End If
            Next
            Return sb.ToString()
        End Function
    End Class

    Public Class OracleParameterCollection
        Friend Items As New List(Of OracleParameter)

        Public Function AddWithValue(name As String, value As Object) As OracleParameter
            Dim p As New OracleParameter With {.ParameterName = name, .Value = value}
            Items.Add(p)
            Return p
        End Function
    End Class

    Public Class OracleParameter
        Public Property ParameterName As String
        Public Property Value As Object
    End Class

End Namespace
