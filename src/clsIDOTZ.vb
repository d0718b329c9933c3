Imports System.Data.OracleClient

''' <summary>
''' The stock transfer records (IDOTZ). A slip is the key mudtKey with the lines 1 ..
''' mintM_udt_Max of mudtM; writes run inside mtrnOracle, the transaction the caller begins.
''' </summary>
Public Class clsIDOTZ
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
    Public mintKaisya As Integer
    Public mstrPGMID As String
    ''' <summary>
    ''' Must be begun by the caller on mcnnMate before any write; fncCommand attaches it to every
    ''' command.
    ''' </summary>
    Public mtrnOracle As OracleTransaction
    Public mudtKey As udtKey
    ''' <summary>
    ''' Index 0 is unused; lines go in 1..mintM_udt_Max.
    ''' </summary>
    Public mudtM(0) As udtM
    Public mintM_udt_Max As Integer

    ''' <summary>
    ''' The order must match objValue in the insert, and each column name is also used as its
    ''' parameter name.
    ''' </summary>
    Private Const C_列 As String = "KAISYA,S_DATE,KUBN,TENPO,DDATE,DENP,SEQ,MKUBN,GYO,BGYO,SIIRE,BUMON,ABUMON,JAN,ITAK,TAXKUBN,KOSU,DKIN,DKINS,UKIN,UKINS,DKEI,DKEIS,UKEI,UKEIS,FRKUBN,SKUBN,MEMO,ZKOSIN,NDATE,DENPR,HINBAN,COLONO,SIZENO,KISETU,COLONAME,SIZENAME,SIDATE,SISEQ,SIMGYO,SENDFLAG,PGMID"

    Public Structure udtKey
        Public intKAISYA As Integer
        Public intS_DATE As Integer
        Public intKUBN As Integer
        Public intTENPO As Integer
        Public intDDATE As Integer
        Public intDENP As Integer
        Public intSEQ As Integer
    End Structure

    Public Structure udtM
        Public intMKUBN As Integer
        Public intGYO As Integer
        Public intBGYO As Integer
        Public intSIIRE As Integer
        Public intBUMON As Integer
        Public intABUMON As Integer
        Public lngJAN As Long
        Public intITAK As Integer
        Public intTAXKUBN As Integer
        Public decKOSU As Decimal
        Public decDKIN As Decimal
        Public decDKINS As Decimal
        Public decUKIN As Decimal
        Public decUKINS As Decimal
        Public decDKEI As Decimal
        Public decDKEIS As Decimal
        Public decUKEI As Decimal
        Public decUKEIS As Decimal
        Public intFRKUBN As Integer
        Public intSKUBN As Integer
        Public strMEMO As String
        Public intZKOSIN As Integer
        Public intNDATE As Integer
        Public intDENPR As Integer
        Public strHINBAN As String
        Public intCOLONO As Integer
        Public intSIZENO As Integer
        Public intKISETU As Integer
        Public strCOLONAME As String
        Public strSIZENAME As String
        Public intSIDATE As Integer
        Public intSISEQ As Integer
        Public intSIMGYO As Integer
        Public intSENDFLAG As Integer
    End Structure

    Public Sub Sub初期設定()
        ' Resets the key and lines; call before building a new slip.
        mudtKey = New udtKey
        ReDim mudtM(0)
        mintM_udt_Max = 0
    End Sub

    ''' <summary>
    ''' Deletes the records of company, date and KUBN of mudtKey with reason code decFRKUBN in the
    ''' store range. False, with the error logged, when the delete fails.
    ''' </summary>
    Public Function FncIdotz_KAKUDOUP_Delete_Syori2(ByVal intTenpo_S As Integer, ByVal intTenpo_E As Integer, ByVal decFRKUBN As Decimal) As Boolean
        Dim cmd As OracleCommand = fncCommand("DELETE FROM IDOTZ WHERE KAISYA = :KAISYA AND S_DATE = :S_DATE AND KUBN = :KUBN AND FRKUBN = :FRKUBN AND TENPO BETWEEN :TENPO_S AND :TENPO_E")
        cmd.Parameters.AddWithValue("KAISYA", mudtKey.intKAISYA)
        cmd.Parameters.AddWithValue("S_DATE", mudtKey.intS_DATE)
        cmd.Parameters.AddWithValue("KUBN", mudtKey.intKUBN)
        cmd.Parameters.AddWithValue("FRKUBN", decFRKUBN)
        cmd.Parameters.AddWithValue("TENPO_S", intTenpo_S)
        cmd.Parameters.AddWithValue("TENPO_E", intTenpo_E)
        ' Nothing is committed here; the caller commits or rolls back mtrnOracle.
        Return fncExecute(cmd)
    End Function

    ''' <summary>
    ''' Writes lines 1 .. mintM_udt_Max as records under mudtKey. False, with the error logged, when
    ''' a write fails.
    ''' </summary>
    Public Function FncIdotz_KAKUDOUP_Insert_Syori() As Boolean
        Dim str列() As String = Split(C_列, ",")
        ' Replace puts ":" after every comma and the literal supplies the first, giving "VALUES
        ' (:KAISYA,:S_DATE,...)".
        Dim strSQL As String = "INSERT INTO IDOTZ (" & C_列 & ") VALUES (:" & Replace(C_列, ",", ",:") & ")"
        ' With mintM_udt_Max 0 no rows are written and True is returned.
        For intI As Integer = 1 To mintM_udt_Max
            Dim cmd As OracleCommand = fncCommand(strSQL)
            With mudtM(intI)
                ' 7 key values plus 34 line fields plus mstrPGMID give 42 values, one per column
                ' in C_列.
                Dim objValue() As Object = {mudtKey.intKAISYA, mudtKey.intS_DATE, mudtKey.intKUBN, mudtKey.intTENPO, mudtKey.intDDATE, mudtKey.intDENP, mudtKey.intSEQ,
                    .intMKUBN, .intGYO, .intBGYO, .intSIIRE, .intBUMON, .intABUMON, .lngJAN, .intITAK, .intTAXKUBN, .decKOSU,
                    .decDKIN, .decDKINS, .decUKIN, .decUKINS, .decDKEI, .decDKEIS, .decUKEI, .decUKEIS, .intFRKUBN, .intSKUBN,
                    .strMEMO, .intZKOSIN, .intNDATE, .intDENPR, .strHINBAN, .intCOLONO, .intSIZENO, .intKISETU, .strCOLONAME,
                    .strSIZENAME, .intSIDATE, .intSISEQ, .intSIMGYO, .intSENDFLAG, mstrPGMID}
                ' Names and values are paired by position, so adding a column means changing both
                ' C_列 and objValue in the same order.
                For intC As Integer = 0 To str列.GetUpperBound(0)
                    cmd.Parameters.AddWithValue(str列(intC), objValue(intC))
                Next
            End With
            If fncExecute(cmd) = False Then
                ' Stops at the first failed row; rows already written stay in the transaction for
                ' the caller to roll back.
                Return False
            End If
        Next
        Return True
    End Function

    Private Function fncCommand(ByVal strSQL As String) As OracleCommand
        fncCommand = New OracleCommand()
        fncCommand.Connection = mcnnMate
        fncCommand.Transaction = mtrnOracle
        fncCommand.CommandText = strSQL
    End Function

    Private Function fncExecute(ByVal cmd As OracleCommand) As Boolean
        Try
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As System.Exception
            ' Logs the SQL text with the error and returns False instead of throwing.
            mobjcommDB.psbログ出力ERR_LOG(mstrPGMID, cmd.CommandText, ex)
            Return False
        End Try
    End Function
End Class
