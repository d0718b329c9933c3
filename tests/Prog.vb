Imports System.Diagnostics
Imports MySqlConnector

''' <summary>
''' Runs the built program as a user does (mono MT0556.exe under Xvfb, keys sent with xdotool) and
''' reads and writes the test database.
''' </summary>
Public Module Prog

    Public ReadOnly Dir As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly SettingsFile As String = Path.Combine(Dir, "INI", "初期設定.xml")
    Public ReadOnly DefinitionFile As String = Path.Combine(Dir, "INI", "MT0556_売変差額在庫データ作成.xml")
    Public ReadOnly LogFile As String = Path.Combine(Dir, "LOG", "MT0556.log")
    Public ReadOnly Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    Public Const C_STORE_BOX As String = "230 135"
    Public Const C_DATE_BOX As String = "230 210"
    Private Const C_CONN As String = "Server=localhost;Port=3306;Database=mt0556;User ID=mt0556;Password=mt0556"

    ''' <summary>A statement whose values are handed in beside it, as @p0, @p1 and so on.</summary>
    Public Sub Sql(ByVal strSQL As String, ByVal ParamArray objValues() As Object)
        Using cnn As New MySqlConnection(C_CONN), cmd As MySqlCommand = Command(strSQL, cnn, objValues)
            cnn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Rows(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As DataTable
        Rows = New DataTable
        Using cnn As New MySqlConnection(C_CONN), cmd As MySqlCommand = Command(strSQL, cnn, objValues)
            cnn.Open()
            Rows.Load(cmd.ExecuteReader())
        End Using
    End Function

    ''' <summary>The first column of the rows, joined with commas.</summary>
    Public Function Values(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As String
        Values = ""
        For Each dtr As DataRow In Rows(strSQL, objValues).Rows
            Values = Values & If(Values = "", "", ",") & dtr(0).ToString()
        Next
    End Function

    Private Function Command(ByVal strSQL As String, ByVal cnn As MySqlConnection, ByVal objValues() As Object) As MySqlCommand
        Command = New MySqlCommand(strSQL, cnn)
        For intIdx As Integer = 0 To objValues.Length - 1
            Command.Parameters.AddWithValue("@p" & intIdx, objValues(intIdx))
        Next
    End Function

    Public Function Ymd(ByVal dtm As Date) As Integer
        Return CInt(Format(dtm, "yyyyMMdd"))
    End Function

    ''' <summary>
    ''' Empties the tables, sets the reason codes (SNAME 999/368), and puts the settings file back,
    ''' with no screen definition file and no log.
    ''' </summary>
    Public Sub Reset(ByVal int格下 As Integer, ByVal int格上 As Integer)
        For Each strTable As String In Split("TENPO TANRI ZAITZ SITZM URTZM IDOTZ BAIHN2 SYOHN SNAME")
            Sql("DELETE FROM " & strTable)
        Next
        Sql("INSERT INTO SNAME (KAISYA, MAIN, SUB, VALUE1, VALUE2) VALUES (1, 999, 368, @p0, @p1)", int格下, int格上)
        File.Copy(Path.Combine(Dir, "..", "..", "..", "..", "src", "INI", "初期設定.xml"), SettingsFile, True)
        File.Delete(DefinitionFile)
        File.Delete(LogFile)
    End Sub

    ''' <summary>
    ''' One item of a store: counted at the stocktaking date (ten days ago), bought (five days ago)
    ''' and sold (three days ago), all at the old price; reserved at the new price (code intCd) from
    ''' dtmStart, SYOHN at the new price.
    ''' </summary>
    Public Sub Item(ByVal intTenpo As Integer, ByVal lngJan As Long, ByVal intCount As Integer, ByVal intBought As Integer, ByVal intSold As Integer,
                    ByVal intOld As Integer, ByVal intNew As Integer, ByVal dtmStart As Date, Optional ByVal intCd As Integer = 1)
        Sql("INSERT INTO TENPO (KAISYA, CD) VALUES (1, @p0)", intTenpo)
        Sql("INSERT INTO TANRI (KAISYA, CD, TAN_DATE) VALUES (1, @p0, @p1)", intTenpo, Ymd(Today.AddDays(-10)))
        Sql("INSERT INTO ZAITZ (KAISYA, TENPO, JAN, S_DATE, TAKOSU, TAUKEI, TAUKEIS) VALUES (1, @p0, @p1, @p2, @p3, @p4, @p4)", intTenpo, lngJan, Ymd(Today.AddDays(-10)), intCount, intCount * intOld)
        Sql("INSERT INTO SITZM (KAISYA, TENPO, JAN, S_DATE, KUBN, KOSU, UKEI, UKEIS) VALUES (1, @p0, @p1, @p2, 1, @p3, @p4, @p4)", intTenpo, lngJan, Ymd(Today.AddDays(-5)), intBought, intBought * intOld)
        Sql("INSERT INTO URTZM (KAISYA, TENPO, JAN, S_DATE, KUBN, KOSU, UKEI, UKEIS) VALUES (1, @p0, @p1, @p2, 1, @p3, @p4, @p4)", intTenpo, lngJan, Ymd(Today.AddDays(-3)), intSold, intSold * intOld)
        Sql("INSERT INTO BAIHN2 (KAISYA, TENPO, JAN, CD, STRDATE, UKIN, UKINS) VALUES (1, @p0, @p1, @p2, @p3, @p4, @p4)", intTenpo, lngJan, intCd, Ymd(dtmStart), intNew)
        Sql("INSERT INTO SYOHN (KAISYA, TENPO, CD, UKIN, UKINS) VALUES (1, @p0, @p1, @p2, @p2)", intTenpo, lngJan, intNew)
    End Sub

    ''' <summary>Runs the form unattended in this process, as a calling program does.</summary>
    Public Sub Caller(ByVal intTenpo_S As Integer, ByVal intTenpo_E As Integer, ByVal intCd_S As Integer, ByVal intCd_E As Integer)
        subObject_Create()
        Dim frm As New mFrmMT0556
        frm.PblnAutoRun = True
        frm.PstrTenpoBara = ""
        frm.PintTenpo_S = intTenpo_S
        frm.PintTenpo_E = intTenpo_E
        frm.PintCD_S = intCd_S
        frm.PintCD_E = intCd_E
        Application.Run(frm)
        ' Forms left to the finalizer crash Mono's finalizer thread.
        For Each frmUsed As Form In {frm, gFrmプリント範囲, gFrmMs_Get, gFrm買掛売掛明細}
            frmUsed.Dispose()
        Next
    End Sub

    Public Function Log() As String
        Return If(File.Exists(LogFile), File.ReadAllText(LogFile, Shift_JIS), "")
    End Function

    Public Function Start(ByVal strArgs As String) As Process
        Dim psi As New ProcessStartInfo("mono", "MT0556.exe " & strArgs)
        psi.WorkingDirectory = Dir
        psi.UseShellExecute = False
        Return Process.Start(psi)
    End Function

    Private Function Xdotool(ByVal strArgs As String) As String
        Dim psi As New ProcessStartInfo("xdotool", strArgs)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        Using p As Process = Process.Start(psi)
            Xdotool = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
        End Using
    End Function

    ''' <summary>Waits for a shown window whose title contains strTitle (the exact title when blnExact).</summary>
    Public Function Window(ByVal strTitle As String, Optional ByVal blnExact As Boolean = False) As String
        For intTry As Integer = 1 To 150
            For Each strId As String In Xdotool("search --onlyvisible --name .").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim strName As String = Xdotool("getwindowname " & strId).TrimEnd()
                If strName = strTitle OrElse (Not blnExact AndAlso strName.Contains(strTitle)) Then
                    Return strId
                End If
            Next
            Threading.Thread.Sleep(200)
        Next
        Throw New TimeoutException("no window " & strTitle)
    End Function

    ''' <summary>
    ''' Clicks into the window at strAt (Mono gives it the keyboard then; in the dialog, a box) and
    ''' sends the keys.
    ''' </summary>
    Public Sub Keys(ByVal strWindow As String, ByVal strKeys As String, Optional ByVal strAt As String = "4 4")
        Xdotool("mousemove --window " & strWindow & " " & strAt & " click 1")
        Threading.Thread.Sleep(200)
        Xdotool("key --window " & strWindow & " " & strKeys)
        Threading.Thread.Sleep(300)
    End Sub

    Public Sub Type(ByVal strWindow As String, ByVal strText As String)
        Xdotool("type --window " & strWindow & " " & strText)
    End Sub

    ''' <summary>Ends the program with F1 and waits for it.</summary>
    Public Sub Quit(ByVal p As Process, ByVal strDialog As String)
        Keys(strDialog, "F1", C_STORE_BOX)
        Ends(p)
    End Sub

    ''' <summary>Waits for the program to end; one that does not is killed, so no other test meets it.</summary>
    Public Sub Ends(ByVal p As Process)
        If p.WaitForExit(60000) = False Then
            p.Kill()
            Assert.Fail("the program did not end")
        End If
    End Sub

End Module
