Imports System.Data.OracleClient

''' <summary>The price-change reservations (BAIHN2).</summary>
Public Class clsBaihn
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
    Public mintKaisya As Integer

    ''' <summary>
    ''' Fills dtbData with company mintKaisya's reservations that start on intDate in the store and
    ''' code ranges.
    ''' </summary>
    Public Function Fnc売変適用取得(ByVal dtbData As DataTable, ByVal intTenpo_S As Integer, ByVal intTenpo_E As Integer, ByVal intDate As Integer, ByVal intCd_S As Integer, ByVal intCd_E As Integer) As Boolean
        ' Runs on mcnnMate, which must already be open, without a transaction.
        Dim cmd As New OracleCommand()
        cmd.Connection = mcnnMate
        ' Both ranges are inclusive and STRDATE must match exactly.
        cmd.CommandText = "SELECT TENPO, CD, JAN, UKIN, UKINS FROM BAIHN2 WHERE KAISYA = :KAISYA AND TENPO BETWEEN :TENPO_S AND :TENPO_E AND STRDATE = :STRDATE AND CD BETWEEN :CD_S AND :CD_E ORDER BY TENPO, CD, JAN"
        cmd.Parameters.AddWithValue("KAISYA", mintKaisya)
        cmd.Parameters.AddWithValue("TENPO_S", intTenpo_S)
        cmd.Parameters.AddWithValue("TENPO_E", intTenpo_E)
        cmd.Parameters.AddWithValue("STRDATE", intDate)
        cmd.Parameters.AddWithValue("CD_S", intCd_S)
        cmd.Parameters.AddWithValue("CD_E", intCd_E)
        Dim drBAIHN As OracleDataReader = cmd.ExecuteReader()
        ' Clear first so only rows from this query remain; Load fills dtbData from the reader.
        dtbData.Clear()
        dtbData.Load(drBAIHN)
        drBAIHN.Close()
        ' True when at least one row matched.
        Return dtbData.Rows.Count > 0
    End Function
End Class
