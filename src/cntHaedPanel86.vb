Namespace Global.cntHaedPanel86

    ''' <summary>
    ''' 画面ヘッダー：画面タイトル、プログラム名、バージョン、店舗・端末・担当者、プリンター
    ''' </summary>
    Public Class cntHaedPanel86
        Inherits UserControl

        ''' <summary>
        ''' Index 0 is the large title. Indexes 1, 2 and 11 are the left column. Indexes 3..8 are
        ''' heading/value pairs on the right. Indexes 9 and 10 are hidden. Nothing shows until
        ''' mcntHP_Disp.
        ''' </summary>
        Public mcntHP_NAME(11) As String       '表示項目

        Private mlblName(11) As Label

        Public Sub New()
            Me.Size = New Size(1000, 80)
            Me.BackColor = Color.Navy
            Me.ForeColor = Color.White

            Dim I As Integer
            For I = 0 To 11
                mlblName(I) = New Label
                mlblName(I).AutoSize = False
                Me.Controls.Add(mlblName(I))
            Next

            'タイトル（中央・大）
            mlblName(0).Location = New Point(290, 10)
            mlblName(0).Size = New Size(420, 60)
            mlblName(0).Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            mlblName(0).Font = New Font(Me.Font.FontFamily, 18, FontStyle.Bold)
            mlblName(0).TextAlign = ContentAlignment.MiddleCenter

            '左：プログラム名、バージョン、プリンター
            mlblName(1).SetBounds(8, 4, 280, 20)
            mlblName(2).SetBounds(8, 26, 280, 20)
            mlblName(11).SetBounds(8, 48, 280, 20)

            '右：店舗、端末、担当者（見出しと値）
            For I = 3 To 8
                If I Mod 2 = 1 Then
                    mlblName(I).SetBounds(Me.Width - 260, 4 + ((I - 3) \ 2) * 22, 100, 20)
                    mlblName(I).TextAlign = ContentAlignment.MiddleRight
                Else
                    mlblName(I).SetBounds(Me.Width - 155, 4 + ((I - 4) \ 2) * 22, 150, 20)
                    mlblName(I).TextAlign = ContentAlignment.MiddleLeft
                End If
                mlblName(I).Anchor = AnchorStyles.Top Or AnchorStyles.Right
            Next

            '9,10 は未使用
            mlblName(9).Visible = False
            mlblName(10).Visible = False

            Call mcntHP_Init()
        End Sub

        '表示項目クリア
        Public Sub mcntHP_Init()
            Dim I As Integer
            For I = 0 To 11
                mcntHP_NAME(I) = ""
            Next
        End Sub

        '表示
        Public Sub mcntHP_Disp()
            Dim I As Integer
            For I = 0 To 11
                ' All twelve are copied, including the hidden 9 and 10.
                mlblName(I).Text = mcntHP_NAME(I)
            Next
        End Sub

    End Class

End Namespace
