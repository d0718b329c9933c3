Imports System.Data.OracleClient

''' <summary>
''' プリント範囲入力画面：ヘッダー（CntHP）、項目（gudt項目Data 等から作成）、ファンクションキー（CntFP）
''' 項目 n の From は 2n-1、To は 2n の番号でイベントを上げる。
''' </summary>
Public Class Frmプリント範囲
    Inherits Form

    Public CntHP As cntHaedPanel86.cntHaedPanel86
    Public CntFP As cntFkeyPanel86.cntFkeyPanel86

    ''' <summary>
    ''' Index 1..12 is F1..F12 and 13..24 is Shift+F1..F12; index 0 is unused. subFkey_Out ignores a
    ''' key whose entry is False, and subFkey_Function copies these values to CntFP.
    ''' </summary>
    Public Fkey(24) As Boolean                  'ファンクションキー使用可否
    Public mblnChk_Cancel As Boolean
    Public mstr画面定義_File As String
    Public mcnnMate As OracleConnection
    Public gobjCommDB As clsCommDB
    Public glngIni担当者 As Long

    ''' <summary>
    ''' Indexed 1..15 by item number and read in Load and subTxt_Enter, so it must be filled before
    ''' the form loads.
    ''' </summary>
    Public gudt項目Data() As udt項目Data
    ''' <summary>
    ''' Load reads entries 1..2 of the check-box array and 1..3 of the radio array; group n raises
    ''' Chk{n}Chg or Rbn{n}Chg.
    ''' </summary>
    Public gudtチェックボックス項目Data() As udtボックス項目Data
    Public gudtラジオボックス項目Data() As udtボックス項目Data
    Public gudtCommandData() As udtCommandData

    Public txt店舗From As NnsTextBox.NnsTextBox
    Public txt店舗To As NnsTextBox.NnsTextBox
    Public txt年月From As NnsTextBox.NnsTextBox
    Public txt年月To As NnsTextBox.NnsTextBox
    Public txt日付From As NnsTextBox.NnsTextBox
    Public txt日付To As NnsTextBox.NnsTextBox
    Public txtレポートFrom As NnsTextBox.NnsTextBox
    Public txtレポートTo As NnsTextBox.NnsTextBox
    Public cbo日付From As ComboBox

    ''' <summary>
    ''' Raised from Shown, so a handler runs after the form is first displayed.
    ''' </summary>
    Public Event Frmプリント範囲_ShownGo()
    ''' <summary>
    ''' e is the function-key number 1..24 after the Fkey check.
    ''' </summary>
    Public Event Frmプリント範囲_Out(ByVal e As Integer)
    ''' <summary>
    ''' For this and the text events below, e is the text box's Tag number.
    ''' </summary>
    Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
    Public Event Frmプリント範囲_Lost(ByVal e As Integer)
    Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)

    ''' <summary>
    ''' Element n holds the boxes for item n; element 0 is never created.
    ''' </summary>
    Private mtxtFrom(15) As NnsTextBox.NnsTextBox   '項目 1..15 From
    Private mtxtTo(15) As NnsTextBox.NnsTextBox     '項目 1..15 To

    ''' <summary>
    ''' Items 2 and 3 get today's month or date as their initial text and two extra bytes for the
    ''' "/" separators.
    ''' </summary>
    Private Const C_年月 As Integer = 2
    Private Const C_日付 As Integer = 3
    ''' <summary>
    ''' Function key 13 is Shift+F1 (1 + 12) and opens the staff-number change before the event is
    ''' raised.
    ''' </summary>
    Private Const C_F担当 As Integer = 13

    Public Sub New()
        Me.ClientSize = New Size(1000, 740)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.BackColor = Color.FromArgb(224, 224, 224)
        Me.Font = New Font(Me.Font.FontFamily, 11)
        Me.KeyPreview = True

        CntHP = New cntHaedPanel86.cntHaedPanel86
        CntHP.Dock = DockStyle.Top
        CntFP = New cntFkeyPanel86.cntFkeyPanel86
        CntFP.Dock = DockStyle.Bottom
        ' Panel clicks go through the same subFkey_Out as the keyboard, so the Fkey check applies
        ' to both.
        AddHandler CntFP.cntFP_Click, AddressOf subCntFP_Click

        '項目のテキストボックス（使う項目は Load で表示）
        Dim I As Integer
        ' All 30 boxes are created hidden at construction, so the named aliases and event wiring
        ' exist before Load. For example, I = 3 gives Tags 5 and 6.
        For I = 1 To 15
            mtxtFrom(I) = fncTxt_Create(I * 2 - 1)
            mtxtTo(I) = fncTxt_Create(I * 2)
        Next
        ' The aliases refer to the same instances as the arrays, so a value set through either is
        ' the same box.
        txt店舗From = mtxtFrom(1)
        txt店舗To = mtxtTo(1)
        txt年月From = mtxtFrom(C_年月)
        txt年月To = mtxtTo(C_年月)
        txt日付From = mtxtFrom(C_日付)
        txt日付To = mtxtTo(C_日付)
        txtレポートFrom = mtxtFrom(14)
        txtレポートTo = mtxtTo(14)

        cbo日付From = New ComboBox
        cbo日付From.DropDownStyle = ComboBoxStyle.DropDownList
        ' Hidden and not a tab stop here; Load only positions it beside txt日付From.
        cbo日付From.Visible = False
        cbo日付From.TabStop = False
        Me.Controls.Add(cbo日付From)

        Me.Controls.Add(CntFP)
        Me.Controls.Add(CntHP)
    End Sub

    Private Function fncTxt_Create(ByVal intNo As Integer) As NnsTextBox.NnsTextBox
        Dim txt As New NnsTextBox.NnsTextBox
        ' The Tag carries the event number; the handlers read it back with CInt.
        txt.Tag = intNo
        txt.Visible = False
        ' Left out of the tab order until subTxt_Set enables it for used items.
        txt.TabStop = False
        AddHandler txt.Enter, AddressOf subTxt_Enter
        AddHandler txt.Leave, AddressOf subTxt_Leave
        AddHandler txt.TextChanged, AddressOf subTxt_TextChanged
        Me.Controls.Add(txt)
        Return txt
    End Function

    '画面作成
    Private Sub Frmプリント範囲_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' sub担当者変更 changes this form field, not modMT0556.glngIni担当者.
        glngIni担当者 = modMT0556.glngIni担当者

        Dim I As Integer
        Dim intMax As Integer
        For I = 1 To 15
            With gudt項目Data(I)
                ' Only items with mintFlag 1 get a label and visible boxes; the rest stay hidden.
                If .mintFlag = 1 Then
                    intMax = .mintNnsMaxByte
                    ' A date item with mintNnsMaxByte 8 gets intMax 10, which fits "yyyy/MM/dd".
                    If I = C_年月 Or I = C_日付 Then intMax = intMax + 2 '区切り"/"分

                    Dim lbl As New Label
                    lbl.AutoSize = False
                    ' The label is 165 px wide and ends 5 px left of the box at mintPosX.
                    lbl.SetBounds(.mintPosX - 170, .mintPosY + 2, 165, 22)
                    lbl.TextAlign = ContentAlignment.MiddleRight
                    lbl.Text = Trim(.mstrName)
                    Me.Controls.Add(lbl)

                    ' From gets TabIndex mintIndex*2 and To gets mintIndex*2+1, so To follows its
                    ' From; index 4 gives 8 and 9.
                    Call subTxt_Set(mtxtFrom(I), .mintPosX, .mintPosY, intMax, .mintIndex * 2, .mintTabStop)
                    ' The initial value is used only when the box is still empty, so text set by
                    ' the caller before Load is kept.
                    If mtxtFrom(I).Text = "" Then mtxtFrom(I).Text = fncInit_Text(I, .mlngInitFrom)

                    If .mintToTxtFlag = 1 Then
                        Dim lblTo As New Label
                        lblTo.AutoSize = False
                        ' Placed from the From box's Right, which depends on the width set by
                        ' subTxt_Set just above, so that call must come first.
                        lblTo.SetBounds(mtxtFrom(I).Right + 4, .mintPosY + 2, 24, 22)
                        lblTo.Text = "～"
                        Me.Controls.Add(lblTo)

                        Call subTxt_Set(mtxtTo(I), lblTo.Right + 4, .mintPosY, intMax, .mintIndex * 2 + 1, .mintTabStop)
                        If mtxtTo(I).Text = "" Then mtxtTo(I).Text = fncInit_Text(I, .mlngInitTo)
                    End If
                End If
            End With
        Next
        ' Done after the loop because txt日付From's size and position are set there.
        cbo日付From.SetBounds(txt日付From.Right + 4, txt日付From.Top, 120, 24)

        'チェックボックス、ラジオボタン
        For I = 1 To 2
            If gudtチェックボックス項目Data(I).mintFlag = 1 Then Call subGroup_Create(gudtチェックボックス項目Data(I), I, False)
        Next
        For I = 1 To 3
            If gudtラジオボックス項目Data(I).mintFlag = 1 Then Call subGroup_Create(gudtラジオボックス項目Data(I), I, True)
        Next
    End Sub

    Private Sub subTxt_Set(ByVal txt As NnsTextBox.NnsTextBox, ByVal intX As Integer, ByVal intY As Integer,
                           ByVal intMax As Integer, ByVal intTab As Integer, ByVal intTabStop As Integer)
        txt.Location = New Point(intX, intY)
        ' Width grows 11 px per byte plus 14; intMax 10 gives 124 px.
        txt.Width = intMax * 11 + 14
        txt.MaxByte = intMax
        txt.TabIndex = intTab
        ' Tab stop only when mintTabStop is 1.
        txt.TabStop = (intTabStop = 1)
        txt.Visible = True
    End Sub

    '初期値（日付は本日、年月は今月）
    Private Function fncInit_Text(ByVal intItem As Integer, ByVal lngInit As Long) As String
        ' For date and month items lngInit is ignored; for any other item, for example, lngInit 0
        ' gives "0".
        Select Case intItem
            Case C_日付
                Return Format(Now, "yyyy/MM/dd")
            Case C_年月
                Return Format(Now, "yyyy/MM")
            Case Else
                Return CStr(lngInit)
        End Select
    End Function

    'グループ（チェックボックス／ラジオボタン）作成
    Private Sub subGroup_Create(ByVal udt As udtボックス項目Data, ByVal intNo As Integer, ByVal blnRadio As Boolean)
        Dim gbx As New GroupBox
        gbx.Text = Trim(udt.mstrGbxNm)
        ' The buttons' X/Y values below are relative to this group box.
        gbx.SetBounds(udt.mintLocationX, udt.mintLocationY, udt.mintSizeWidth, udt.mintSizeHeight)
        gbx.Tag = intNo

        ' Index 0 is a placeholder so K = 1..6 lines up with the Nm1..Nm6 fields.
        Dim blnFlag() As Boolean = {False, udt.mblnchkNm1Flag, udt.mblnchkNm2Flag, udt.mblnchkNm3Flag, udt.mblnchkNm4Flag, udt.mblnchkNm5Flag, udt.mblnchkNm6Flag}
        Dim intX() As Integer = {0, udt.mintchkNm1_X, udt.mintchkNm2_X, udt.mintchkNm3_X, udt.mintchkNm4_X, udt.mintchkNm5_X, udt.mintchkNm6_X}
        Dim intY() As Integer = {0, udt.mintchkNm1_Y, udt.mintchkNm2_Y, udt.mintchkNm3_Y, udt.mintchkNm4_Y, udt.mintchkNm5_Y, udt.mintchkNm6_Y}
        Dim strNm() As String = {"", udt.mstrchkNm1, udt.mstrchkNm2, udt.mstrchkNm3, udt.mstrchkNm4, udt.mstrchkNm5, udt.mstrchkNm6}

        Dim K As Integer
        Dim btn As ButtonBase
        For K = 1 To 6
            If blnFlag(K) Then
                If blnRadio Then
                    btn = New RadioButton
                    AddHandler CType(btn, RadioButton).CheckedChanged, AddressOf subRbn_CheckedChanged
                Else
                    btn = New CheckBox
                    AddHandler CType(btn, CheckBox).CheckedChanged, AddressOf subChk_CheckedChanged
                End If
                btn.Text = Trim(strNm(K))
                ' K is the button number passed in the Chk or Rbn event.
                btn.Tag = K
                btn.Location = New Point(intX(K), intY(K))
                btn.AutoSize = True
                gbx.Controls.Add(btn)
            End If
        Next
        Me.Controls.Add(gbx)
    End Sub

    Private Sub Frmプリント範囲_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        RaiseEvent Frmプリント範囲_ShownGo()
    End Sub

    '--- テキストボックスのイベント ---
    Private Sub subTxt_Enter(ByVal sender As Object, ByVal e As EventArgs)
        Dim intNo As Integer = CInt(CType(sender, Control).Tag)
        ' Tag to item number: (5 + 1) \ 2 = 3 and (6 + 1) \ 2 = 3, so From and To of an item share
        ' its memo.
        CntFP.mcntFPstrMsg = Trim(gudt項目Data((intNo + 1) \ 2).mstrMemo1)
        CntFP.cntsubFP_Disp(5)
        RaiseEvent Frmプリント範囲_TxtIn(intNo)
    End Sub

    Private Sub subTxt_Leave(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent Frmプリント範囲_Lost(CInt(CType(sender, Control).Tag))
    End Sub

    Private Sub subTxt_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent Frmプリント範囲_Txtchg(CInt(CType(sender, Control).Tag))
    End Sub

    '--- グループのイベント（ボタン番号 1..6）---
    Private Sub subChk_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim ctl As Control = CType(sender, Control)
        ' The parent group's Tag picks the event; only groups 1 and 2 raise one.
        Select Case CInt(ctl.Parent.Tag)
            Case 1
                RaiseEvent Frmプリント範囲_Chk1Chg(CInt(ctl.Tag))
            Case 2
                RaiseEvent Frmプリント範囲_Chk2chg(CInt(ctl.Tag))
        End Select
    End Sub

    Private Sub subRbn_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim rbn As RadioButton = CType(sender, RadioButton)
        ' A radio change fires for both the button losing and the button gaining the check; only
        ' the newly checked one is reported, so one event per choice.
        If rbn.Checked = False Then Exit Sub
        Select Case CInt(rbn.Parent.Tag)
            Case 1
                RaiseEvent Frmプリント範囲_Rbn1Chg(CInt(rbn.Tag))
            Case 2
                RaiseEvent Frmプリント範囲_Rbn2Chg(CInt(rbn.Tag))
            Case 3
                RaiseEvent Frmプリント範囲_Rbn3Chg(CInt(rbn.Tag))
        End Select
    End Sub

    '--- ファンクションキー ---
    Private Sub Frmプリント範囲_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' KeyPreview lets the form see keys before the focused box. F5 gives 5 and Shift+F5 gives
        ' 17.
        If e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F12 Then
            Dim intKey As Integer = e.KeyCode - Keys.F1 + 1
            If e.Shift Then intKey = intKey + 12
            ' The key is marked handled even when Fkey then rejects it.
            e.Handled = True
            Call subFkey_Out(intKey)
        End If
    End Sub

    Private Sub subCntFP_Click(ByVal intKey As Integer)
        Call subFkey_Out(intKey)
    End Sub

    Private Sub subFkey_Out(ByVal intKey As Integer)
        ' intKey must be 1..24; a disabled key is dropped without an event.
        If Fkey(intKey) = False Then Exit Sub
        ' The staff change runs before the event, so handlers see the updated glngIni担当者.
        If intKey = C_F担当 Then Call sub担当者変更()
        RaiseEvent Frmプリント範囲_Out(intKey)
    End Sub

    '担当者変更（空・キャンセル・不正入力は変更なし）
    Private Sub sub担当者変更()
        ' Cancel or an empty entry returns "", which fails the pattern, so nothing changes; the
        ' default shows the current number zero-padded.
        Dim strIn As String = InputBox("担当者番号を入力してください。（０－９９９９９）", "担当者", Format(glngIni担当者, "00000"))
        If System.Text.RegularExpressions.Regex.IsMatch(strIn, "^[0-9]{1,5}$") Then
            glngIni担当者 = CLng(strIn)
            ' Header slot 8 shows the number padded to five digits, for example 42 as "00042".
            CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            CntHP.mcntHP_Disp()
        End If
    End Sub

    'Fkey() をパネルに反映
    Public Sub subFkey_Function()
        Dim I As Integer
        For I = 1 To 24
            ' Copies entries 1..24; call this after changing Fkey so the panel matches.
            CntFP.mcntFPintF_FUNC(I) = Fkey(I)
        Next
        CntFP.cntsubFP_Disp(1)
    End Sub

    '開始年月の初日（締日 1..28 は前月締日の翌日）を txt日付From へ
    Public Sub subSYyyyMm_To_SDate()
        ' txt年月From must hold "yyyy/MM" or CDate throws. With 締日 20 and month M, the 20th of M
        ' minus one month plus one day gives the 21st of M-1.
        Dim dtm As Date = CDate(txt年月From.Text & "/01")
        ' A 締日 outside 1..28 means calendar months; the cap at 28 keeps New Date valid in every
        ' month.
        If gobj日付管理.mint締日 >= 1 And gobj日付管理.mint締日 <= 28 Then
            dtm = New Date(dtm.Year, dtm.Month, gobj日付管理.mint締日).AddMonths(-1).AddDays(1)
        End If
        txt日付From.Text = Format(dtm, "yyyy/MM/dd")
    End Sub

    '終了年月の末日（締日 1..28 はその月の締日）を txt日付To へ
    Public Sub subEYyyyMm_To_EDate()
        Dim dtm As Date = CDate(txt年月To.Text & "/01")
        If gobj日付管理.mint締日 >= 1 And gobj日付管理.mint締日 <= 28 Then
            ' With 締日 20 the period ends on the 20th of month M, the day before the next period's
            ' start on the 21st.
            dtm = New Date(dtm.Year, dtm.Month, gobj日付管理.mint締日)
        Else
            ' The first of the next month minus one day is the month's last day, covering 28-31
            ' and leap years.
            dtm = dtm.AddMonths(1).AddDays(-1)
        End If
        txt日付To.Text = Format(dtm, "yyyy/MM/dd")
    End Sub

End Class
