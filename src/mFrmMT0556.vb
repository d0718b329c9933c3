Option Explicit On

Imports NnsTextBox
Imports cntFkeyPanel86
Imports cntHaedPanel86
Imports System.Data.OracleClient

Partial Public Class mFrmMT0556
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set True only when mFrmMT0556_Load opened the connection itself through pfcDBOpen. subClose
    ''' closes gobjCommDB.mcnnMate only in that case. A connection that was already open in mcnnMate
    ''' when the form loaded is left open for whoever opened it.
    ''' </summary>
    Private mblnDBOpen As Boolean               'ＤＢの状態       
    ''' <summary>
    ''' This path is relative to the application startup folder. subXml_画面定義_Read puts gstrAPL_PATH
    ''' in front of it, and FrmMT0556_Shown passes the same relative path on to the range dialog.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\MT0556_売変差額在庫データ作成.xml"
    Private mstrXml画面定義_File As String
    ''' <summary>
    ''' The same Shift_JIS encoding is used to read and to write the definition file, so the
    ''' Japanese labels written by subXML_NoFile read back unchanged on the next start.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' XmlData is a structure, so this Nothing is a value whose string fields are all Nothing, not
    ''' a missing object. That is why subXML_NoFile can assign the fields directly without creating
    ''' an instance first.
    ''' </summary>
    Public mXml画面定義 As XmlData = Nothing
    ''' <summary>
    ''' One serializer instance serves both the Deserialize call at startup and the Serialize call
    ''' that saves the default definition when no file exists.
    ''' </summary>
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(XmlData))

    ''' <summary>
    ''' Holds the row count of the most recent fetch. Both the F12 path and the unattended path test
    ''' it to decide whether the insert step runs at all.
    ''' </summary>
    Private mdecRec_Cnt As Decimal = 0
    Private mdecRec_Cnt_M As Decimal = 0
    Private mdecRec_Cnt_T As Decimal = 0

    Private mTxtBox As NnsTextBox.NnsTextBox

    Private mintTag As Integer
    ''' <summary>
    ''' Raw command-line text. subXml_to_項目Data splits it on commas into gudtCommandData, and
    ''' subCommand_処理 reads the unattended parameters from there.
    ''' </summary>
    Private mstrCommand As String
    Private mintStepCo As Integer
    Private mintZan_S As Integer
    Private mintKYAKU As Integer
    Private mintHenpin As Integer
    Private mintTax As Integer
    Private mintSonota As Integer
    Private mintHarai As Integer
    Private mintZan_E As Integer
    ''' <summary>
    ''' Store numbers joined by "-", taken from command field 2 or from PstrTenpoBara. When it is
    ''' not empty, subAutorun_実行処理 makes one pass per entry.
    ''' </summary>
    Private mstrTenpoBara As String
    ''' <summary>
    ''' This field and the next four carry the store range, the yyyymmdd application date and the
    ''' reservation code range into the delete step, fncMakeSQL and the log lines. F12 fills them
    ''' from the dialog boxes, and the unattended path fills them from the command line or the
    ''' properties.
    ''' </summary>
    Private mintTenpo_S As Integer
    Private mintTENPO_E As Integer
    Private mintdate As Integer
    Private mintCd_S As Integer
    Private mintCd_E As Integer
    Private mblnSyohn_get As Boolean
    Private mblnSSyohn_get As Boolean

    Private mintTenpo As Integer
    Private mlngJan As Long
    Private mdecUkins As Decimal
    Private mdecDkins As Decimal

    Private mdecUkin As Decimal
    Private mdecDkin As Decimal

    Private mintBaihn As Integer

    Private mintSyohnUP As Integer
    Private mintSSyohnUp As Integer

    ''' <summary>
    ''' Program id handed to gobjIDOTZ before every delete or insert, and to the error log when the
    ''' fetch query throws.
    ''' </summary>
    Private Const C_PGMID As String = "MT0556"

    ''' <summary>
    ''' Each function key constant is a slot in the CntFP arrays and in the dialog's Fkey array. It
    ''' is also the value the dialog passes as e to gFrmプリント範囲_Out, whose Select Case dispatches on
    ''' it.
    ''' </summary>
    Private Const C_F終了 As Integer = 1
    Private Const C_F中止 As Integer = 3
    Private Const C_F印刷 As Integer = 5
    Private Const C_F即印刷 As Integer = 6
    Private Const C_FＰＤＦ As Integer = 7
    Private Const C_FＣＳＶ As Integer = 8

    Private Const C_F実行 As Integer = 12
    Private Const C_F担当 As Integer = 13
    Private Const C_F設定 As Integer = 17

    Private Const C_RBN1_1 As Integer = 31
    Private Const C_RBN1_2 As Integer = 32
    Private Const C_RBN1_3 As Integer = 33
    Private Const C_RBN1_4 As Integer = 34
    Private Const C_RBN1_5 As Integer = 35
    Private Const C_RBN1_6 As Integer = 36

    Private Const C_RBN2_1 As Integer = 41
    Private Const C_RBN2_2 As Integer = 42
    Private Const C_RBN2_3 As Integer = 43
    Private Const C_RBN2_4 As Integer = 44
    Private Const C_RBN2_5 As Integer = 45
    Private Const C_RBN2_6 As Integer = 46

    Private Const C_RBN3_1 As Integer = 51
    Private Const C_RBN3_2 As Integer = 52
    Private Const C_RBN3_3 As Integer = 53
    Private Const C_RBN3_4 As Integer = 54
    Private Const C_RBN3_5 As Integer = 55
    Private Const C_RBN3_6 As Integer = 56

    Private Const C_店舗 As Integer = 1
    Private Const C_年月 As Integer = 2
    Private Const C_日付 As Integer = 3
    Private Const C_大分 As Integer = 4
    Private Const C_分類 As Integer = 5
    Private Const C_部門 As Integer = 6
    Private Const C_仕入先 As Integer = 7
    Private Const C_メーカー As Integer = 8
    Private Const C_商品 As Integer = 9
    Private Const C_得意先 As Integer = 10
    Private Const C_担当者 As Integer = 11
    Private Const C_担当者変更 As Integer = 91
    Private Const C_クラス As Integer = 12
    Private Const C_委託 As Integer = 13
    Private Const C_レポート As Integer = 14
    Private Const C_レジ As Integer = 15
    Private Const C_締日 As Integer = 16

    ''' <summary>
    ''' Each item owns a From/To index pair: From = 2n - 1, To = 2n. Example: store (1) gives 1 and
    ''' 2, register (15) gives 29 and 30.
    ''' </summary>
    Private Const C_店舗F As Integer = (C_店舗 * 2) - 1
    Private Const C_年月F As Integer = (C_年月 * 2) - 1
    Private Const C_日付F As Integer = (C_日付 * 2) - 1
    Private Const C_大分F As Integer = (C_大分 * 2) - 1
    Private Const C_分類F As Integer = (C_分類 * 2) - 1
    Private Const C_部門F As Integer = (C_部門 * 2) - 1
    Private Const C_仕入先F As Integer = (C_仕入先 * 2) - 1
    Private Const C_メーカーF As Integer = (C_メーカー * 2) - 1
    Private Const C_商品F As Integer = (C_商品 * 2) - 1
    Private Const C_得意先F As Integer = (C_得意先 * 2) - 1
    Private Const C_担当者F As Integer = (C_担当者 * 2) - 1
    Private Const C_クラスF As Integer = (C_クラス * 2) - 1
    Private Const C_委託F As Integer = (C_委託 * 2) - 1
    ''' <summary>
    ''' Example: the reservation code item 14 gives From 27 and To 28. gFrmプリント範囲_TxtIn and
    ''' gFrmプリント範囲_Lost compare their e argument with these derived values.
    ''' </summary>
    Private Const C_レポートF As Integer = (C_レポート * 2) - 1
    Private Const C_レジF As Integer = (C_レジ * 2) - 1

    Private Const C_店舗T As Integer = (C_店舗 * 2)
    Private Const C_年月T As Integer = (C_年月 * 2)
    Private Const C_日付T As Integer = (C_日付 * 2)
    Private Const C_大分T As Integer = (C_大分 * 2)
    Private Const C_分類T As Integer = (C_分類 * 2)
    Private Const C_部門T As Integer = (C_部門 * 2)
    Private Const C_仕入先T As Integer = (C_仕入先 * 2)
    Private Const C_メーカーT As Integer = (C_メーカー * 2)
    Private Const C_商品T As Integer = (C_商品 * 2)
    Private Const C_得意先T As Integer = (C_得意先 * 2)
    Private Const C_担当者T As Integer = (C_担当者 * 2)
    Private Const C_クラスT As Integer = (C_クラス * 2)
    Private Const C_委託T As Integer = (C_委託 * 2)
    Private Const C_レポートT As Integer = (C_レポート * 2)
    Private Const C_レジT As Integer = (C_レジ * 2)

    ''' <summary>
    ''' Checkbox, radio and report header numbers start at 1 and are the slots subXml_to_項目Data
    ''' fills in their own arrays, so slot 0 of those arrays is never written by this form.
    ''' </summary>
    Private Const C_チェック1 As Integer = 1
    Private Const C_チェック2 As Integer = 2

    Private Const C_ラジオ1 As Integer = 1
    Private Const C_ラジオ2 As Integer = 2
    Private Const C_ラジオ3 As Integer = 3

    Private Const C_ヘッダー1 As Integer = 1
    Private Const C_ヘッダー2 As Integer = 2
    Private Const C_ヘッダー3 As Integer = 3
    Private Const C_ヘッダー4 As Integer = 4

    Private Const C_基本 As Integer = 0
    Private Const C_バラ As Integer = 1

    Private Const C_P部門売上 As Integer = 1
    Private Const C_P商品売上 As Integer = 1
    Private Const C_Pメーカー売上 As Integer = 1

	'************************************************************************************************
	'　処理概要：  画面を閉じる
	'　関数名　：  mFrmMT0556_FormClosed
	'　引数    ：  Cancel      
	'　戻り値  ：  なし
	'************************************************************************************************
	Private Sub mFrmMT0556_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

		' This handler runs when Me.Close is called at the end of FrmMT0556_Shown or from the F1
		' path, and for any other close of the form. Every normal exit therefore passes through
		' subClose.
		Call subClose()

	End Sub

	''' <summary>
	''' Writes the staff number, staff level and last CSV folder back to the settings object before
	''' the common shutdown. The owned connection is closed only after that shutdown call.
	''' </summary>
	Private Sub subClose()
		' The staff number is written back as five digits, so 42 becomes "00042", and the level as
		' a single digit.
		gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
		gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
		gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast


		' The Nothing assignments below come last because psb共通終了 and the connection close still
		' go through gobjCommDB. After them, any code touching these globals would find Nothing,
		' so nothing may run after subClose.
		Call gobjCommDB.psb共通終了()                                               'Oracle切断

		If mblnDBOpen = True Then
			gobjCommDB.mcnnMate.Close()
		End If

		gobjCommDB = Nothing
		gobjSystm = Nothing
		gobjSyohn = Nothing
		gobjSSyohn = Nothing
		gobjBaihn = Nothing
		gobjSNAME = Nothing
		gobjIDOTZ = Nothing
	End Sub

	'************************************************************************************************
	'　処理概要：  初期処理
	'　関数名　：  mFrmMT0556_Load
	'　引数    ：  
	'　戻り値  ：  なし
	'************************************************************************************************
	Private Sub mFrmMT0556_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		Dim intRet As Integer = 0

		' The startup path is stored on gobjCommDB before any of its routines run. The same
		' gstrAPL_PATH later prefixes the screen definition file path.
		gstrAPL_PATH = System.Windows.Forms.Application.StartupPath
		gobjCommDB.mstrPATH = gstrAPL_PATH
		' Unattended mode passes 1 to the common start routine.
		If gblnAutoRun Then
			intRet = 1
		End If
		'１．起動チェック（初期設定値の取得）
		If gobjCommDB.pfc共通開始(intRet) = False Then
			' End stops the process at once. FormClosed and subClose do not run on this path, so
			' no settings are written back and no connection is closed by this form.
			MsgBox("プログラム開始できませんでした。強制終了いたします。")
			End
		End If

		'２．データベース接続
		If mcnnMate.State = ConnectionState.Closed Then
			' When mcnnMate is closed, the form opens its own connection through gobjCommDB and
			' marks itself as owner. When mcnnMate is already open, it is handed to gobjCommDB and
			' marked as not owned, so subClose leaves it open.
			If gobjCommDB.pfcDBOpen() = False Then
				MsgBox("データベースに接続できませんでした。強制終了いたします。")
				End
				Exit Sub
			End If
			mcnnMate = gobjCommDB.mcnnMate
			mblnDBOpen = True
		Else
			gobjCommDB.mcnnMate = mcnnMate
			mblnDBOpen = False
		End If

		' All helper objects and dialogs must share this one connection, because transactions are
		' begun on gobjIDOTZ.mcnnMate while queries run on mcnnMate.
		gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
		gobjSSyohn.mcnnMate = gobjCommDB.mcnnMate
		gobjBaihn.mcnnMate = gobjCommDB.mcnnMate
		gobjSystm.mcnnMate = gobjCommDB.mcnnMate
		gobjSNAME.mcnnMate = gobjCommDB.mcnnMate
		gobjIDOTZ.mcnnMate = gobjCommDB.mcnnMate
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm買掛売掛明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate

        ' Every helper and the range dialog receive the same gobjCommDB instance, so settings, the
        ' system date and message lookups are common to all of them.
        gobjSystm.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
		gobjSSyohn.mobjcommDB = gobjCommDB
		gobjBaihn.mobjcommDB = gobjCommDB
		gobjSNAME.mobjcommDB = gobjCommDB
        gobjIDOTZ.mobjcommDB = gobjCommDB
        gFrmプリント範囲.gobjCommDB = gobjCommDB

		'３．システム日付の取得
		Call gobjCommDB.pfcGetSysdate()
		' mintSYSDATE is read only this once. Fnc実行条件チェック later compares the application date with
		' this startup value, not with a fresh reading.
		gintSTART_Date = gobjCommDB.mintSYSDATE                                    'ログ用起動時間２DATE
		gintSTART_Time = gobjCommDB.mintSYSDATE_Time                               'ログ用起動時間２TIME

		'４．初期設定値の取得
		gintIni会社 = gobjCommDB.Xml初期設定.Xml会社                                'イニシャルファイルより
		gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
		gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
		gintIni端末 = gobjCommDB.Xml初期設定.Xml端末                              'イニシャルファイルより
		gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称                        'イニシャルファイルより
		glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者                            'イニシャルファイルより
		gintIni複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
		gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル

		gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
		gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last

		gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
		gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last

		gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
		gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
		gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
		gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
		gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
		gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
		gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
		gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
		gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord
		gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo
		gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
		gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗
		gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
		gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日
        '　コマンドライン引数の取得 
        mstrCommand = Command()

        '５．画面項目定義XMLファイル読込み
        Call subXml_画面定義_Read()

		'６．システムマスタ情報の読み込み
		Call gobjSystm.subシステム_Clear_All()
		' Record 0 is both key and result. The company goes in before fncシステム_get, and the period
		' start and closing day are read from the same record afterwards.
		gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
		Call gobjSystm.fncシステム_get()
		' These two values are handed to gobj日付管理 in Sub日付設定処理, together with the week start day
		' read from the settings.
		gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
		gint締日 = gobjSystm.mudtSYSTM(0).mintSIME


		'７. その他名称マスタ（各チェーン毎の表示項目を設定）

		' Reads the markdown (VALUE1) and markup (VALUE2) reason codes. These codes gate whether
		' difference data is produced at all, and they become FRKUBN on every written line. If the
		' lookup fails, both keep their prior values.
		With gobjSNAME
			.mudtSNAME(0).mintKAISYA = gintIni会社
			.mudtSNAME(0).mintMAIN = 999
			.mudtSNAME(0).mlngSUB = 368
			If .fncその他名_get() = True Then
				gdec格下 = .mudtSNAME(0).mdecVALUE1
				gdec格上 = .mudtSNAME(0).mdecVALUE2
			End If
		End With

		'８．メインファンクションの初期設定
		'　メインデータテーブルの設定（見出し行    ）
		Call subMainDataTable_Set()

	End Sub

	''' <summary>
	''' Drives the whole session. It wires the range dialog's events to this form, hands the dialog
	''' the definition arrays, builds its header and function panels, applies any command parameters
	''' and shows it modally. When the dialog closes, this form closes itself, so the dialog's
	''' lifetime is the working session.
	''' </summary>
	Private Sub FrmMT0556_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
		mblnFrmChg_Cancel = True

		With gFrmプリント範囲  'プリント範囲      
			' Handlers are attached here and never removed. Shown fires once per form instance, so
			' each dialog event reaches these methods once.
			AddHandler .Frmプリント範囲_ShownGo, AddressOf Me.gFrmプリント範囲_ShownGo
			AddHandler .Frmプリント範囲_Out, AddressOf Me.gFrmプリント範囲_Out
			AddHandler .Frmプリント範囲_TxtIn, AddressOf Me.gFrmプリント範囲_TxtIn
			AddHandler .Frmプリント範囲_Lost, AddressOf Me.gFrmプリント範囲_Lost
			AddHandler .Frmプリント範囲_Txtchg, AddressOf Me.gFrmプリント範囲_TxtChg

			AddHandler .Frmプリント範囲_Rbn1Chg, AddressOf Me.gFrmプリント範囲_Rbn1Chg
			AddHandler .Frmプリント範囲_Rbn2Chg, AddressOf Me.gFrmプリント範囲_Rbn2Chg
			AddHandler .Frmプリント範囲_Rbn3Chg, AddressOf Me.gFrmプリント範囲_Rbn3Chg
			AddHandler .Frmプリント範囲_Chk1Chg, AddressOf Me.gFrmプリント範囲_Chk1Chg
            AddHandler .Frmプリント範囲_Chk2chg, AddressOf Me.gFrmプリント範囲_Chk2Chg

            .mstr画面定義_File = mstr画面定義_File

            ' Array assignment makes the dialog share these arrays with this form, so the ReDim
            ' size is replaced by the assigned array.
            ReDim .gudtCommandData(UBound(gudtCommandData) + 1)
            .gudtCommandData = gudtCommandData
            ReDim .gudtチェックボックス項目Data(UBound(gudtチェックボックス項目Data) + 1)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data
            ReDim .gudtラジオボックス項目Data(UBound(gudtラジオボックス項目Data) + 1)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data
            ReDim .gudt項目Data(UBound(gudt項目Data) + 1)
            .gudt項目Data = gudt項目Data
            ' Memo1 of the title record becomes the header text. TrimEnd also strips trailing
            ' full-width spaces, and the caption then drops every remaining space. The default
            ' title "予 約 売 価 適 用 処 理" therefore shows as gstrPGMID followed by "予約売価適用処理".
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd()
            .Text = gstrPGMID & Replace(Replace(gHeaderTitle, "　", ""), " ", "")

            .CntHP.mcntHP_Init()

            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrName
            .CntHP.mcntHP_NAME(2) = gstrVER

            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")

            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")

            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")
            ' The printer name goes to header slot 11 only when the definition holds a non-blank
            ' name. The default definition written by subXML_NoFile leaves it empty.
            If Len(mXml画面定義.Xmlプリンター.Trim()) > 0 Then .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター

            .CntHP.mcntHP_Disp()

            .CntFP.mcntFP_Init()

            ' Each key takes five entries at its own constant's slot: an enable flag, a key label,
            ' a caption and two colours. Adding a key means filling all five at one new index.
            .CntFP.mcntFPintF_FUNC(0) = True
            .CntFP.mcntFPintF_FUNC(C_F終了) = True        
            .CntFP.mcntFPstrL_NAME(C_F終了) = "F1"   
            .CntFP.mcntFPstrB_NAME(C_F終了) = "終了" 
            .CntFP.mcntFPcolBColor(C_F終了) = Color.LightCoral
            .CntFP.mcntFPcolFColor(C_F終了) = Color.Black
            .CntFP.mcntFPintF_FUNC(C_F中止) = False        
            .CntFP.mcntFPstrL_NAME(C_F中止) = "F3"   
            .CntFP.mcntFPstrB_NAME(C_F中止) = "中止" 
            .CntFP.mcntFPcolBColor(C_F中止) = Color.LightPink
            .CntFP.mcntFPcolFColor(C_F中止) = Color.Red


            .CntFP.mcntFPintF_FUNC(C_F印刷) = False        
            .CntFP.mcntFPstrL_NAME(C_F印刷) = "F5"   
            .CntFP.mcntFPstrB_NAME(C_F印刷) = "表示" 
            .CntFP.mcntFPcolBColor(C_F印刷) = gcolB表示 
            .CntFP.mcntFPcolFColor(C_F印刷) = gcolF表示 
            .CntFP.mcntFPintF_FUNC(C_F即印刷) = False        
            .CntFP.mcntFPstrL_NAME(C_F即印刷) = "F6"  
            .CntFP.mcntFPstrB_NAME(C_F即印刷) = "即印字" 
            .CntFP.mcntFPcolBColor(C_F即印刷) = gcolB即印字  
            .CntFP.mcntFPcolFColor(C_F即印刷) = gcolF即印字 
            .CntFP.mcntFPintF_FUNC(C_FＰＤＦ) = False        
            .CntFP.mcntFPstrL_NAME(C_FＰＤＦ) = "F7"   
            .CntFP.mcntFPstrB_NAME(C_FＰＤＦ) = "ＰＤＦ" 
            .CntFP.mcntFPcolBColor(C_FＰＤＦ) = gcolBＰＤＦ 
            .CntFP.mcntFPcolFColor(C_FＰＤＦ) = gcolFＰＤＦ 
            .CntFP.mcntFPintF_FUNC(C_FＣＳＶ) = False        
            .CntFP.mcntFPstrL_NAME(C_FＣＳＶ) = "F8"   
            .CntFP.mcntFPstrB_NAME(C_FＣＳＶ) = "ＣＳＶ" 
            .CntFP.mcntFPcolBColor(C_FＣＳＶ) = gcolBＣＳＶ  
            .CntFP.mcntFPcolFColor(C_FＣＳＶ) = gcolFＣＳＶ 


            .CntFP.mcntFPintF_FUNC(C_F実行) = True       
            .CntFP.mcntFPstrL_NAME(C_F実行) = "F12"  
            .CntFP.mcntFPstrB_NAME(C_F実行) = "実行" 
            .CntFP.mcntFPcolBColor(C_F実行) = Color.White 
            .CntFP.mcntFPcolFColor(C_F実行) = Color.Black

            .CntFP.mcntFPintF_FUNC(C_F担当) = False       
            .CntFP.mcntFPstrL_NAME(C_F担当) = "F1 " 
            .CntFP.mcntFPstrB_NAME(C_F担当) = "担当者" 
            .CntFP.mcntFPcolBColor(C_F担当) = Color.LightGray  
            .CntFP.mcntFPcolFColor(C_F担当) = Color.Black

            .CntFP.mcntFPintF_FUNC(C_F設定) = False       
            .CntFP.mcntFPstrL_NAME(C_F設定) = "F5 " 
            .CntFP.mcntFPstrB_NAME(C_F設定) = "設定" 
            .CntFP.mcntFPcolBColor(C_F設定) = Color.LightGray  
            .CntFP.mcntFPcolFColor(C_F設定) = Color.Black

            Dim I As Integer

            ' Copies the function key flags 1 to 24 before the explicit settings below override some
            ' of them.
            For I = 1 To 24
                .Fkey(I) = .CntFP.mcntFPintF_FUNC(I)
            Next

            'Fkey表示処理
            Call .CntFP.cntsubFP_Disp(1)


            ' Clearing mblnChk_Cancel lets gFrmプリント範囲_Lost run its checks from now on. The staff
            ' slot is then redrawn with the "00000" mask, so 42 shows as "00042" instead of the
            ' "####0" form "42" set earlier.
            .mblnChk_Cancel = False
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()

            'Fkey表示処理
            .Fkey(C_F終了) = True     'F1
            .Fkey(C_F中止) = True     'F3
            .Fkey(C_F印刷) = False     'F5
            .Fkey(C_F即印刷) = False     'F6
            .Fkey(C_FＰＤＦ) = False     'F7
            .Fkey(C_FＣＳＶ) = False     'F8
            .Fkey(C_F実行) = True    'F12    
            .Fkey(C_F担当) = True    'F13    
            .Fkey(C_F設定) = True    'F17    
            Call .subFkey_Function()

            ' Command parameters are applied after the dialog is set up and before it is shown, so
            ' ShownGo sees the unattended flag.
            Call subCommand_処理()  'パラメータのセット

			' Change events fired while the dialog initialises are ignored until this flag is
			' cleared.
			mblnFrmChg_Cancel = False        'プリント範囲
            ' ShowDialog blocks until the dialog closes. All processing, manual or unattended,
            ' happens inside its ShownGo and Out callbacks while this call waits.
            .ShowDialog()
        End With
		' The flag is set again after the dialog returns, so it is already in place when Me.Close
		' leads to subClose and psb共通終了.
		If gblnAutoRun Then
			gobjCommDB.mbln起動終了No_Log = True
		End If
        Call Me.Close()


    End Sub

    ''' <summary>
    ''' A non-empty first command field switches the form to unattended mode. Field 1 is the date,
    ''' field 2 the store list, and fields 3 and 4 the reservation code range. An empty first field
    ''' leaves the form interactive.
    ''' </summary>
    Private Sub subCommand_処理()
        ' A True value set earlier through PblnAutoRun skips this block entirely. The command-line
        ' fields are then ignored, and the values given through the other properties are used.
        If gblnAutoRun = False Then
            ' In Visual Basic, comparing a String with Nothing using = is also True for an empty
            ' string, so a blank first field counts as empty. Example: no command-line text leaves
            ' gudtCommandData(1) as "", and the form stays interactive.
            If gudtCommandData(1).mstrCommand = Nothing Then
                gblnAutoRun = False
            Else
                ' The strings are converted to Integer implicitly, so these fields must be
                ' numeric. Field 1 only selects the date mode. subAutorun_実行処理 later overwrites
                ' mintdate from the date box, which fncAutoRun_Date_check may have moved for the
                ' values "1", "2" and "3".
                mintdate = gudtCommandData(1).mstrCommand
                mstrTenpoBara = gudtCommandData(2).mstrCommand
                mintCd_S = gudtCommandData(3).mstrCommand
                mintCd_E = gudtCommandData(4).mstrCommand

                gblnAutoRun = True
            End If
        End If
    End Sub
    Private Sub subXml_画面定義_Read()

        'XMLファイル読込み
        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File

        ' A missing definition file is recreated from built-in defaults and saved, so later starts
        ' read the file. A file that fails to deserialize shows a message and ends the program.
        If System.IO.File.Exists(mstrXml画面定義_File) = True Then
            ' The reader is opened before the Try. It is closed on both the success path and the
            ' failure path, and on failure before End.
            Dim objReader_1 As New System.IO.StreamReader(mstrXml画面定義_File, Shift_JIS)

            '逆シリアル化してインスタンスを得る
            Try
                ' The data is converted right after deserializing, before the dialog is shown, so
                ' the screen arrays are complete when FrmMT0556_Shown copies them.
                mXml画面定義 = CType(serializer.Deserialize(objReader_1), XmlData)
                objReader_1.Close()
                '画面項目定義を共有変数に設定

                Call subXml_to_項目Data()

            Catch ex As System.Exception
                With gobjCommDB
                    If .FncGET_MSG(90, 90) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With

                objReader_1.Close()
                End

            End Try
        Else

            ' The defaults are first saved to disk and then converted from the same in-memory
            ' values, so the first run and later runs reach the arrays by the same conversion.
            Call subXML_NoFile()
            Call subXml_to_項目Data()

        End If

    End Sub

    ''' <summary>
    ''' Each string is one comma-separated record whose first field is the Use/NotUse label. The
    ''' readers skip field 0, so field order must match sub各項目定義変換処理 and the check and radio
    ''' readers.
    ''' </summary>
    Private Sub subXML_NoFile()


        '★項目定義ファイルを作成してください。
        mXml画面定義.Xml名称 = "Dummy,Name              ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        ' Title record. Field 17 holds the screen title text that becomes gHeaderTitle through
        ' Memo1, and the other numeric fields are read the same way as for any item.
        mXml画面定義.Xmlタイトル = "Use   ,             ,0001,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,予 約 売 価 適 用 処 理     　                                  ,                  ,"
        ' Store item as read by sub各項目定義変換処理: PosX 220, PosY 124, InitFrom 0, InitTo 99999 and
        ' NnsMaxByte 5, so the box takes a store number of up to five digits.
        mXml画面定義.Xml店舗 = "Use   　　,店舗コード*: ,0001,001,0220,0124,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = "NotUse    ,基準年月*:   ,0000,002,0220,0201,0000,0001,0900,00000,0002,年月                  ,000000000,0000000000000,0000000999999,0000000008,00000000,請求基準年月を設定してください。                                   ,                  ,"
        ' The date item allows eight bytes, the length of yyyymmdd. It is the box that F12 and the
        ' unattended path read for the application date.
        mXml画面定義.Xml日付 = "Use       ,適用日付*:   ,0001,003,0220,0204,0002,0001,0900,00000,0002,日付                  ,000000000,0000000000000,0000099999999,0000000008,00000000,適用日付を設定してください。                                   ,                  ,"
        mXml画面定義.Xml大分類 = "Notuse  ,大分類*:     ,0000,004,0220,0232,0000,0001,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = "Notuse    ,分類*:       ,0000,005,0220,0232,0000,0001,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml部門 = "Notuse    ,部門*:       ,0000,006,0220,0282,0000,0001,0005,00001,0000,部門                  ,000000000,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml得意先 = "NotUse  ,得意先*:     ,0000,007,0220,0365,0000,0001,0008,00001,0000,得意先                ,000000001,0000000000000,0000000999999,0000000006,00000001,得意先を設定してください。　０－９９９９９９               ,                  ,"
        mXml画面定義.Xmlメーカー = "Notuse,メーカー*:   ,0000,008,0220,0382,0000,0001,0009,00001,0000,メーカー              ,000000000,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        mXml画面定義.Xml商品 = "Notuse    ,商品*:       ,0000,009,0220,0352,0000,0001,0101,00001,0000,商品　　              ,000000000,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        mXml画面定義.Xml得意先 = "NotUse  ,得意先*:     ,0000,010,0220,0385,0000,0001,0022,00001,0000,得意先　              ,000000001,0000000000000,9999999999999,0000000013,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = "Notuse  ,担当者*:   　,0000,011,0220,0234,0000,0001,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = "Notuse  ,クラス*:   　,0000,012,0220,0432,0000,0001,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml委託 = "Notuse    ,委託   :     ,0000,013,0220,0554,0000,0001,0999,00001,0000,委託　　　            ,000000001,0000000000000,0000000000009,0000000001,00000001,委託を設定してください。　０－９  　　               　　　,                  ,"
        ' This item supplies the reservation code boxes txtレポートFrom and txtレポートTo, with range 0 to
        ' 999 in three bytes. Their values become mintCd_S and mintCd_E on F12.
        mXml画面定義.Xmlレポート = "Use　 ,予約コード:  ,0001,015,0220,0254,0003,0001,0999,00001,0000,売価変更予約コード    ,000000001,0000000000000,0000000000999,0000000003,00000001,実行対象の予約コードを設定してください ０－９９９          ,                  ,"
        mXml画面定義.Xmlレジ = "NotUse    ,レジ番号 :   ,0000,015,0220,0480,0000,0001,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"

        ' Check record layout: field 1 is the flag, field 2 the group caption, fields 3 to 6 the
        ' position and size, then six groups of flag, X, Y and caption in fields 7 to 30. Here the
        ' first group is flag "1", X 152, Y 24, caption "指定する".
        mXml画面定義.Xmlチェック1 = "NotUse  ,0,得意先指定　     ,0220,0320,590,062,1,152,024,指定する  ,0,388,024,店舗合計  ,0,588,024,NotUse    ,0,788,024,NotUse    ,0,588,024,NotUse    ,0,588,024,box6    ,,,"
        mXml画面定義.Xmlチェック2 = "NotUse  ,0,明細プリント     ,0220,0500,590,062,1,152,024,明細行プリントする,0,388,024,店舗合計  ,0,588,024,NotUse    ,0,788,024,NotUse    ,0,588,024,NotUse    ,0,588,024,box6    ,,,"

        ' Radio records use the same thirty-field layout as check records. The leading full-width
        ' space in field 0 does not matter, because field 0 is never read.
        mXml画面定義.Xmlラジオ1 = "　NotUse  ,0,処理項目　　     ,0220,0430,590,062,1,152,024,請求一覧表,1,338,024,請求書発行,0,040,120,メーカー別,0,040,150,クラス別  ,0,588,024,NotUse    ,0,588,024,NotUse  ,,,"
        mXml画面定義.Xmlラジオ2 = "　使用禁止,0,対象カレンダー   ,0020,0114,190,220,1,040,040,部　門    ,1,040,080,商　品    ,1,040,120,メーカー  ,0,040,160,４半期    ,0,040,200,年　次    ,0,040,240,期間指定,,,"
        mXml画面定義.Xmlラジオ3 = "　使用禁止,0,月範囲は         ,0220,0480,590,062,1,152,024,カレンダー,1,338,024,締日単位  ,0,040,110,NotUse    ,0,040,150,NotUse    ,0,040,190,NotUse    ,0,060,240,NotUse  ,,,"

        ' Header records need at least 31 fields, since fields 1 to 30 are read, and the run of
        ' trailing commas supplies the empty ones.
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,    ,        ,         ,        ,        ,      ,日売上,        ,        ,      ,週売上,        ,        ,      ,月売上,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーB = "Dummy,    ,        ,         ,        ,        ,      ,      ,        ,        ,      ,      ,        ,        ,      ,      ,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,商品,商品名称,売上数量,売上金額,構成比,前年比,売上数量,売上金額,構成比,前年比,売上数量,売上金額,構成比,前年比,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xmlプリンター = ""

        ' Append is False, so the writer creates the file or replaces its contents. This branch
        ' runs only after File.Exists has returned False.
        Dim objWriter_1 As New System.IO.StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        serializer.Serialize(objWriter_1, mXml画面定義)
        objWriter_1.Close()

    End Sub
    ''' <summary>
    ''' The title record is stored at index 0, and each item at its C_ constant, so the constants
    ''' fix the array slots.
    ''' </summary>
    Private Sub subXml_to_項目Data()

        gudt項目Data(0).mintHome = 14

        Dim strData As String()

        ' Split keeps the padding inside each field. Numeric fields such as "0220" convert through
        ' implicit conversion to 220, while names and Memo1 keep their spaces, which is why the
        ' title is trimmed before display.
        strData = Split(mXml画面定義.Xmlタイトル, ",")
        Call sub各項目定義変換処理(strData, 0)

        strData = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(strData, C_店舗)

        strData = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(strData, C_年月)

        strData = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(strData, C_日付)

        strData = Split(mXml画面定義.Xml大分類, ",")
        Call sub各項目定義変換処理(strData, C_大分)

        strData = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(strData, C_分類)

        strData = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(strData, C_部門)

        strData = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(strData, C_得意先)

        strData = Split(mXml画面定義.Xmlメーカー, ",")
        Call sub各項目定義変換処理(strData, C_メーカー)

        strData = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(strData, C_商品)

        strData = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(strData, C_得意先)

        strData = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(strData, C_担当者)

        strData = Split(mXml画面定義.Xmlクラス, ",")
        Call sub各項目定義変換処理(strData, C_クラス)

        strData = Split(mXml画面定義.Xml委託, ",")
        Call sub各項目定義変換処理(strData, C_委託)

        strData = Split(mXml画面定義.Xmlレポート, ",")
        Call sub各項目定義変換処理(strData, C_レポート)

        strData = Split(mXml画面定義.Xmlレジ, ",")
        Call sub各項目定義変換処理(strData, C_レジ)

        strData = Split(mXml画面定義.Xmlチェック1, ",")
        Call subチェックボックス定義変換処理(strData, C_チェック1)

        strData = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(strData, C_チェック2)

        strData = Split(mXml画面定義.Xmlラジオ1, ",")
        Call subラジオボックス定義変換処理(strData, C_ラジオ1)

        strData = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(strData, C_ラジオ2)

        strData = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(strData, C_ラジオ3)

        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー1)

        strData = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー2)

        strData = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー3)

        strData = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, C_ヘッダー4)

        ' The printer name is also kept in a global, while the header panel in FrmMT0556_Shown
        ' reads it from mXml画面定義 directly.
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        'パラメータ
        strData = Split(mstrCommand, ",")
        ' The command line is parsed last, so gudtCommandData is filled before FrmMT0556_Shown
        ' copies it to the dialog and subCommand_処理 reads it. With no arguments, Split returns a
        ' single empty field.
        Call subＣｏｍｍａｎｄ項目定義変換処理(strData)

    End Sub
    ''' <summary>
    ''' Only the first five comma-separated fields are kept, stored at index field position + 1, so
    ''' index 0 stays unused. Extra fields are ignored.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)

        Dim I As Integer

        ' Example: the text "1,3-7,0,999" fills slots 1 to 4 with "1", "3-7", "0" and "999".
        ' subCommand_処理 reads these as date mode 1, stores 3 and 7, and codes 0 to 999.
        For I = 0 To strData.GetUpperBound(0)
            Select Case I
                Case 0
                    gudtCommandData(I + 1).mstrCommand = strData(I)

                Case 1
                    gudtCommandData(I + 1).mstrCommand = strData(I)

                Case 2
                    gudtCommandData(I + 1).mstrCommand = strData(I)

                Case 3
                    gudtCommandData(I + 1).mstrCommand = strData(I)

                Case 4
                    gudtCommandData(I + 1).mstrCommand = strData(I)

            End Select
        Next

    End Sub
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        ' Field n goes to mstrHeaderNm n, so column captions keep their position. In the default
        ' record C, field 1 is 商品 and field 3 is 売上数量.
        With gudt帳票ヘッダー項目Data(intI)
            .mstrHeaderNm1 = strData(1)
            .mstrHeaderNm2 = strData(2)
            .mstrHeaderNm3 = strData(3)
            .mstrHeaderNm4 = strData(4)
            .mstrHeaderNm5 = strData(5)
            .mstrHeaderNm6 = strData(6)
            .mstrHeaderNm7 = strData(7)
            .mstrHeaderNm8 = strData(8)
            .mstrHeaderNm9 = strData(9)
            .mstrHeaderNm10 = strData(10)
            .mstrHeaderNm11 = strData(11)
            .mstrHeaderNm12 = strData(12)
            .mstrHeaderNm13 = strData(13)
            .mstrHeaderNm14 = strData(14)
            .mstrHeaderNm15 = strData(15)
            .mstrHeaderNm16 = strData(16)
            .mstrHeaderNm17 = strData(17)
            .mstrHeaderNm18 = strData(18)
            .mstrHeaderNm19 = strData(19)
            .mstrHeaderNm20 = strData(20)
            .mstrHeaderNm21 = strData(21)
            .mstrHeaderNm22 = strData(22)
            .mstrHeaderNm23 = strData(23)
            .mstrHeaderNm24 = strData(24)
            .mstrHeaderNm25 = strData(25)
            .mstrHeaderNm26 = strData(26)
            .mstrHeaderNm27 = strData(27)
            .mstrHeaderNm28 = strData(28)
            .mstrHeaderNm29 = strData(29)
            .mstrHeaderNm30 = strData(30)
        End With

    End Sub
    ''' <summary>
    ''' Reads fields 1 to 30.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtチェックボックス項目Data(intI)
            ' Fields are converted implicitly by type. "1" and "0" become True and False for the
            ' flag members, and padded numbers such as "0220" become 220. Non-numeric text in a
            ' numeric position throws.
            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)
            .mintLocationX = strData(3)
            .mintLocationY = strData(4)
            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)
            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = strData(10)
            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14)
            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18)
            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22)
            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26)
            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30)
        End With

    End Sub
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtラジオボックス項目Data(intI)
            ' A radio record is read with exactly the field positions of a check record, so the
            ' same layout and conversions apply to both.
            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)
            .mintLocationX = strData(3)
            .mintLocationY = strData(4)
            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)
            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = strData(10)
            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14)
            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18)
            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22)
            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26)
            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30)
        End With

    End Sub
    ''' <summary>
    ''' Reads fields 1 to 18 of a record. A record with
    ''' fewer fields throws on indexing.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt項目Data(intI)
            ' Field 0 is skipped. For the default store record this gives Index 1, TabStop 1, Home
            ' 3, Order 1, NoteContents "店舗" with its padding, ToTxtFlag 1 and CopyFlag 1.
            .mstrName = strData(1)
            .mintFlag = strData(2)
            .mintKey = strData(3)
            .mintPosX = strData(4)
            .mintPosY = strData(5)
            .mintIndex = strData(6)
            .mintTabStop = strData(7)
            .mintHome = strData(8)
            .mintOrder = strData(9)
            .mintNoteFlag = strData(10)
            .mstrNoteContents = strData(11)
            .mintToTxtFlag = strData(12)
            .mlngInitFrom = strData(13)
            .mlngInitTo = strData(14)
            .mintNnsMaxByte = strData(15)
            .mintCopyFlag = strData(16)
            .mstrMemo1 = strData(17)
            .mstrMemo2 = strData(18)
        End With

	End Sub

	''' <summary>
	''' Setting True before the form loads makes subCommand_処理 skip the command line. ShownGo then
	''' runs unattended, with the ranges set through the other properties.
	''' </summary>
	Public WriteOnly Property PblnAutoRun() As Boolean
		Set(ByVal Value As Boolean)
			gblnAutoRun = Value
		End Set
	End Property

	''' <summary>
	''' The run date is kept in gintDate, and it is used only when picking the unattended
	''' application date.
	''' </summary>
	Public WriteOnly Property PintRunDate() As Integer
		Set(ByVal Value As Integer)
            gintDate = Value
		End Set
	End Property

	''' <summary>
	''' Same "-"-joined format as command field 2. A non-empty list overrides PintTenpo_S and
	''' PintTenpo_E, because each entry becomes its own one-store range.
	''' </summary>
	Public WriteOnly Property PstrTenpoBara() As String
		Set(ByVal Value As String)
			mstrTenpoBara = Value
		End Set
	End Property

	Public WriteOnly Property PintTenpo_S() As Integer
		Set(ByVal Value As Integer)
			mintTenpo_S = Value
		End Set
	End Property

	Public WriteOnly Property PintTenpo_E() As Integer
		Set(ByVal Value As Integer)
			mintTENPO_E = Value
		End Set
	End Property

	''' <summary>
	''' The code range ends up in the BETWEEN on BAIHN2.CD in fncMakeSQL.
	''' </summary>
	Public WriteOnly Property PintCD_S() As Integer
		Set(ByVal Value As Integer)
			mintCd_S = Value
		End Set
	End Property

	Public WriteOnly Property PintCD_E() As Integer
		Set(ByVal Value As Integer)
			mintCd_E = Value
		End Set
	End Property

	Private Sub subＣＳＶ書出処理()

		Dim intCSV_Write_Status As Integer

		With gobjCommDB
			If .FncGET_MSG(26, 26) = True Then   
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
			End If
		End With
		gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        gobjCommDB.mstrCSV_Write_Title = Replace(gHeaderTitle, "　", "") & "ＣＳＶ書出し"
        ' A setting of 1 starts from the last folder used for a successful export, which this
        ' routine updates after writing and subClose saves. Any other value starts from the fixed
        ' write folder.
        If gintIniCSV_WRITE_Last = 1 Then
			gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
		Else
			gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
		End If
        ' Only full-width spaces are removed from the title here, so half-width spaces in the
        ' title stay in the proposed file name, followed by an underscore, gstrPGMID and ".csv".
        gobjCommDB.mstrCSV_Write_Name = Replace(gHeaderTitle, "　", "") & "_" & gstrPGMID & ".csv"
		gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
		gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"
		Call gobjCommDB.pfcCSV_Write_Main()
		intCSV_Write_Status = gobjCommDB.mintCSV_Write_Status

		' Status 0 means a file was chosen, so header, title and items are written. The path is
		' remembered only when all three succeed. Statuses 1, 2 and others only show their own
		' messages.
		If intCSV_Write_Status = 0 Then
			If fncCSV_Write_Head() = True Then       
				If fncCSV_Write_Item() = True Then       
					With gobjCommDB
						If .FncGET_MSG(27, 27) = True Then   
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
						End If
					End With
					gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                    gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path

				End If
			End If

		ElseIf intCSV_Write_Status = 1 Then
			With gobjCommDB
				If .FncGET_MSG(21, 21) = True Then   
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
				End If
			End With
			gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

		ElseIf intCSV_Write_Status = 2 Then
			With gobjCommDB
				If .FncGET_MSG(22, 22) = True Then   
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
				End If
			End With
			gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

		Else
			With gobjCommDB
				If .FncGET_MSG(20, 20) = True Then   
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
				End If
			End With
			gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

		End If

	End Sub

	Private Function fncCSV_Write_Head() As Boolean

		Dim strHeader As String

		' The first CSV line is the title without full-width spaces, the program id in parentheses
		' and a CRLF. If writing it fails, message 20 is shown and the column-title line is not
		' written.
		strHeader = Replace(gHeaderTitle, "　", "") & "(" & gstrPGMID & ")" & vbCrLf
		If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strHeader) = True Then       
			If fncCSV_Write_Title() = True Then        
				fncCSV_Write_Head = True
			Else

				fncCSV_Write_Head = False
			End If
		Else
			With gobjCommDB
				If .FncGET_MSG(20, 20) = True Then   
                    MsgBox(.mstrMsg_1)
				End If
			End With
			fncCSV_Write_Head = False
		End If

	End Function

	Private Function fncCSV_Write_Title() As Boolean

		Dim strData As String

		strData = "店舗,店舗名称,伝票日付,時刻,Reg,伝票番号,区分,"
		strData = strData & "行,商品コード,得意先,部門,名　称,"
        strData = strData & "数量,原単価,売単価,値引,売上合計,税抜売上,原価合計"

		If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = True Then       
			fncCSV_Write_Title = True
		Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) = True Then   
                    MsgBox(.mstrMsg_1)
                End If
            End With
            fncCSV_Write_Title = False
		End If

    End Function


	Private Function fncCSV_Write_Item() As Boolean

	End Function

	''' <summary>
	''' Sets up the result table keyed on store, code and JAN, with amount columns defaulting to 0.
	''' </summary>
	Private Sub subMainDataTable_Set()

		gdtbMain.Clear()
		Dim asKEYS(2) As DataColumn
		' Store and code use Int32, while JAN uses Int64, because a 13-digit JAN such as the
		' 9999999999999 upper bound of the item definition exceeds the Int32 range.
		asKEYS(0) = gdtbMain.Columns.Add("TENPO", System.Type.GetType("System.Int32"))
		gdtbMain.Columns("TENPO").DefaultValue = 0
		asKEYS(1) = gdtbMain.Columns.Add("CD", System.Type.GetType("System.Int32"))
		gdtbMain.Columns("CD").DefaultValue = 0
		asKEYS(2) = gdtbMain.Columns.Add("JAN", System.Type.GetType("System.Int64"))
		gdtbMain.Columns("JAN").DefaultValue = 0
		' With this three-column primary key, adding a second row with the same store, code and
		' JAN to this table raises a constraint error.
		gdtbMain.PrimaryKey = asKEYS

        gdtbMain.Columns.Add("UKINS", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns("UKINS").DefaultValue = 0

        gdtbMain.Columns.Add("DKINS", System.Type.GetType("System.Decimal"))
		gdtbMain.Columns("DKINS").DefaultValue = 0


        gdtbMain.Columns.Add("UKIN", System.Type.GetType("System.Decimal"))
        gdtbMain.Columns("UKIN").DefaultValue = 0

        gdtbMain.Columns.Add("DKIN", System.Type.GetType("System.Decimal"))
		gdtbMain.Columns("DKIN").DefaultValue = 0

	End Sub

	Public Sub gFrmプリント範囲_ShownGo()
		With gFrmプリント範囲
			If gblnAutoRun = False Then
				' An interactive start only moves focus to the From store box. The work then waits
				' for F12 through gFrmプリント範囲_Out.
				.txt店舗From.Focus()
			Else
				' An unattended run skips processing only when both codes are 0.
				If gdec格下 = 0 And gdec格上 = 0 Then
					gobjCommDB.psbログ出力("MT0556 , 差額在庫データ処理 対象外  SNMAE 999,188  VALUE1=0 VALUE2=0 ")
				Else
					If fncAutoRun_Date_check() = True Then
						Call subAutorun_実行処理()
					End If
				End If
				' Ranges go back to their defaults after an unattended run, and the dialog is
				' closed without the start/end log entry.
				mstrTenpoBara = ""
				mintTenpo_S = 0
				mintTENPO_E = 99999
				mintCd_S = 0
				mintCd_E = 9999

				'終了
				.mblnChk_Cancel = True
				gobjCommDB.mbln起動終了No_Log = True
				mblnFrmChg_Cancel = True
				.Close()
			End If

		End With

	End Sub

	''' <summary>
	''' An unattended run whose first command field is 1, 2 or 3 chooses the application date here.
	''' With no run date set (gintDate 0), a start at noon or later moves the date in the date box
	''' to the next day. Otherwise the given yyyymmdd integer is formatted with slashes. Any other
	''' first field leaves the date box unchanged. The function always returns True.
	''' </summary>
	Private Function fncAutoRun_Date_check() As Boolean
		Dim intChk As Integer
		With gFrmプリント範囲
			Select Case gudtCommandData(1).mstrCommand
				Case "1", "2", "3"
					intChk = 1
				Case Else
					intChk = 0
			End Select

			' intChk is an Integer used as a condition, so any nonzero value counts as True.
			If intChk Then
                Dim dtmDate As Date
				' The date box must hold text that parses as a date. AddDays moves by one calendar
				' day, so a month end rolls into the next month. Example: a start at 130500 is at
				' or after 120000 and moves the box to the next day, while 115959 keeps it.
				dtmDate = CType(.txt日付From.Text, Date)

				If gintDate = 0 Then
					Dim intNow_Time As Integer
					intNow_Time = CType(Format(Now, "HHmmss"), Integer)
					If intNow_Time >= 120000 Then
						.txt日付From.Text = Format(dtmDate.AddDays(+1), "yyyy/MM/dd")
					End If
				Else
					.txt日付From.Text = Format(gintDate, "0000/00/00")
				End If

			End If

			fncAutoRun_Date_check = True
		End With

	End Function

	''' <summary>
	''' e is the constant of the pressed function key. Constants without a Case here, such as C_F印刷
	''' or C_F担当, get only the progress and message reset and the flag handling below.
	''' </summary>
	Public Sub gFrmプリント範囲_Out(ByVal e As Integer)

		Dim strMsgErr As String = ""

		' Change events stay suppressed for the whole handler and are re-enabled at its end,
		' including while the F12 path shows message boxes.
		mblnFrmChg_Cancel = True

		With gFrmプリント範囲
			.CntFP.mcntFPintPbar(1) = 0 
			.CntFP.cntsubFP_Disp(6)     
			.CntFP.mcntFPstrMsg = ""       
			.CntFP.cntsubFP_Disp(5)       
			Select Case e

				Case C_F設定
					Dim frmSetting As New FrmMT0556_設定
					frmSetting.ShowDialog()
					.CntFP.cntsubFP_Disp(1)

				Case C_F終了   
					mblnFrmChg_Cancel = True                            
					' The staff number as held on the dialog is copied back first, so subClose
					' saves it when Me.Close runs.
					glngIni担当者 = .glngIni担当者
					.Close()                                 'ＣＬＯＳＥ
					Call Me.Close()

				Case C_F中止

					' F3 does no work beyond the progress and message reset above. The flag it
					' sets is cleared again at the end of the handler.
					mblnFrmChg_Cancel = True                   

				Case C_F実行

					' A manual run stops only when both codes are 0, as an unattended run does.
					If gdec格下 = 0 And gdec格上 = 0 Then
						' gdec格下 and gdec格上 were read once in mFrmMT0556_Load, so this check sees
						' the master values as they were when the program started.
						MessageBox.Show("差額在庫データを作成しない設定になっています（その他名マスタ）。", "警告", MessageBoxButtons.OK)
						Exit Sub
					End If
					' Store and code values come straight from the text boxes. When the To-store
					' box is hidden, the range is the single From store.
					mintTenpo_S = .txt店舗From.Text
					If .txt店舗To.Visible = True Then
						mintTENPO_E = .txt店舗To.Text
					Else
						mintTENPO_E = mintTenpo_S
					End If
					mintdate = Replace(.txt日付From.Text, "/", "")
					mintCd_S = .txtレポートFrom.Text
					mintCd_E = .txtレポートTo.Text
					' The confirmation about a date other than today runs only on this manual
					' path. subAutorun_実行処理_本体 goes straight to the delete step.
					If Fnc実行条件チェック() = True Then 

						' Delete, fetch and insert run in that order. A failed delete stops the
						' chain without a message here.
						If fncデータ削除処理実行() = True Then

							If fnc差額データ取得処理() = True Then 

								'データの有無チェック
								mdecRec_Cnt = gdtbMain.Rows.Count
								' By now the delete step has committed its own transaction. When
								' no rows come back, the earlier KUBN 11 and 12 records for this
								' date and store range stay removed, and only the message and the
								' log entry follow.
								If mdecRec_Cnt > 0 Then
									If Fnc差額データ実行処理() = False Then
										strMsgErr = "差額データの更新に失敗しました。"
										MessageBox.Show(strMsgErr, "エラー", MessageBoxButtons.YesNo, MessageBoxIcon.Error)
										gFrmプリント範囲.CntFP.mcntFPstrMsg = strMsgErr
										gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
										gobjCommDB.psbログ出力("MT0556 ," & strMsgErr & " ,店舗番号 : " & Format(mintTenpo_S, "####0") & "～" & Format(mintTENPO_E, "####0") & " ,適用日付 : " & mintdate)
									End If
								Else
									With gobjCommDB
										If .FncGET_MSG(15, 15) Then
											gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
										End If
										MsgBox(.mstrMsg_1)
									End With
									gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

									gobjCommDB.psbログ出力("MT0556 ,実行すべき差額データはありませんでした。 ,店舗番号 : " & Format(mintTenpo_S, "####0") & "～" & Format(mintTENPO_E, "####0") & " ,適用日付 : " & mintdate)
								End If
							Else
								strMsgErr = "差額データの取得に失敗しました。"
								MessageBox.Show(strMsgErr, "エラー", MessageBoxButtons.YesNo, MessageBoxIcon.Error)
								gFrmプリント範囲.CntFP.mcntFPstrMsg = strMsgErr
								gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
								gobjCommDB.psbログ出力("MT0556 ," & strMsgErr & " ,店舗番号 : " & Format(mintTenpo_S, "####0") & "～" & Format(mintTENPO_E, "####0") & " ,適用日付 : " & mintdate)
							End If

						End If
					End If

			End Select

			.mblnChk_Cancel = False
			mblnFrmChg_Cancel = False                                 

		End With

	End Sub

	Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)

		Select Case e
			Case C_レポートF

		End Select

	End Sub

	Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)

		With gFrmプリント範囲
			If .mblnChk_Cancel = False Then

				Select Case e
					Case C_年月F

					Case C_レポートF

				End Select
			End If
			' The flag is cleared after every lost-focus event, so a True set by ShownGo or
			' elsewhere suppresses the checks for one event only.
			.mblnChk_Cancel = False
		End With

	End Sub

	Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)

	End Sub

	Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)

		With gFrmプリント範囲
			If mblnFrmChg_Cancel = False Then

				Select Case e
					Case 1
					Case 2
					Case 3
					Case 4
					Case 5
				End Select

			End If
		End With
	End Sub

	Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)

		With gFrmプリント範囲
			If mblnFrmChg_Cancel = False Then

				Select Case e
					Case 1
					Case 2
					Case 3
					Case 4
					Case 5
				End Select
			End If
		End With
	End Sub

	Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)

		If mblnFrmChg_Cancel = False Then

			Select Case e
				Case 1
				Case 2
				Case 3
				Case 4
				Case 5
			End Select

		End If


	End Sub

	Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)


		If mblnFrmChg_Cancel = False Then

			Select Case e
				Case 1
				Case 2
				Case 3
				Case 4
				Case 5
			End Select

		End If

	End Sub

    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)


        If mblnFrmChg_Cancel = False Then

            Select Case e
                Case 1
                Case 2
                Case 3
                Case 4
                Case 5
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Code 88 means the date range follows the month range through the date manager. Any other
    ''' code fixes the To date inside the From month.
    ''' </summary>
    Private Sub Sub日付設定処理()

        Dim intMM As Integer
        Dim intDD As Integer
        With gFrmプリント範囲
            intMM = CInt(Replace(.txt年月From.Text, "/", ""))
            intDD = CInt(.txtレポートFrom.Text)
            If intDD = 88 Then
                .txt年月To.Text = .txt年月From.Text
                .txt日付From.Visible = True    
                .cbo日付From.Visible = True    
                gobj日付管理.mint週開始 = gintIni週開始曜日
                gobj日付管理.mint期首 = gint期首 
                gobj日付管理.mint締日 = gint締日 
                Call .subSYyyyMm_To_SDate()
                Call .subEYyyyMm_To_EDate()
            Else
                Call subTxT日付To_Set(intDD)

                .txt日付From.Visible = False    
                .cbo日付From.Visible = False    
            End If
        End With

    End Sub

    ''' <summary>
    ''' A day of 99 means the last day of the month. A 30-day month gives a To date ending in 30.
    ''' Other values are used as the day number unchanged.
    ''' </summary>
    Private Sub subTxT日付To_Set(ByVal intDD As Integer)

        Dim intMM As Integer
        Dim dtmDate As Date
        Dim intMax_Day As Integer

        intMM = CInt(Replace(gFrmプリント範囲.txt年月From.Text, "/", ""))
        ' intMM is a yyyymm integer, so intMM * 100 + 1 is the yyyymm01 integer of the month's
        ' first day, and the "0000/00/00" mask adds the slashes CDate needs. The same arithmetic
        ' builds the To date from the chosen day.
        dtmDate = CDate(Format(intMM * 100 + 1, "0000/00/00"))

        intMax_Day = Date.DaysInMonth(dtmDate.Year, dtmDate.Month)

        With gFrmプリント範囲
            If intDD = 99 Then
                .txt日付To.Text = Format(intMM * 100 + intMax_Day, "0000/00/00")
            Else

                .txt日付To.Text = Format(intMM * 100 + intDD, "0000/00/00")
            End If
        End With

    End Sub


	Private Sub subAutorun_実行処理()
		Dim strTen As String()
		Dim intI As Integer

		With gFrmプリント範囲
			' The date box is read after fncAutoRun_Date_check has run, so a date moved there
			' applies to every store in the list.
			mintdate = CInt(Replace(.txt日付From.Text, "/", ""))
		End With

		' The store list is split on "-", and each entry is run separately as a one-store range.
		' Example: "3-7-12" runs stores 3, 7 and 12 in turn. An empty list runs the current range
		' once.
		If mstrTenpoBara <> "" Then       
			' Each entry is converted to Integer implicitly and put on both ends of the range, so
			' fncMakeSQL and the delete step see a one-store range such as 7 to 7.
			strTen = mstrTenpoBara.Split("-"c)
			For intI = 0 To strTen.GetUpperBound(0)
				mintTenpo_S = strTen(intI) 
				mintTENPO_E = strTen(intI) 
				Call subAutorun_実行処理_本体()
			Next
		Else
			' Without a list, one pass runs over the range already held in mintTenpo_S and
			' mintTENPO_E, as set through PintTenpo_S and PintTenpo_E.
			Call subAutorun_実行処理_本体()
		End If

	End Sub

	Private Sub subAutorun_実行処理_本体()

		' The dialog result starts as Yes and becomes No on any failing step. A run with nothing
		' to apply stays Yes.
		Me.DialogResult = System.Windows.Forms.DialogResult.Yes
		' Each call starts again from Yes, so with a store list the dialog result reflects only
		' the last store processed. A No from an earlier store is overwritten by the next pass.
		If fncデータ削除処理実行() = True Then
			If fnc差額データ取得処理() = True Then       
				mdecRec_Cnt = gdtbMain.Rows.Count
				If mdecRec_Cnt > 0 Then       
					If Fnc差額データ実行処理() = False Then
						Me.DialogResult = System.Windows.Forms.DialogResult.No
					End If
				Else
					gobjCommDB.psbログ出力("MT0556 ,実行すべき差額データはありませんでした。 ,店舗番号 : " & Format(mintTenpo_S, "####0") & "～" & Format(mintTENPO_E, "####0") & " ,適用日付 : " & mintdate)
				End If
			Else
				Me.DialogResult = System.Windows.Forms.DialogResult.No
			End If
		Else
			Me.DialogResult = System.Windows.Forms.DialogResult.No
		End If

	End Sub

	''' <summary>
	''' A date other than the system date is allowed only after the user confirms. Only a No answer
	''' blocks the run.
	''' </summary>
	Private Function Fnc実行条件チェック() As Boolean

		Fnc実行条件チェック = True

		Dim intDD As Integer
		Dim strMSG As String
		intDD = CInt(Replace(gFrmプリント範囲.txt日付From.Text, "/", ""))
		' mintSYSDATE was captured once in mFrmMT0556_Load, so the comparison is with the database
		' date at startup. The date text loses its slashes to match that yyyymmdd integer.
		If intDD = gobjCommDB.mintSYSDATE Then       
			Exit Function
		Else
			strMSG = "この適用日( " & Format(intDD, "0000/00/00") & " ) は、本日分ではありません。" & Environment.NewLine & _
			         "                                                    適用してもよろしいですか。"
			If MessageBox.Show(strMSG, "確認", MessageBoxButtons.YesNo) = DialogResult.No Then
				Fnc実行条件チェック = False
			End If
		End If

	End Function

	''' <summary>
	''' Removes earlier markdown (KUBN 11) and markup (KUBN 12) records for the application date and
	''' store range before anything is recomputed. This must run before the fetch, because the
	''' transfer subquery sums IDOTZ without a KUBN filter up to the application date. Without this
	''' step, a previous run's adjustments would be counted into the stocked value again.
	''' </summary>
	Private Function fncデータ削除処理実行() As Boolean

		With gobjIDOTZ
			'-----------------------------------------------------------------
			'初期化処理
			'-----------------------------------------------------------------
			.Sub初期設定()
			' Company and program id are set after Sub初期設定 and before the transaction begins, so
			' both deletes run with them.
			.mintKaisya = gintIni会社
			.mstrPGMID = C_PGMID

		End With
        '-----------------------------------------------------------------
        gobjIDOTZ.mtrnOracle = gobjIDOTZ.mcnnMate.BeginTransaction()

        With gobjIDOTZ
            .mudtKey.intKAISYA = gintIni会社
            ' The date key is taken from the date box, which holds the same day as mintdate on
            ' both the manual path and the unattended path.
            .mudtKey.intS_DATE = CType(gFrmプリント範囲.txt日付From.Text.Replace("/", ""), Integer)
            .mudtKey.intKUBN = 11

            ' Both deletes share one transaction. If either fails, everything is rolled back and
            ' the fetch and insert steps are skipped.
            If gobjIDOTZ.FncIdotz_KAKUDOUP_Delete_Syori2(mintTenpo_S, mintTENPO_E, gdec格下) = False Then
                gobjIDOTZ.mtrnOracle.Rollback()
                fncデータ削除処理実行 = False
                Exit Function
            End If

            ' For the second delete only KUBN and the code passed change. Company and date are set
            ' again with the same values.
            .mudtKey.intKAISYA = gintIni会社
            .mudtKey.intS_DATE = CType(gFrmプリント範囲.txt日付From.Text.Replace("/", ""), Integer)
            .mudtKey.intKUBN = 12

            If gobjIDOTZ.FncIdotz_KAKUDOUP_Delete_Syori2(mintTenpo_S, mintTENPO_E, gdec格上) = False Then
                gobjIDOTZ.mtrnOracle.Rollback()
                fncデータ削除処理実行 = False
                Exit Function
            End If

            ' Committing here ends the delete transaction before the fetch runs, so the fetch
            ' reads stock movements without the removed KUBN 11 and 12 records.
            gobjIDOTZ.mtrnOracle.Commit()
            fncデータ削除処理実行 = True
        End With

	End Function

    Private Function Fnc差額データ実行処理() As Boolean


        Fnc差額データ実行処理 = True

        Dim intI As Integer
        Dim strMsg As String
        Dim strMsg2 As String

        'メイン処理
        Dim intMaxI As Integer = gdtbMain.Rows.Count - 1
        intI = 0

        With gobjCommDB
            If .FncGET_MSG(38, 38) = True Then   
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = intMaxI + 1
            .CntFP.mcntFPintPbar(1) = 0    
            .CntFP.cntsubFP_Disp(6)         

            mintBaihn = 0
            mintSyohnUP = 0
            mintSSyohnUp = 0

            Dim intOLD_Tenpo As Integer = 0

            Dim intDenp As Integer = 0
            Dim intSEQ As Integer = 0


            '-----------------------------------------------------------------
            '初期化処理
            '-----------------------------------------------------------------
            gobjIDOTZ.Sub初期設定()            

            gobjIDOTZ.mintKaisya = gintIni会社
            gobjIDOTZ.mstrPGMID = C_PGMID


            '-----------------------------------------------------------------
            '移動在庫データデータの作成
            '-----------------------------------------------------------------
            Dim intM As Integer
            Dim blnNow_ZEN As Boolean
            Dim blnOLD_ZEN As Boolean
            ' Starting with True means that a first row with a non-positive difference also counts
            ' as a sign change. Whether a finished slip is written is decided separately by
            ' intOLD_Tenpo.
            blnOLD_ZEN = True
            blnNow_ZEN = True
            intM = 0
            ' Rows arrive ordered by store, then by value difference, then JAN, so within a store
            ' all decreases (and zero differences) come before all increases. Each store therefore
            ' yields at most two slips, one per sign, and a new slip starts whenever the store or
            ' the sign changes.
            For Each dtrZaikoRow As DataRow In gdtbMain.Rows

                intI = intI + 1

                ' CInt rounds the decimal difference to the nearest integer, with ties to even. A
                ' difference of 0.4 becomes 0 and is filed with the non-positive rows, and 2.5
                ' becomes 2.
                If CInt(dtrZaikoRow("UKEI_SAGAKU")) > 0 Then
                    blnNow_ZEN = True
                Else
                    blnNow_ZEN = False
                End If

                If CInt(dtrZaikoRow("TENPO")) <> intOLD_Tenpo Or blnNow_ZEN <> blnOLD_ZEN Then  

                    ' The first row has no finished slip to write, which is detected by
                    ' intOLD_Tenpo still being 0. Every later change of store or sign first
                    ' inserts and commits the lines gathered so far.
                    If intOLD_Tenpo <> 0 Then 

                        gobjIDOTZ.mintM_udt_Max = gobjIDOTZ.mudtM.GetUpperBound(0)
                        If gobjIDOTZ.FncIdotz_KAKUDOUP_Insert_Syori = False Then     
                            gobjIDOTZ.mtrnOracle.Rollback()
                            Fnc差額データ実行処理 = False
                            Exit Function
                        End If
                        ' Each slip is committed on its own. A later failure rolls back only the
                        ' slip being built, and slips already written stay in the tables.
                        gobjIDOTZ.mtrnOracle.Commit()
                    End If

                    ' Two numbers are drawn from the same sequence, the first as the slip number
                    ' and the second as its SEQ. Both stay fixed for every line of the slip.
                    gobjCommDB.pfcGetIdotzSEQ_999()
                    intDenp = gobjCommDB.mintIdotzSEQ_999       
                    gobjCommDB.pfcGetIdotzSEQ_999()
                    intSEQ = gobjCommDB.mintIdotzSEQ_999
                    ' Line numbers restart at 1 for each slip. ReDim Preserve below grows the
                    ' array one line at a time, so index 0 is never filled by this loop.
                    intM = 1                        
                    ' A new transaction begins for each slip, after the previous slip has been
                    ' committed, so each slip's insert is rolled back or committed on its own.
                    gobjIDOTZ.mtrnOracle = gobjIDOTZ.mcnnMate.BeginTransaction()
                End If
                blnOLD_ZEN = blnNow_ZEN
                With gobjIDOTZ

                    .mudtKey.intKAISYA = gintIni会社
                    .mudtKey.intS_DATE = CType(gFrmプリント範囲.txt日付From.Text.Replace("/", ""), Integer) 
                    ' The key is rewritten on every row, but within one slip its company, date,
                    ' store, KUBN, slip number and SEQ stay the same, because a store or sign
                    ' change always starts a new slip.
                    .mudtKey.intTENPO = dtrZaikoRow("TENPO")              

                    ' A positive difference (new value above old) is written as KUBN 12 with the
                    ' markup code gdec格上. Zero or negative is written as KUBN 11 with the markdown
                    ' code gdec格下. The same KUBN/code pairs are used by the delete step, which is
                    ' what lets a rerun find and remove these records.
                    If CInt(dtrZaikoRow("UKEI_SAGAKU")) > 0 Then
                        .mudtKey.intKUBN = 12
                    Else
                        .mudtKey.intKUBN = 11
                    End If
                    .mudtKey.intDDATE = CType(gFrmプリント範囲.txt日付From.Text.Replace("/", ""), Integer) 
                    .mudtKey.intDENP = intDenp
                    .mudtKey.intSEQ = intSEQ
                    '直送データは常に行数が異なるのでキーとしては使わない
                    ReDim Preserve .mudtM(intM)
                    With .mudtM(intM)
                        .intMKUBN = 0
                        .intGYO = intM
                        .intBGYO = 0

                        .intSIIRE = dtrZaikoRow("SIIRE")
                        .intBUMON = dtrZaikoRow("BUMON")
                        .intABUMON = 0
                        .lngJAN = dtrZaikoRow("JAN")
                        .intITAK = dtrZaikoRow("ITAK")
                        .intTAXKUBN = dtrZaikoRow("URITAX")
                        ' Quantity is written as 0. The line carries only the value amounts and
                        ' the current unit prices.
                        .decKOSU = 0
                        .decDKIN = CDec(dtrZaikoRow("DKIN"))
                        .decDKINS = CDec(dtrZaikoRow("DKINS"))
                        ' The query keeps only rows where ZA.UKIN equals SY.UKIN, so the UKIN read
                        ' here is the same value whichever of the two same-named columns it comes
                        ' from.
                        .decUKIN = CDec(dtrZaikoRow("UKIN"))
                        .decUKINS = CDec(dtrZaikoRow("UKINS"))
                        .decDKEI = 0
                        .decDKEIS = 0
                        ' Amounts are stored as absolute values, and the direction is carried only
                        ' by KUBN. Example: 10 in stock, old stocked value 3000, new price 250
                        ' gives 2500 - 3000 = -500, so UKEI 500 is written under KUBN 11.
                        .decUKEI = Math.Abs(CInt(dtrZaikoRow("UKEI_SAGAKU")))
                        ' UKEIS is the absolute difference computed from the UKINS prices. Its own
                        ' sign is not tested, and KUBN and FRKUBN follow the sign of UKEI_SAGAKU.
                        .decUKEIS = Math.Abs(CInt(dtrZaikoRow("UKEIS_SAGAKU")))

                        If CInt(dtrZaikoRow("UKEI_SAGAKU")) > 0 Then
                            .intFRKUBN = CType(gdec格上, Integer)
                        Else
                            .intFRKUBN = CType(gdec格下, Integer)
                        End If


                        .intSKUBN = 0
                        .strMEMO = " "
                        .intZKOSIN = 0
                        .intNDATE = CType(gFrmプリント範囲.txt日付From.Text.Replace("/", ""), Integer) 
                        .intDENPR = 0

                        ' ToString turns a DBNull from the SYOHN join into an empty string for
                        ' these three text columns. The numeric columns above are assigned without
                        ' that step.
                        .strHINBAN = dtrZaikoRow("HINBAN").ToString()
                        .intCOLONO = dtrZaikoRow("COLONO")
                        .intSIZENO = dtrZaikoRow("SIZENO")
                        .intKISETU = dtrZaikoRow("KISETU")
                        .strCOLONAME = dtrZaikoRow("COLOR").ToString()
                        .strSIZENAME = dtrZaikoRow("SSIZE").ToString()

                        .intSIDATE = 0      
                        .intSISEQ = 0 
                        .intSIMGYO = 0  

                        .intSENDFLAG = 0  

                    End With


                    ' The store is remembered after the line is added, so the next row's
                    ' comparison is made against the store of the slip now open.
                    intOLD_Tenpo = dtrZaikoRow("TENPO")
                    intM = intM + 1
                End With
            Next

            ' Writes the last open slip. This runs even when no flush happened in the loop,
            ' because at least one row exists whenever this function is called.
            gobjIDOTZ.mintM_udt_Max = gobjIDOTZ.mudtM.GetUpperBound(0)
            If gobjIDOTZ.FncIdotz_KAKUDOUP_Insert_Syori = False Then     
                gobjIDOTZ.mtrnOracle.Rollback()
                Fnc差額データ実行処理 = False
                Exit Function
            End If
            gobjIDOTZ.mtrnOracle.Commit()


            ' The progress value and the message are reset only after the last slip has committed.
            ' On an insert failure the function returns before reaching this point.
            .CntFP.mcntFPintPbar(1) = 0 
            .CntFP.cntsubFP_Disp(6)      
            .CntFP.mcntFPstrMsg = ""       
            .CntFP.cntsubFP_Disp(5)       


            ' Only the message text differs between manual and unattended runs. Both are written
            ' to the log, and only the manual run also shows a message box.
            If gblnAutoRun = False Then  
                strMsg = "手動 売価差額在庫データ適用を実行しました。"
            Else
                strMsg = "自動 売価差額在庫データ適用を実行しました。"

            End If
            ' intI counts data rows, not slips.
            strMsg2 = "売価差額対象件数 : " & Format(intI, "####0")

            gobjCommDB.psbログ出力("MT0556 ," & strMsg & " ,店舗番号: " & Format(mintTenpo_S, "####0") & "～" & Format(mintTENPO_E, "####0") & " ,適用日付: " & mintdate)
            gobjCommDB.psbログ出力("MT0556 ,売価差額在庫データ実行結果。" & " , " & strMsg2)


            If gblnAutoRun = False Then
                MsgBox("売価差額在庫データ適用を実行しました。" & vbCrLf & vbCrLf & "          " & strMsg2 & vbCrLf, , "確認")
            End If

        End With

    End Function

    Private Function fnc差額データ取得処理() As Boolean

        Dim strSQL As String

        With gFrmプリント範囲

            ' The SQL uses the form-level range fields, not the dialog boxes, so the one-store
            ' ranges set by the unattended path take effect here.
            strSQL = fncMakeSQL(mintTenpo_S, mintTENPO_E, mintdate, mintCd_S, mintCd_E)
            If FncSQL_Read_Exec(strSQL) = False Then
                fnc差額データ取得処理 = False
                Exit Function
            Else

                With gobjCommDB
                    If .FncGET_MSG(37, 37) = True Then   
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                ' The bar is drawn at one of two and reset straight after, and then the message is
                ' cleared before returning True.
                .CntFP.mcntFPintPbar(0) = 2    
                .CntFP.mcntFPintPbar(1) = 1    
                .CntFP.cntsubFP_Disp(6)         

                .CntFP.mcntFPintPbar(1) = 0      
                .CntFP.cntsubFP_Disp(6)         
                .CntFP.mcntFPstrMsg = ""         
                .CntFP.cntsubFP_Disp(5)          
                fnc差額データ取得処理 = True

            End If


        End With

    End Function

    ''' <summary>
    ''' Builds the query that returns, per store and JAN, the stocked retail value at the old prices
    ''' and at the reserved price, for reservations whose start date equals the application date.
    ''' </summary>
    Private Function fncMakeSQL(ByVal intTenpo_S As Integer, ByVal intTENPO_E As Integer, ByVal intdate As Integer, ByVal intCd_S As Integer, ByVal intCd_E As Integer) As String


        fncMakeSQL = ""
        Dim strSQLTan As String = ""

        '適用日への単価を取得するためのＳＱＬ
        strSQLTan = "                        SELECT     NVL(TN.CD,0) AS TTENPO" & vbNewLine
        strSQLTan = strSQLTan & "                                 ,MAX(NVL(TA.TAN_DATE,0)) AS STDATE  " & vbNewLine
        strSQLTan = strSQLTan & "                       FROM       TENPO TN   LEFT JOIN TANRI TA" & vbNewLine
        strSQLTan = strSQLTan & "                                         ON (TA.KAISYA=TN.KAISYA AND TA.CD=TN.CD AND TA.TAN_DATE <= " & intdate.ToString & " AND TA.DELDATE=0) " & vbNewLine
        strSQLTan = strSQLTan & vbTab & "                   WHERE      NVL(TN.KAISYA, 0 ) =  " & gintIni会社.ToString & vbNewLine
        strSQLTan = strSQLTan & vbTab & "                              AND TN.CD BETWEEN  " & mintTenpo_S.ToString & " AND " & intTENPO_E.ToString & vbNewLine
        strSQLTan = strSQLTan & vbTab & "                   GROUP BY   TN.CD  " & vbNewLine

        'メインＳＱＬ
        fncMakeSQL = " SELECT" & vbNewLine
        fncMakeSQL = fncMakeSQL & "        ZA.TENPO" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,ZA.JAN" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,ZA.STRDATE" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,ZA.UKIN" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,ZA.TOTAL_KOSU" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,ZA.TOTAL_UKEI" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,ZA.TOTAL_UKEI_NEW" & vbNewLine
        ' Both differences are new value minus old value, so a price cut gives a negative
        ' UKEI_SAGAKU. Example: 4 in stock with an old stocked value of 400 and a reserved price
        ' of 120 gives 480 - 400 = 80, which becomes a KUBN 12 line.
        fncMakeSQL = fncMakeSQL & "       ,ZA.TOTAL_UKEI_NEW  - ZA.TOTAL_UKEI  AS UKEI_SAGAKU " & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,ZA.TOTAL_UKEIS_NEW - ZA.TOTAL_UKEIS AS UKEIS_SAGAKU" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,SY.UKIN" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,SY.SIIRE" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,SY.MAKER" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,SY.BUMON" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,SY.ITAK" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,SY.URITAX" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,SY.DKIN" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,SY.DKINS" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,SY.UKIN" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,SY.UKINS" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,SY.HINBAN" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,SY.COLONO" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,SY.SIZENO" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,SY.KISETU" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,SY.COLOR" & vbNewLine
        fncMakeSQL = fncMakeSQL & "       ,SY.SSIZE" & vbNewLine
        fncMakeSQL = fncMakeSQL & " FROM" & vbNewLine
        fncMakeSQL = fncMakeSQL & "      (" & vbNewLine
        fncMakeSQL = fncMakeSQL & "        SELECT" & vbNewLine
        fncMakeSQL = fncMakeSQL & "               A.TENPO" & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ,A.JAN" & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ,A.STRDATE" & vbNewLine
        ' A.UKIN is the reserved price from BAIHN2. COALESCE turns a missing price into 0, which
        ' makes the new stocked value 0 for that row.
        fncMakeSQL = fncMakeSQL & "               ,COALESCE(A.UKIN,0) AS UKIN" & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ,COALESCE(B.SZAI_TA_KOSU,0) AS SZAI_TA_KOSU" & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ,COALESCE(B.SZAI_TA_UKEI,0) AS SZAI_TA_UKEI" & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ,COALESCE(C.SSIR_KOSU,0) AS SSIR_KOSU" & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ,COALESCE(C.SSIR_UKEI,0) AS SSIR_UKEI" & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ,COALESCE(D.SIDO_KOSU,0) AS SIDO_KOSU" & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ,COALESCE(D.SIDO_UKEI,0) AS SIDO_UKEI" & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ,COALESCE(E.SURI_KOSU,0) AS SURI_KOSU" & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ,COALESCE(E.SURI_UKEI,0) AS SURI_UKEI" & vbNewLine
        ' Stock quantity equals counted stock at STDATE, plus purchases, plus transfers, minus
        ' sales, where the movements are dated after STDATE and up to the application date.
        ' Example: count 8, purchased 5, transferred in 0, sold 3 gives 10.
        fncMakeSQL = fncMakeSQL & "               ,COALESCE(B.SZAI_TA_KOSU,0)  + COALESCE(C.SSIR_KOSU,0)  + COALESCE(D.SIDO_KOSU,0)  - COALESCE(E.SURI_KOSU,0)  AS TOTAL_KOSU" & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ,COALESCE(B.SZAI_TA_UKEI,0)  + COALESCE(C.SSIR_UKEI,0)  + COALESCE(D.SIDO_UKEI,0)  - COALESCE(E.SURI_UKEI,0)  AS TOTAL_UKEI" & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ,COALESCE(B.SZAI_TA_UKEIS,0) + COALESCE(C.SSIR_UKEIS,0) + COALESCE(D.SIDO_UKEIS,0) - COALESCE(E.SURI_UKEIS,0) AS TOTAL_UKEIS" & vbNewLine

        '新単価で売上を計算
        fncMakeSQL = fncMakeSQL & "               ,(COALESCE(B.SZAI_TA_KOSU,0) + COALESCE(C.SSIR_KOSU,0) + COALESCE(D.SIDO_KOSU,0) - COALESCE(E.SURI_KOSU,0)) * COALESCE(A.UKIN,0) AS TOTAL_UKEI_NEW" & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ,(COALESCE(B.SZAI_TA_KOSU,0) + COALESCE(C.SSIR_KOSU,0) + COALESCE(D.SIDO_KOSU,0) - COALESCE(E.SURI_KOSU,0)) * COALESCE(A.UKINS,0) AS TOTAL_UKEIS_NEW" & vbNewLine
        fncMakeSQL = fncMakeSQL & "        FROM" & vbNewLine
        ' BAIHN2 rows drive the result. Each reservation row whose STRDATE equals the application
        ' date and whose CD lies in the code range is joined to its stock movements by store and
        ' JAN.
        fncMakeSQL = fncMakeSQL & "               BAIHN2 A" & vbNewLine
        fncMakeSQL = fncMakeSQL & "              LEFT JOIN " & vbNewLine
        fncMakeSQL = fncMakeSQL & "              (" & vbNewLine
        fncMakeSQL = fncMakeSQL & "               SELECT  " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                  NVL(A.TENPO, 0 ) AS TENPO " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                , NVL(A.BUMON, 0 ) AS BUMON " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                , NVL(A.JAN, 0 )   AS JAN " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                , + SUM(NVL(A.TAKOSU   ,0 )) AS SZAI_TA_KOSU " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                , + SUM(NVL(A.TADKEI   ,0 )) AS SZAI_TA_DKEI " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                , + SUM(NVL(A.TAUKEI   ,0 )) AS SZAI_TA_UKEI " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                , + SUM(NVL(A.TAUKEIS  ,0 )) AS SZAI_TA_UKEIS " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                FROM  ZAITZ A   " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                ,( " & vbNewLine
        fncMakeSQL = fncMakeSQL & vbTab & "                " & strSQLTan & vbNewLine
        fncMakeSQL = fncMakeSQL & vbTab & "                ) Z  " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                WHERE  A.KAISYA =  " & gintIni会社.ToString & vbNewLine
        ' Counted stock comes only from ZAITZ rows dated exactly STDATE. When STDATE is 0, only
        ' rows dated 0 match, and the movement subqueries take everything after 0 up to the
        ' application date.
        fncMakeSQL = fncMakeSQL & "                       AND A.DELDATE = 0   AND  A.TENPO  =  Z.TTENPO   " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                       AND A.S_DATE =  Z.STDATE  AND A.MKUBN IN ( 0 , 2 )   " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                       AND A.TENPO  BETWEEN  " & intTenpo_S.ToString & " AND " & intTENPO_E.ToString & vbNewLine

        fncMakeSQL = fncMakeSQL & "                GROUP BY   A.TENPO  ,  A.BUMON  ,  A.JAN" & vbNewLine
        fncMakeSQL = fncMakeSQL & "              ) B ON (A.TENPO = B.TENPO AND A.JAN = B.JAN )" & vbNewLine
        '仕入数量の取得
        fncMakeSQL = fncMakeSQL & "              LEFT JOIN" & vbNewLine
        fncMakeSQL = fncMakeSQL & "              (" & vbNewLine
        fncMakeSQL = fncMakeSQL & "              SELECT  " & vbNewLine
        fncMakeSQL = fncMakeSQL & "               NVL(A.TENPO,  0 ) AS TENPO " & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ,  NVL(A.BUMON,  0 ) AS BUMON " & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ,  NVL(A.JAN,  0 ) AS JAN " & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ,SUM(NVL(A.KOSU   ,0 ))  AS SSIR_KOSU " & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ,SUM(NVL(A.DKEI   ,0 ))  AS SSIR_DKEI " & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ,SUM(NVL(A.UKEI   ,0 ))  AS SSIR_UKEI " & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ,SUM(NVL(A.UKEIS   ,0 )) AS SSIR_UKEIS " & vbNewLine
        fncMakeSQL = fncMakeSQL & "               FROM  " & vbNewLine
        fncMakeSQL = fncMakeSQL & "               SITZM A   " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                ,( " & vbNewLine
        fncMakeSQL = fncMakeSQL & vbTab & "                " & strSQLTan & vbNewLine
        fncMakeSQL = fncMakeSQL & vbTab & "                ) Z  " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                WHERE  A.KAISYA =  " & gintIni会社.ToString & vbNewLine
        fncMakeSQL = fncMakeSQL & "                       AND A.DELDATE = 0   AND  A.TENPO  =  Z.TTENPO   " & vbNewLine
        ' Movements dated on STDATE itself are excluded (strictly greater), since the count for
        ' that date already contains them.
        fncMakeSQL = fncMakeSQL & "                       AND A.S_DATE >  Z.STDATE  AND A.MKUBN IN ( 0 , 2 )   " & vbNewLine
        ' Only these KUBN values count on the purchase side. URTZM rows are limited by their own
        ' list further down, while the IDOTZ sum has no KUBN filter.
        fncMakeSQL = fncMakeSQL & vbTab & vbTab & "                  AND A.KUBN  IN ( 1 ,2, 11,12 ,4 ,3) " & vbNewLine
        ' No line break follows the date here, but the next fragment begins with spaces, so the
        ' SQL tokens stay separated.
        fncMakeSQL = fncMakeSQL & "                       AND A.S_DATE  <= " & intdate.ToString
        fncMakeSQL = fncMakeSQL & "                       AND A.TENPO  BETWEEN  " & intTenpo_S.ToString & " AND " & intTENPO_E.ToString & vbNewLine
        fncMakeSQL = fncMakeSQL & "               GROUP BY    A.TENPO  ,  A.BUMON  ,  A.JAN " & vbNewLine
        fncMakeSQL = fncMakeSQL & "               ) C ON (A.TENPO = C.TENPO AND A.JAN = C.JAN )" & vbNewLine
        '移動数量の取得
        fncMakeSQL = fncMakeSQL & "              LEFT JOIN" & vbNewLine
        fncMakeSQL = fncMakeSQL & "              ( SELECT  " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                 NVL(A.TENPO,  0 ) AS TENPO " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                ,NVL(A.BUMON,  0 ) AS BUMON " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                ,NVL(A.JAN,  0 ) AS JAN " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                ,SUM(NVL(A.KOSU   ,0 ))  AS SIDO_KOSU " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                ,SUM(NVL(A.DKEI   ,0 ))  AS SIDO_DKEI " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                ,SUM(NVL(A.UKEI   ,0 ))  AS SIDO_UKEI " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                ,SUM(NVL(A.UKEIS   ,0 )) AS SIDO_UKEIS " & vbNewLine
        fncMakeSQL = fncMakeSQL & "               FROM  " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                IDOTZ A   " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                ,( " & vbNewLine
        fncMakeSQL = fncMakeSQL & vbTab & "                " & strSQLTan & vbNewLine
        fncMakeSQL = fncMakeSQL & vbTab & "                ) Z  " & vbNewLine
        fncMakeSQL = fncMakeSQL & "               WHERE  A.KAISYA =  " & gintIni会社.ToString & vbNewLine
        fncMakeSQL = fncMakeSQL & "                       AND A.DELDATE = 0   AND  A.TENPO  =  Z.TTENPO   " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                       AND A.S_DATE  >  Z.STDATE  " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                       AND A.MKUBN IN ( 0 , 2 )  " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                       AND A.S_DATE  <= " & intdate.ToString
        fncMakeSQL = fncMakeSQL & "                       AND A.TENPO  BETWEEN  " & intTenpo_S.ToString & " AND " & intTENPO_E.ToString & vbNewLine
        fncMakeSQL = fncMakeSQL & "               GROUP BY    A.TENPO  ,  A.BUMON  ,  A.JAN " & vbNewLine
        fncMakeSQL = fncMakeSQL & "              ) D ON (A.TENPO = D.TENPO AND A.JAN = D.JAN )" & vbNewLine
        '数量の取得
        fncMakeSQL = fncMakeSQL & "              LEFT JOIN" & vbNewLine
        fncMakeSQL = fncMakeSQL & "              (" & vbNewLine
        fncMakeSQL = fncMakeSQL & "              SELECT  " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                NVL(A.TENPO,  0 ) AS TENPO " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                ,  NVL(A.BUMON,  0 ) AS BUMON " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                ,  NVL(A.JAN,  0 ) AS JAN " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                ,SUM(NVL(A.KOSU   ,0 ))  AS SURI_KOSU " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                ,SUM(NVL(A.DKEI   ,0 ))  AS SURI_DKEI " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                ,SUM(NVL(A.UKEI   ,0 ))  AS SURI_UKEI " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                ,SUM(NVL(A.UKEIS   ,0 )) AS SURI_UKEIS " & vbNewLine
        fncMakeSQL = fncMakeSQL & "              FROM  " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                URTZM A   " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                ,( " & vbNewLine
        fncMakeSQL = fncMakeSQL & vbTab & "                " & strSQLTan & vbNewLine
        fncMakeSQL = fncMakeSQL & vbTab & "                ) Z  " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                WHERE  A.KAISYA =  " & gintIni会社.ToString & vbNewLine
        fncMakeSQL = fncMakeSQL & "                       AND A.DELDATE = 0   AND  A.TENPO  =  Z.TTENPO   " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                       AND A.S_DATE >  Z.STDATE  " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                       AND A.KUBN  IN ( 1 , 11 , 2 , 12 )  AND A.MKUBN IN ( 0 , 2 )   " & vbNewLine
        fncMakeSQL = fncMakeSQL & "                       AND  A.S_DATE  <= " & intdate.ToString
        fncMakeSQL = fncMakeSQL & "                       AND A.TENPO  BETWEEN  " & intTenpo_S.ToString & " AND " & intTENPO_E.ToString & vbNewLine
        fncMakeSQL = fncMakeSQL & "              GROUP BY   A.TENPO  ,  A.BUMON  ,  A.JAN " & vbNewLine
        fncMakeSQL = fncMakeSQL & "              ) E ON (A.TENPO = E.TENPO AND A.JAN = E.JAN )" & vbNewLine
        fncMakeSQL = fncMakeSQL & "        WHERE"
        fncMakeSQL = fncMakeSQL & "               A.KAISYA =" & gintIni会社.ToString & vbNewLine
        fncMakeSQL = fncMakeSQL & "               AND A.TENPO  BETWEEN  " & intTenpo_S.ToString & " AND " & intTENPO_E.ToString & vbNewLine
        fncMakeSQL = fncMakeSQL & "               AND A.STRDATE = " & intdate.ToString & vbNewLine
        fncMakeSQL = fncMakeSQL & "               AND A.CD  BETWEEN  " & intCd_S.ToString & " AND " & intCd_E.ToString & vbNewLine
        fncMakeSQL = fncMakeSQL & "     ) ZA" & vbNewLine
        ' SYOHN is matched on company, store and SY.CD compared with the JAN. A row without a
        ' match has a null SY.UKIN and is removed by the WHERE below.
        fncMakeSQL = fncMakeSQL & " LEFT JOIN SYOHN  SY ON (SY.KAISYA = " & gintIni会社.ToString & " AND SY.TENPO = ZA.TENPO AND SY.CD = ZA.JAN)" & vbNewLine
        fncMakeSQL = fncMakeSQL & " WHERE " & vbNewLine
        ' Keeps only items whose reserved price already equals the current price in SYOHN. A row
        ' with no SYOHN match fails this equality and is dropped.
        fncMakeSQL = fncMakeSQL & "       ZA.UKIN = SY.UKIN" & vbNewLine
        'その他名マスタの設定による出力パターンの制御
        If gdec格下 <> 0 And gdec格上 = 0 Then
            ' Exactly one filter is added. With only gdec格下 set, falling values are kept; with
            ' only gdec格上 set, rising values are kept; with both set, any change is kept. With
            ' both 0 no filter is added, but both callers stop before the fetch in that case.
            fncMakeSQL = fncMakeSQL & "  AND     TOTAL_UKEI > TOTAL_UKEI_NEW" & vbNewLine
        ElseIf gdec格下 = 0 And gdec格上 <> 0 Then
            fncMakeSQL = fncMakeSQL & "  AND     TOTAL_UKEI < TOTAL_UKEI_NEW" & vbNewLine
        ElseIf gdec格下 <> 0 And gdec格上 <> 0 Then
            fncMakeSQL = fncMakeSQL & "  AND     TOTAL_UKEI <> TOTAL_UKEI_NEW" & vbNewLine
        End If
        ' This ordering is what the slip grouping in Fnc差額データ実行処理 depends on. Changing it would
        ' split one store's lines into more slips.
        fncMakeSQL = fncMakeSQL & "ORDER BY TENPO , (TOTAL_UKEI_NEW - TOTAL_UKEI) , JAN"


    End Function

	''' <summary>
	''' Returns True both when rows were read and when none were. The caller tells these apart by
	''' the row count, and a False return means only that the query threw.
	''' </summary>
	Private Function FncSQL_Read_Exec(ByVal strSQL As String) As Boolean

		gdtbMain.Clear()                                
		' The reader load defines the columns, so the table built by subMainDataTable_Set is
		' replaced on every fetch.
		gdtbMain = New DataTable()     
		Dim cmdSQL As New OracleCommand()
		Dim drSQL As OracleDataReader

		Try
			With cmdSQL
				.CommandText = strSQL
				' The command runs on mcnnMate without a transaction, after the delete transaction
				' has been committed.
				.Connection = mcnnMate
			End With
			drSQL = cmdSQL.ExecuteReader()
			' With no rows, the table stays the new empty one without columns, so Rows.Count is 0
			' and the callers take the no-data branch.
			If drSQL.HasRows Then
				gdtbMain.Clear()                           
				' Load takes its columns from the reader, so column names follow the SELECT list,
				' including UKEI_SAGAKU and UKEIS_SAGAKU, which the slip writer reads by name.
				gdtbMain.Load(drSQL, LoadOption.PreserveChanges)
				FncSQL_Read_Exec = True
			Else
                FncSQL_Read_Exec = True

			End If
			drSQL.Close()

		Catch ex As System.Exception
			MsgBox(ex.Message)
			' After the message box, the failing SQL text goes to the error log together with the
			' program id.
			gobjCommDB.psbログ出力ERR_LOG(C_PGMID, strSQL, Nothing)
			FncSQL_Read_Exec = False
		End Try

	End Function

	Private Sub subデータ取得処理実行()

		With gFrmプリント範囲

			'データ取得処理(店舗,大分類,分類,部門,得意先,メーカー,商品,仕入先,担当者,クラス,委託,ﾚｼﾞ,年月,締日,日付,予約コード)
			gobjBaihn.mintKaisya = gintIni会社
			' Fnc売変適用取得 receives gdtbMain and the same store, date and code range fields that
			' fncMakeSQL uses.
			Call gobjBaihn.Fnc売変適用取得(gdtbMain, mintTenpo_S, mintTENPO_E, mintdate, mintCd_S, mintCd_E)


			With gobjCommDB
				If .FncGET_MSG(37, 37) = True Then  
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
				End If
			End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

			'プログレスバーの操作  
			.CntFP.mcntFPintPbar(0) = 2     
			.CntFP.mcntFPintPbar(1) = 1     
			.CntFP.cntsubFP_Disp(6)         

			'メッセージを消す
			.CntFP.mcntFPintPbar(1) = 0      
			.CntFP.cntsubFP_Disp(6)          
			.CntFP.mcntFPstrMsg = ""         
			.CntFP.cntsubFP_Disp(5)          


		End With

	End Sub

	''' <summary>
	''' One string per screen item, serialized as the definition file in Shift_JIS. Field names must
	''' stay unchanged for existing files to load.
	''' </summary>
	Structure XmlData

		''' <summary>
		''' Xml名称 holds the field-name header record. The converters never read it, so its text only
		''' describes the layout of the other records.
		''' </summary>
		Public Xml名称 As String

		Public Xmlタイトル As String
		Public Xml店舗 As String
		Public Xml年月 As String
		Public Xml日付 As String

		Public Xml大分類 As String
		Public Xml分類 As String
		Public Xml部門 As String
		Public Xml得意先 As String

		Public Xmlメーカー As String
		Public Xml商品 As String
		Public Xml仕入先 As String
		Public Xml担当者 As String
		Public Xmlクラス As String
		Public Xml委託 As String
		Public Xmlレポート As String

		Public Xmlレジ As String
		Public Xmlチェック1 As String
		Public Xmlチェック2 As String

		Public Xmlラジオ1 As String
		Public Xmlラジオ2 As String
		Public Xmlラジオ3 As String


		Public Xml帳票ヘッダーA As String
		Public Xml帳票ヘッダーB As String
		Public Xml帳票ヘッダーC As String
        Public Xml帳票ヘッダーD As String
        Public Xmlプリンター As String
    End Structure

End Class
