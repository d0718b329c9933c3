Imports System.Data.OracleClient

''' <summary>
''' The common start and end of the program: the settings file (INI\初期設定.xml), the database
''' connection, the system date, messages, the log, slip numbers and CSV output.
''' </summary>
Public Class clsCommDB

    ''' <summary>
    ''' Base folder; the settings file is read from mstrPATH &amp; "\INI\初期設定.xml", and relative log
    ''' folders are resolved under it.
    ''' </summary>
    Public mstrPATH As String
    ''' <summary>
    ''' Filled by pfc共通開始; pfcDBOpen and the log methods read it, so pfc共通開始 must succeed first.
    ''' </summary>
    Public Xml初期設定 As XmlData
    Public mcnnMate As OracleConnection
    ''' <summary>
    ''' pfcGetSysdate stores the database date as yyyyMMdd here and the time as HHmmss in
    ''' mintSYSDATE_Time.
    ''' </summary>
    Public mintSYSDATE As Integer
    Public mintSYSDATE_Time As Integer
    Public mstrMsg_1 As String
    Public mbln起動終了No_Log As Boolean
    Public mintIdotzSEQ_999 As Integer

    Public mstrCSV_Write_Title As String
    Public mstrCSV_Write_Path As String
    Public mstrCSV_Write_Name As String
    Public mstrCSV_Write_Filter As String
    Public mstrCSV_Write_Filter_Chk As String
    Public mstrCSV_Write_File_Name As String
    Public mintCSV_Write_Status As Integer

    Private Const C_初期設定_File As String = "\INI\初期設定.xml"
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(XmlData))

    ''' <summary>
    ''' Reads the settings file. False when it is missing or unreadable. Mode 1 is an unattended
    ''' start.
    ''' </summary>
    Public Function pfc共通開始(ByVal intMode As Integer) As Boolean
        Try
            ' Using closes the reader even on failure; any exception, including a missing file or
            ' bad XML, returns False before any log line is written.
            Using objReader As New System.IO.StreamReader(mstrPATH & C_初期設定_File, Shift_JIS)
                Xml初期設定 = CType(serializer.Deserialize(objReader), XmlData)
            End Using
        Catch ex As System.Exception
            Return False
        End Try
        If intMode = 1 Then
            psbログ出力(gstrPGMID & " ,起動（自動）")
        Else
            psbログ出力(gstrPGMID & " ,起動")
        End If
        Return True
    End Function

    Public Function pfcDBOpen() As Boolean
        Try
            ' Creates a new connection each call from Xmlオラクル; on failure the error is logged and
            ' False returned.
            mcnnMate = New OracleConnection
            mcnnMate.ConnectionString = Xml初期設定.Xmlオラクル
            mcnnMate.Open()
            Return True
        Catch ex As System.Exception
            psbログ出力ERR_LOG(gstrPGMID, "", ex)
            Return False
        End Try
    End Function

    Public Sub pfcGetSysdate()
        ' The 14-digit text splits into the first 8 digits as the date and the rest as the time;
        ' CInt drops a leading zero, so "093000" becomes 93000.
        Dim strNow As String = fncCommand("SELECT TO_CHAR(SYSDATE, 'YYYYMMDDHH24MISS') FROM DUAL").ExecuteScalar()
        mintSYSDATE = CInt(Left(strNow, 8))
        mintSYSDATE_Time = CInt(Mid(strNow, 9))
    End Sub

    ''' <summary>The first message numbered intS to intE into mstrMsg_1; False when there is none.</summary>
    Public Function FncGET_MSG(ByVal intS As Integer, ByVal intE As Integer) As Boolean
        Dim cmd As OracleCommand = fncCommand("SELECT MSG FROM MSG WHERE NO BETWEEN :S AND :E ORDER BY NO")
        cmd.Parameters.AddWithValue("S", intS)
        cmd.Parameters.AddWithValue("E", intE)
        ' ExecuteScalar returns the first column of the first row, which is the lowest NO in the
        ' range, or Nothing when no row matches.
        Dim objMsg As Object = cmd.ExecuteScalar()
        If objMsg Is Nothing OrElse IsDBNull(objMsg) Then
            Return False
        End If
        mstrMsg_1 = objMsg.ToString()
        Return True
    End Function

    ''' <summary>Appends a dated line to the log file XmlLOG in the folder XmlLOG_PATH.</summary>
    Public Sub psbログ出力(ByVal strText As String)
        Dim strPath As String = Xml初期設定.XmlLOG_PATH
        ' A relative log folder is resolved under mstrPATH.
        If Not System.IO.Path.IsPathRooted(strPath) Then
            strPath = mstrPATH & "\" & strPath
        End If
        ' Creates the folder if needed; an existing folder is left as it is.
        System.IO.Directory.CreateDirectory(strPath)
        ' Each call opens, appends one dated line and closes the file.
        System.IO.File.AppendAllText(strPath & "\" & Xml初期設定.XmlLOG, Format(Now, "yyyy/MM/dd HH:mm:ss") & " " & strText & vbCrLf, Shift_JIS)
    End Sub

    Public Sub psbログ出力ERR_LOG(ByVal strPGMID As String, ByVal strSQL As String, ByVal ex As System.Exception)
        Dim strErr As String = ""
        If ex IsNot Nothing Then
            strErr = ex.Message
        End If
        ' Line breaks in the SQL become spaces, so each error stays on one log line.
        psbログ出力(strPGMID & " ,エラー ," & Replace(strSQL, vbNewLine, " ") & " ," & strErr)
    End Sub

    ''' <summary>Logs the end (unless mbln起動終了No_Log) and saves the settings back to their file.</summary>
    Public Sub psb共通終了()
        If mbln起動終了No_Log = False Then
            psbログ出力(gstrPGMID & " ,終了")
        End If
        ' Overwrites the settings file with the in-memory values, so changes made during the run
        ' are saved.
        Using objWriter As New System.IO.StreamWriter(mstrPATH & C_初期設定_File, False, Shift_JIS)
            serializer.Serialize(objWriter, Xml初期設定)
        End Using
    End Sub

    Public Sub pfcGetIdotzSEQ_999()
        mintIdotzSEQ_999 = CInt(fncCommand("SELECT IDOTZ_SEQ_999.NEXTVAL FROM DUAL").ExecuteScalar())
    End Sub

    ''' <summary>
    ''' Asks for the CSV file. Status 0 chosen, 1 cancelled, 2 a name not ending in
    ''' mstrCSV_Write_Filter_Chk.
    ''' </summary>
    Public Sub pfcCSV_Write_Main()
        Using dlgSave As New SaveFileDialog
            dlgSave.Title = mstrCSV_Write_Title
            dlgSave.InitialDirectory = mstrCSV_Write_Path
            dlgSave.FileName = mstrCSV_Write_Name
            dlgSave.Filter = mstrCSV_Write_Filter
            If dlgSave.ShowDialog() <> DialogResult.OK Then
                mintCSV_Write_Status = 1
            ElseIf dlgSave.FileName.ToUpper().EndsWith(mstrCSV_Write_Filter_Chk.ToUpper()) = False Then
                mintCSV_Write_Status = 2
            Else
                mintCSV_Write_Status = 0
                mstrCSV_Write_File_Name = dlgSave.FileName
                ' Keeps the chosen folder as InitialDirectory for the next dialog.
                mstrCSV_Write_Path = System.IO.Path.GetDirectoryName(dlgSave.FileName)
            End If
        End Using
    End Sub

    Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strText As String) As Boolean
        Try
            ' blnAppend False creates or overwrites the file and True appends; each call opens and
            ' closes the file.
            Using objWriter As New System.IO.StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                objWriter.WriteLine(strText)
            End Using
            Return True
        Catch ex As System.Exception
            psbログ出力ERR_LOG(strPGMID, "", ex)
            Return False
        End Try
    End Function

    ''' <summary>A command on the shared connection.</summary>
    Private Function fncCommand(ByVal strSQL As String) As OracleCommand
        ' Uses the shared connection without a transaction.
        fncCommand = New OracleCommand()
        fncCommand.Connection = mcnnMate
        fncCommand.CommandText = strSQL
    End Function

    ''' <summary>The settings file, one string per setting. Field names must stay unchanged.</summary>
    Public Structure XmlData
        Public Xml会社 As String
        Public Xml店舗 As String
        Public Xml名称 As String
        Public Xml端末 As String
        Public Xml端末名称 As String
        Public Xml担当者 As String
        Public Xml複数起動 As String
        Public Xmlオラクル As String
        Public XmlCSV_READ_PATH As String
        Public XmlCSV_READ_PATHLast As String
        Public XmlCSV_READ_Last As String
        Public XmlCSV_WRITE_PATH As String
        Public XmlCSV_WRITE_PATHLast As String
        Public XmlCSV_WRITE_Last As String
        Public XmlEXCEL_PATH As String
        Public XmlPDF_PATH As String
        Public XmlLOG_PATH As String
        Public XmlLOG As String
        Public Xml端末Level As String
        Public Xml担当Level As String
        Public XmlメンテMode As String
        Public Xml実行チェック As String
        Public XmlSuperPassWord As String
        Public XmlPrintNo As String
        Public Xml検索 As String
        Public Xml処理店舗 As String
        Public Xmlプリンター As String
        Public Xml週開始曜日 As String
    End Structure

End Class
