Namespace Global.cntFkeyPanel86

    ''' <summary>
    ''' ファンクションキー表示パネル：1..12 = F1..F12、13..24 = Shift+F1..Shift+F12、
    ''' メッセージ行とプログレスバー
    ''' </summary>
    Public Class cntFkeyPanel86
        Inherits UserControl

        ''' <summary>
        ''' Each array has 25 slots so that the index equals the key number: 1..12 are the upper row
        ''' (F1..F12) and 13..24 the Shift row. Slot 0 is cleared by mcntFP_Init but has no button.
        ''' Changes to these arrays only reach the screen when cntsubFP_Disp(1) is called.
        ''' </summary>
        Public mcntFPintF_FUNC(24) As Boolean      '使用可否
        Public mcntFPstrL_NAME(24) As String       'キー名
        Public mcntFPstrB_NAME(24) As String       '表示名
        Public mcntFPcolBColor(24) As Color        '背景色
        Public mcntFPcolFColor(24) As Color        '文字色
        Public mcntFPstrMsg As String              'メッセージ
        ''' <summary>
        ''' Shown by cntsubFP_Disp(6), which reads index 0 as the maximum and index 1 as the current
        ''' value.
        ''' </summary>
        Public mcntFPintPbar(1) As Integer         '0:最大値 1:現在値

        Public Event cntFP_Click(ByVal intKey As Integer)

        ''' <summary>
        ''' Only 1..24 are created; mbtnKey(0) stays Nothing.
        ''' </summary>
        Private mbtnKey(24) As Button
        Private mlblMsg As New Label
        Private mpbrBar As New ProgressBar

        Public Sub New()
            Me.Size = New Size(1000, 120)

            'メッセージ行
            mlblMsg.AutoSize = False
            ' This runs after Me.Size is set, so Me.Width is 1000. The label then spans x 4..784,
            ' which leaves room for the progress bar placed at 790..990.
            mlblMsg.SetBounds(4, 4, Me.Width - 220, 22)
            mlblMsg.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            mlblMsg.BorderStyle = BorderStyle.Fixed3D
            mlblMsg.BackColor = Color.White
            mlblMsg.ForeColor = Color.Black
            mlblMsg.TextAlign = ContentAlignment.MiddleLeft
            Me.Controls.Add(mlblMsg)

            'プログレスバー
            mpbrBar.SetBounds(Me.Width - 210, 4, 200, 22)
            mpbrBar.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            Me.Controls.Add(mpbrBar)

            'キー（上段 F1..F12、下段 Shift+F1..Shift+F12、４個ごとに間隔）
            Dim I As Integer
            Dim intCol As Integer
            For I = 1 To 24
                intCol = (I - 1) Mod 12
                mbtnKey(I) = New Button
                ' X is 81 px per column plus an 8 px gap after every four keys. For example, F5
                ' (col 4) is at 4+324+8=336, and F12 (col 11) is at 4+891+16=911, so its right
                ' edge is 991. The Shift row (I>12) is at y 76, and its bottom edge of 118 fits
                ' the 120-high panel.
                mbtnKey(I).SetBounds(4 + intCol * 81 + (intCol \ 4) * 8, 32 + ((I - 1) \ 12) * 44, 80, 42)
                ' The key number travels through Tag to subKey_Click, so the cntFP_Click argument
                ' is 1..24, with 13..24 meaning Shift+F1..Shift+F12.
                mbtnKey(I).Tag = I
                mbtnKey(I).TabStop = False
                mbtnKey(I).Visible = False
                mbtnKey(I).ForeColor = Color.Black
                AddHandler mbtnKey(I).Click, AddressOf subKey_Click
                Me.Controls.Add(mbtnKey(I))
            Next

            Call mcntFP_Init()
        End Sub

        'キー情報クリア
        Public Sub mcntFP_Init()
            Dim I As Integer
            For I = 0 To 24
                mcntFPintF_FUNC(I) = False
                mcntFPstrL_NAME(I) = ""
                mcntFPstrB_NAME(I) = ""
                mcntFPcolBColor(I) = Color.LightGray
                mcntFPcolFColor(I) = Color.Black
            Next
        End Sub

        '表示 1:キー 5:メッセージ 6:プログレスバー
        Public Sub cntsubFP_Disp(ByVal intMode As Integer)
            Dim I As Integer
            ' Any other mode does nothing.
            Select Case intMode
                Case 1
                    For I = 1 To 24
                        With mbtnKey(I)
                            .Text = mcntFPstrL_NAME(I) & vbCrLf & mcntFPstrB_NAME(I)
                            .BackColor = mcntFPcolBColor(I)
                            .ForeColor = mcntFPcolFColor(I)
                            ' A key with a display name but a False flag is shown but disabled. A
                            ' display name that is empty or only spaces hides the key whatever its
                            ' flag is.
                            .Enabled = mcntFPintF_FUNC(I)
                            .Visible = (Len(Trim(mcntFPstrB_NAME(I))) > 0)
                        End With
                    Next
                Case 5
                    mlblMsg.Text = mcntFPstrMsg
                    ' Refresh repaints at once, so the message shows even while the caller keeps
                    ' the UI thread busy.
                    mlblMsg.Refresh()
                Case 6
                    ' Maximum is raised to the current value when that value is larger, so Value
                    ' cannot exceed it. For example, 100 and 120 give Maximum 120 and a full bar.
                    mpbrBar.Maximum = Math.Max(mcntFPintPbar(0), mcntFPintPbar(1))
                    mpbrBar.Value = mcntFPintPbar(1)
                    mpbrBar.Refresh()
            End Select
        End Sub

        Private Sub subKey_Click(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent cntFP_Click(CInt(CType(sender, Button).Tag))
        End Sub

    End Class

End Namespace
