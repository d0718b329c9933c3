''' <summary>The rules and error paths the jobs rest on.</summary>
Public Class RuleTests

    ''' <summary>
    ''' Each IDOTZ row of the given day becomes one space-separated string, so an assertion can
    ''' compare whole rows as one comma-joined text.
    ''' </summary>
    Private Const C_IDOTZ As String = "SELECT CONCAT_WS(' ', TENPO, KUBN, FRKUBN, JAN, GYO, UKEI, UKEIS) FROM IDOTZ WHERE S_DATE = @p0"

    <Fact>
    Public Sub Slips_OnePerStoreAndSign_LinesNumbered_RerunReplacesOnlyItsOwnRecords()
        ' Reason code 21 goes with the markdown rows (KUBN 11) and 22 with the markup row (KUBN
        ' 12), as the expected rows below show.
        Reset(21, 22)
        Item(3, 4901, 10, 0, 0, 300, 250, Today)    '-500
        Item(3, 4902, 2, 0, 0, 300, 250, Today)     '-100
        Item(3, 4903, 1, 0, 0, 100, 150, Today)     '+50
        Item(4, 4904, 1, 0, 0, 300, 200, Today)     '-100
        Dim intYesterday As Integer = Ymd(Today.AddDays(-1))
        ' These two rows belong to neither reason code of this run: one is dated yesterday and one
        ' is today under reason code 99, and both must survive.
        Sql("INSERT INTO IDOTZ (KAISYA, S_DATE, KUBN, TENPO, FRKUBN, UKEI) VALUES (1, @p0, 11, 3, 21, 7), (1, @p1, 11, 3, 99, 8)", intYesterday, Ymd(Today))
        ' Running the same ranges twice proves that a rerun rewrites its own rows instead of
        ' adding a second set.
        Caller(0, 99999, 0, 999)
        Caller(0, 99999, 0, 999)
        Assert.Equal("3 11 21 4901 1 500.00 500.00,3 11 21 4902 2 100.00 100.00,3 11 99 0 0 8.00 0.00,3 12 22 4903 1 50.00 50.00,4 11 21 4904 1 100.00 100.00",
                     Values(C_IDOTZ & " ORDER BY TENPO, KUBN, FRKUBN, GYO", Ymd(Today)))
        ' There is one slip per store and sign: store 3 has a markdown slip and a markup slip, and
        ' store 4 has one markdown slip.
        Assert.Equal("3 11 1,3 12 1,4 11 1", Values("SELECT CONCAT_WS(' ', TENPO, KUBN, COUNT(DISTINCT DENP)) FROM IDOTZ WHERE S_DATE = @p0 AND FRKUBN IN (21, 22) GROUP BY TENPO, KUBN ORDER BY TENPO, KUBN", Ymd(Today)))
        ' Three distinct numbers in all, so slips of different stores do not share a number.
        Assert.Equal("3", Values("SELECT COUNT(DISTINCT DENP) FROM IDOTZ WHERE S_DATE = @p0 AND FRKUBN IN (21, 22)", Ymd(Today)))
        ' Yesterday's row keeps its 7, so only today's rows are replaced.
        Assert.Equal("7.00", Values("SELECT UKEI FROM IDOTZ WHERE S_DATE = @p0", intYesterday))
    End Sub

    <Fact>
    Public Sub Query_CountsStockAndTransfers_KeepsOnlyReservationsInForceInTheRanges()
        Reset(21, 0)
        ' 12 units × (300 − 250) gives the 600 in the expected row.
        Item(3, 4901, 8, 5, 3, 300, 250, Today)                 'written: 10 + 2 moved in
        ' The assertion's KUBN > 1 filter leaves out this transfer row itself.
        Sql("INSERT INTO IDOTZ (KAISYA, S_DATE, KUBN, TENPO, JAN, KOSU, UKEI, UKEIS) VALUES (1, @p0, 1, 3, 4901, 2, 600, 600)", Ymd(Today.AddDays(-1)))
        Item(3, 4902, 8, 0, 0, 100, 150, Today)                 'a rise, and no markup code
        Item(3, 4903, 8, 0, 0, 300, 250, Today, 7)              'code outside 0..5
        Item(3, 4904, 8, 0, 0, 300, 250, Today.AddDays(1))      'starts tomorrow
        Item(9, 4905, 8, 0, 0, 300, 250, Today)                 'store outside 0..5
        Item(3, 4906, 8, 0, 0, 300, 250, Today)
        Sql("UPDATE SYOHN SET UKIN = 240 WHERE CD = 4906")      'price not yet in the item master
        ' With both ranges at 0..5, item 4903 and store 9 are left out.
        Caller(0, 5, 0, 5)
        Assert.Equal("3 11 21 4901 1 600.00 600.00", Values(C_IDOTZ & " AND KUBN > 1", Ymd(Today)))
    End Sub

    <Fact>
    Public Sub FailedSlip_RollsBackOnlyItself_AndIsLogged()
        Reset(21, 22)
        Item(3, 4901, 10, 0, 0, 300, 250, Today)
        Item(4, 4902, 10, 0, 0, 300, 250, Today)
        ' The insert for store 4 fails, while the insert for store 3 goes through.
        Sql("ALTER TABLE IDOTZ ADD CONSTRAINT NOT_STORE_4 CHECK (TENPO <> 4)")
        Try
            Caller(0, 99999, 0, 999)
        Finally
            Sql("ALTER TABLE IDOTZ DROP CONSTRAINT NOT_STORE_4")
        End Try
        ' Store 3's slip stays written although store 4's failed.
        Assert.Equal("3", Values("SELECT TENPO FROM IDOTZ"))
        Assert.Matches("MT0556 ,エラー ,INSERT INTO IDOTZ", Log())
    End Sub

    <Fact>
    Public Sub Unattended_WithBothReasonCodes0_OnlyLogsThatItIsOff()
        Reset(0, 0)
        Item(3, 4901, 10, 0, 0, 300, 250, Today)
        Caller(0, 99999, 0, 999)
        Assert.Equal("", Values("SELECT TENPO FROM IDOTZ"))
        Assert.Contains("対象外", Log())
        Assert.DoesNotContain("売価差額", Log())
    End Sub

    <Fact>
    Public Sub F12_BothReasonCodes0Warn_NothingToApplyShowsMessage15_AnotherDayNeedsYes_MarkdownCodeAloneRuns()
        Reset(0, 0)
        Item(3, 4901, 10, 0, 0, 300, 250, Today)
        Dim p = Start("")
        ' With both codes at 0, F12 brings up a warning, and dismissing it with Return writes
        ' nothing.
        Dim strDialog As String = Window("MT0556予約売価適用処理", True)
        Keys(strDialog, "F12", C_STORE_BOX)
        Keys(Window("警告", True), "Return")
        Quit(p, strDialog)
        Assert.Equal("", Values("SELECT TENPO FROM IDOTZ"))

        ' No Item call follows this reset, so the run only confirms and logs that there is nothing
        ' to apply.
        Reset(21, 0)
        p = Start("")
        strDialog = Window("MT0556予約売価適用処理", True)
        Keys(strDialog, "F12", C_STORE_BOX)
        Keys(Window("MT0556", True), "Return")
        Quit(p, strDialog)
        Assert.Contains("実行すべき差額データはありませんでした。", Log())

        Item(3, 4901, 10, 0, 0, 300, 250, Today.AddDays(-1))
        p = Start("")
        strDialog = Window("MT0556予約売価適用処理", True)
        ' End plus ten BackSpaces clears the ten characters of a yyyy/MM/dd date.
        Keys(strDialog, "End BackSpace BackSpace BackSpace BackSpace BackSpace BackSpace BackSpace BackSpace BackSpace BackSpace", C_DATE_BOX)
        Type(strDialog, Format(Today.AddDays(-1), "yyyy/MM/dd"))
        Keys(strDialog, "F12", C_DATE_BOX)
        ' Answering No to running for another day must leave IDOTZ empty.
        Keys(Window("No", True), "space")
        Assert.Equal("", Values("SELECT TENPO FROM IDOTZ"))
        Keys(strDialog, "F12", C_STORE_BOX)
        ' Yes, then the confirmation, writes the slip dated yesterday: 10 × 50 = 500.
        Keys(Window("Yes", True), "space")
        Keys(Window("確認", True), "Return")
        Quit(p, strDialog)
        Assert.Equal("3 11 21 4901 1 500.00 500.00", Values(C_IDOTZ, Ymd(Today.AddDays(-1))))
    End Sub

End Class
