Imports System.Data.OracleClient

''' <summary>The system master (SYSTM): the business year's first month and the closing day.</summary>
Public Class clsSystm
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
    Public mudtSYSTM(0) As udtSYSTM

    Public Structure udtSYSTM
        Public mintKAISYA As Integer
        Public mintHAJIME As Integer
        Public mintSIME As Integer
    End Structure

    Public Sub subシステム_Clear_All()
        ReDim mudtSYSTM(0)
    End Sub

    ''' <summary>Reads the row of company mudtSYSTM(0).mintKAISYA; True when found.</summary>
    Public Function fncシステム_get() As Boolean
        Dim cmd As New OracleCommand()
        cmd.Connection = mcnnMate
        cmd.CommandText = "SELECT HAJIME, SIME FROM SYSTM WHERE KAISYA = :KAISYA"
        cmd.Parameters.AddWithValue("KAISYA", mudtSYSTM(0).mintKAISYA)
        Dim drSYSTM As OracleDataReader = cmd.ExecuteReader()
        fncシステム_get = drSYSTM.Read()
        If fncシステム_get Then
            mudtSYSTM(0).mintHAJIME = drSYSTM("HAJIME")
            mudtSYSTM(0).mintSIME = drSYSTM("SIME")
        End If
        drSYSTM.Close()
    End Function
End Class
