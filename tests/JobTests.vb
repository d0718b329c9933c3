<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>One test a job, run as a user runs the program (or, for a calling program, through the form's properties).</summary>
Public Class JobTests

    ''' <summary>
    ''' This is the main dialog's whole title; tests look it up with an exact match.
    ''' </summary>
    Private Const C_DIALOG As String = "MT0556予約売価適用処理"

    <Fact>
    Public Sub Start_ReadsSettingsAndDefinitionAndOpensTheDialog()
        ' The two arguments become the SNAME 999/368 values. The F12 test expects 21 as FRKUBN for
        ' a price fall and 22 for a rise.
        Reset(21, 22)
        Dim p = Start("")
        Dim strDialog As String = Window(C_DIALOG, True)
        ' Reset deleted this file, so its presence shows the program wrote it.
        Assert.True(File.Exists(DefinitionFile), "the missing screen definition is created")
        Quit(p, strDialog)
        ' (.|\n)* lets the start and end entries sit on different log lines.
        Assert.Matches("MT0556 ,起動(.|\n)*MT0556 ,終了", Log())
    End Sub

    <Fact>
    Public Sub Start_WithAnUnreadableDefinition_ShowsMessage90AndEnds()
        Reset(21, 22)
        File.WriteAllText(DefinitionFile, "garbage")
        Dim p = Start("")
        ' The message box title only contains MT0556, so the search is not exact. Return closes
        ' it, and the program must then end by itself.
        Keys(Window("MT0556", True), "Return")
        Ends(p)
        Assert.Equal("garbage", File.ReadAllText(DefinitionFile))
    End Sub

    <Fact>
    Public Sub F12_ReplacesTheDaysRecordsWithOneSlipPerStoreAndSign()
        Reset(21, 22)
        ' Stock is 8+5-3=10, so 3000 at the old price and 2500 at the new. The fall of 500 is
        ' expected as KUBN 11, FRKUBN 21.
        Item(3, 4901, 8, 5, 3, 300, 250, Today)     '10 in stock: 3000 -> 2500
        ' Stock is 2+0-0=2, so 200 becomes 300. The rise of 100 is expected as KUBN 12, FRKUBN 22.
        Item(5, 4902, 2, 0, 0, 100, 150, Today)     ' 2 in stock:  200 ->  300
        ' This row already exists for the same day and store 3. It must be gone, because only the
        ' two new rows are expected.
        Sql("INSERT INTO IDOTZ (KAISYA, S_DATE, KUBN, TENPO, FRKUBN, UKEI) VALUES (1, @p0, 11, 3, 21, 999)", Ymd(Today))
        Dim p = Start("")
        Dim strDialog As String = Window(C_DIALOG, True)
        Keys(strDialog, "F12", C_STORE_BOX)
        Keys(Window("確認", True), "Return")
        Quit(p, strDialog)
        Dim t = Rows("SELECT TENPO, KUBN, FRKUBN, UKEI, GYO, JAN, PGMID FROM IDOTZ ORDER BY TENPO")
        Assert.Equal(2, t.Rows.Count)
        Assert.Equal({3, 11, 21, 500D, 1, 4901L, "MT0556"}, t.Rows(0).ItemArray)
        Assert.Equal({5, 12, 22, 100D, 1, 4902L, "MT0556"}, t.Rows(1).ItemArray)
        Assert.Contains("手動 売価差額在庫データ適用を実行しました。", Log())
    End Sub

    <Fact>
    Public Sub CommandLine_RunsEachListedStoreAndEndsByItself()
        Reset(21, 22)
        ' The run date the test expects is tomorrow when the test starts at or after noon.
        Dim dtmRun As Date = If(Now.Hour >= 12, Today.AddDays(1), Today)
        For Each intTenpo As Integer In {3, 5, 7}
            Item(intTenpo, 4900 + intTenpo, 8, 5, 3, 300, 250, dtmRun)
        Next
        ' The arguments are date mode 1, stores 3-7 and codes 0..999. There are items at 3, 5 and
        ' 7, but rows are expected only for 3 and 7, with two 自動 log entries.
        Dim p = Start("1,3-7,0,999")
        Ends(p)
        Assert.Equal("3,7", Values("SELECT TENPO FROM IDOTZ WHERE S_DATE = @p0 ORDER BY TENPO", Ymd(dtmRun)))
        ' Splitting on the text and subtracting one counts its occurrences.
        Assert.Equal(2, Split(Log(), "自動 売価差額在庫データ適用を実行しました。").Length - 1)
    End Sub

    <Fact>
    Public Sub Caller_RunsUnattendedThroughTheProperties()
        Reset(21, 22)
        ' Store 4 is outside the store range 3..3, and code 9 is outside the code range 1..5. Only
        ' 4903 is expected, with 10 in stock times 50 = 500.00.
        Item(3, 4903, 8, 5, 3, 300, 250, Today, 2)
        Item(4, 4904, 8, 5, 3, 300, 250, Today, 2)
        Item(3, 4913, 8, 5, 3, 300, 250, Today, 9)
        Caller(3, 3, 1, 5)
        Assert.Equal("3 4903 500.00", Values("SELECT CONCAT(TENPO, ' ', JAN, ' ', UKEI) FROM IDOTZ"))
    End Sub

    <Fact>
    Public Sub F1_SavesStaffNumberLevelAndCsvFolder()
        Reset(21, 22)
        ' The staff number 7 is expected back zero-padded to five digits, 00007. The level and the
        ' CSV folder are expected as written.
        File.WriteAllText(SettingsFile, File.ReadAllText(SettingsFile, Shift_JIS).Replace("<Xml担当者>00001<", "<Xml担当者>7<").Replace("<Xml担当Level>0<", "<Xml担当Level>3<").Replace("<XmlCSV_WRITE_PATHLast>CSV<", "<XmlCSV_WRITE_PATHLast>OUT<"), Shift_JIS)
        Dim p = Start("")
        Quit(p, Window(C_DIALOG, True))
        Dim strSettings As String = File.ReadAllText(SettingsFile, Shift_JIS)
        Assert.Contains("<Xml担当者>00007<", strSettings)
        Assert.Contains("<Xml担当Level>3<", strSettings)
        Assert.Contains("<XmlCSV_WRITE_PATHLast>OUT<", strSettings)
    End Sub

    <Fact>
    Public Sub ShiftF1_TheStaffNumberTypedInIsTheOneF1Saves()
        Reset(21, 22)
        Dim p = Start("")
        Dim strDialog As String = Window(C_DIALOG, True)
        Keys(strDialog, "shift+F1", C_STORE_BOX)
        Dim strInput As String = Window("担当者", True)
        ' Five BackSpaces clear the five-digit staff number before 123 is typed, which is then
        ' saved as 00123.
        Keys(strInput, "End BackSpace BackSpace BackSpace BackSpace BackSpace")
        Type(strInput, "123")
        Keys(strInput, "Return")
        Quit(p, strDialog)
        Assert.Contains("<Xml担当者>00123<", File.ReadAllText(SettingsFile, Shift_JIS))
    End Sub

    <Fact>
    Public Sub ShiftF5_TheSettingsDialogSavesTheDefinitionTheNextStartReads()
        Reset(21, 22)
        Dim p = Start("")
        Dim strDialog As String = Window(C_DIALOG, True)
        Keys(strDialog, "shift+F5", C_STORE_BOX)
        Dim strSettings As String = Window("設定", True)
        Keys(strSettings, "Down Right")
        ' This typed definition line carries testtitle. The next start's window title,
        ' MT0556testtitle, shows that the saved definition was read.
        Type(strSettings, "Use,,0001,000,0000,0000,0000,0000,0999,00000,0000,,000000000,0000000000000,0000000000000,0000000000,00000000,testtitle,,")
        Keys(strSettings, "Return")
        Keys(Window("OK", True), "space")
        Quit(p, strDialog)
        p = Start("")
        Quit(p, Window("MT0556testtitle", True))
    End Sub

End Class
