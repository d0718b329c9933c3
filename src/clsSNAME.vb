Imports System.Data.OracleClient

''' <summary>The other-name master (SNAME): values kept per company, main and sub code.</summary>
Public Class clsSNAME
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
    Public mudtSNAME(0) As udtSNAME

    Public Structure udtSNAME
        Public mintKAISYA As Integer
        Public mintMAIN As Integer
        Public mlngSUB As Long
        Public mdecVALUE1 As Decimal
        Public mdecVALUE2 As Decimal
    End Structure

    ''' <summary>Reads VALUE1 and VALUE2 of the codes in mudtSNAME(0); True when found.</summary>
    Public Function fncその他名_get() As Boolean
        Dim cmd As New OracleCommand()
        cmd.Connection = mcnnMate
        cmd.CommandText = "SELECT VALUE1, VALUE2 FROM SNAME WHERE KAISYA = :KAISYA AND MAIN = :MAIN AND SUB = :SUB"
        cmd.Parameters.AddWithValue("KAISYA", mudtSNAME(0).mintKAISYA)
        cmd.Parameters.AddWithValue("MAIN", mudtSNAME(0).mintMAIN)
        cmd.Parameters.AddWithValue("SUB", mudtSNAME(0).mlngSUB)
        Dim drSNAME As OracleDataReader = cmd.ExecuteReader()
        fncその他名_get = drSNAME.Read()
        If fncその他名_get Then
            mudtSNAME(0).mdecVALUE1 = drSNAME("VALUE1")
            mudtSNAME(0).mdecVALUE2 = drSNAME("VALUE2")
        End If
        drSNAME.Close()
    End Function
End Class
