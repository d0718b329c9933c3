Imports System.Data.OracleClient

''' <summary>The form only hands this object the shared connection and the common routines.</summary>
Public Class clsSyohn
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
End Class
