''' <summary>
''' 設定画面：画面定義ファイル（XmlData の各項目）を一覧で編集する。OK で書き込み、キャンセルは変更なし。
''' 次回起動時に読み込まれる。
''' </summary>
Public Class FrmMT0556_設定
    Inherits Form

    ''' <summary>
    ''' Set in Load from gstrAPL_PATH plus gFrmプリント範囲.mstr画面定義_File; OK writes back to this same
    ''' path, so the file that was read is the file that gets overwritten.
    ''' </summary>
    Private mstrXml画面定義_File As String
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' The same serializer and Shift_JIS encoding are used for reading in Load and writing in OK,
    ''' so the file keeps the XML layout and encoding it was read with.
    ''' </summary>
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(mFrmMT0556.XmlData))
    Private mXml画面定義 As mFrmMT0556.XmlData

    Private dgv設定 As New DataGridView
    Private WithEvents btnOK As New Button
    Private WithEvents btnCancel As New Button

    Public Sub New()
        Me.Text = "設定"
        Me.ClientSize = New Size(900, 600)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MinimizeBox = False
        Me.MaximizeBox = False

        dgv設定.SetBounds(10, 10, 880, 540)
        dgv設定.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        dgv設定.AllowUserToAddRows = False
        dgv設定.AllowUserToDeleteRows = False
        dgv設定.RowHeadersVisible = False
        dgv設定.Columns.Add("colName", "項目")
        dgv設定.Columns.Add("colValue", "定義")
        ' The name cell is read-only because OK uses its text with GetField to find the field to
        ' set; a name that matches no field would make GetField return Nothing.
        dgv設定.Columns(0).ReadOnly = True
        dgv設定.Columns(0).Width = 160
        dgv設定.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Me.Controls.Add(dgv設定)

        btnOK.Name = "OK"
        btnOK.Text = "OK"
        btnOK.SetBounds(700, 560, 90, 30)
        btnOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Me.Controls.Add(btnOK)

        btnCancel.Name = "キャンセル"
        btnCancel.Text = "キャンセル"
        btnCancel.SetBounds(800, 560, 90, 30)
        btnCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        ' Cancel only closes the dialog with DialogResult.Cancel; no handler runs, so the file is
        ' left as it was.
        btnCancel.DialogResult = DialogResult.Cancel
        Me.Controls.Add(btnCancel)

        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
    End Sub

    '画面定義ファイルの読込み
    Private Sub FrmMT0556_設定_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        mstrXml画面定義_File = gstrAPL_PATH & gFrmプリント範囲.mstr画面定義_File

        ' The file must exist and deserialize as XmlData; an exception from the reader or from
        ' Deserialize propagates out of Load.
        Dim objReader As New System.IO.StreamReader(mstrXml画面定義_File, Shift_JIS)
        mXml画面定義 = CType(serializer.Deserialize(objReader), mFrmMT0556.XmlData)
        objReader.Close()

        ' Adds one row per public field, with the field name in column 0 and its current value in
        ' column 1.
        For Each fld In GetType(mFrmMT0556.XmlData).GetFields()
            dgv設定.Rows.Add(fld.Name, CStr(fld.GetValue(mXml画面定義)))
        Next
    End Sub

    'ＯＫ：書き込み
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' Commits a cell still being edited, so its text is in Value before the rows are read.
        dgv設定.EndEdit()

        'Object 型の変数だと VB が引数渡しで構造体を複写するため ValueType で受ける
        Dim obj As ValueType = mXml画面定義
        For Each row As DataGridViewRow In dgv設定.Rows
            ' Convert.ToString turns an empty cell (Nothing) into an empty string, so a cleared
            ' cell is saved as "".
            GetType(mFrmMT0556.XmlData).GetField(CStr(row.Cells(0).Value)).SetValue(obj, Convert.ToString(row.Cells(1).Value))
        Next
        ' Unboxes the modified copy back into the field so the serializer writes the new values.
        mXml画面定義 = CType(obj, mFrmMT0556.XmlData)

        ' False overwrites the whole file instead of appending.
        Dim objWriter As New System.IO.StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        serializer.Serialize(objWriter, mXml画面定義)
        objWriter.Close()

        ' Setting DialogResult closes the modal form and returns OK to the caller.
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
