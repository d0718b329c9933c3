' Stand-in for Oracle's client (System.Data.OracleClient), handing on to MariaDB through MySqlConnector.
' The rows are already read into a DataTable; every call is handed on to a DataTableReader over it
' (DataTableReader itself is sealed, so this derives from DbDataReader instead).
Imports System.Data.Common

Namespace System.Data.OracleClient

    Public Class OracleDataReader
        Inherits DbDataReader
        Private R As DataTableReader

        ''' <summary>
        ''' The rows arrive already fully read into the table. Unlike the Oracle client's reader,
        ''' nothing is fetched from the database after this, and Close releases no server resources.
        ''' </summary>
        Friend Sub New(table As DataTable)
            R = New DataTableReader(table)
        End Sub

        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                ' Values come in the types MySqlConnector gives for the MariaDB columns, not those
                ' the Oracle client uses (such as Decimal for every NUMBER), so casts in callers
                ' see different types.
                Return R(ordinal)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return R(name)
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return R.HasRows
            End Get
        End Property
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return R.FieldCount
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return R.IsClosed
            End Get
        End Property
        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return R.Depth
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return R.RecordsAffected
            End Get
        End Property

        Public Overrides Sub Close()
            R.Close()
        End Sub
        Public Overrides Function Read() As Boolean
            Return R.Read()
        End Function
        Public Overrides Function NextResult() As Boolean
            Return R.NextResult()
        End Function
        Public Overrides Function GetSchemaTable() As DataTable
            Return R.GetSchemaTable()
        End Function
        Public Overrides Function GetEnumerator() As IEnumerator
            Return R.GetEnumerator()
        End Function
        Public Overrides Function GetName(i As Integer) As String
            Return R.GetName(i)
        End Function
        Public Overrides Function GetOrdinal(name As String) As Integer
            Return R.GetOrdinal(name)
        End Function
        Public Overrides Function GetDataTypeName(i As Integer) As String
            ' Gives the DataTable column's .NET type name, not an Oracle type name such as NUMBER.
            Return R.GetDataTypeName(i)
        End Function
        Public Overrides Function GetFieldType(i As Integer) As Type
            Return R.GetFieldType(i)
        End Function
        Public Overrides Function GetValue(i As Integer) As Object
            Return R.GetValue(i)
        End Function
        Public Overrides Function GetValues(values As Object()) As Integer
            Return R.GetValues(values)
        End Function
        Public Overrides Function IsDBNull(i As Integer) As Boolean
            Return R.IsDBNull(i)
        End Function
        Public Overrides Function GetBoolean(i As Integer) As Boolean
            Return R.GetBoolean(i)
        End Function
        Public Overrides Function GetByte(i As Integer) As Byte
            Return R.GetByte(i)
        End Function
        Public Overrides Function GetChar(i As Integer) As Char
            Return R.GetChar(i)
        End Function
        Public Overrides Function GetDateTime(i As Integer) As DateTime
            Return R.GetDateTime(i)
        End Function
        Public Overrides Function GetDecimal(i As Integer) As Decimal
            Return R.GetDecimal(i)
        End Function
        Public Overrides Function GetDouble(i As Integer) As Double
            Return R.GetDouble(i)
        End Function
        Public Overrides Function GetFloat(i As Integer) As Single
            Return R.GetFloat(i)
        End Function
        Public Overrides Function GetGuid(i As Integer) As Guid
            Return R.GetGuid(i)
        End Function
        Public Overrides Function GetInt16(i As Integer) As Short
            Return R.GetInt16(i)
        End Function
        Public Overrides Function GetInt32(i As Integer) As Integer
            Return R.GetInt32(i)
        End Function
        Public Overrides Function GetInt64(i As Integer) As Long
            Return R.GetInt64(i)
        End Function
        Public Overrides Function GetString(i As Integer) As String
            Return R.GetString(i)
        End Function
        Public Overrides Function GetBytes(i As Integer, offset As Long, buffer As Byte(), bufferOffset As Integer, length As Integer) As Long
            Return R.GetBytes(i, offset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetChars(i As Integer, offset As Long, buffer As Char(), bufferOffset As Integer, length As Integer) As Long
            Return R.GetChars(i, offset, buffer, bufferOffset, length)
        End Function
    End Class

End Namespace
