Imports System.Data.OracleClient

''' <summary>
''' The program's globals, the definition records the screen is built from, and Sub Main.
''' </summary>
Public Module modMT0556

    Public gobjCommDB As clsCommDB
    Public gobjSystm As clsSystm
    Public gobjSyohn As clsSyohn
    Public gobjSSyohn As clsSSyohn
    Public gobjBaihn As clsBaihn
    Public gobjSNAME As clsSNAME
    Public gobjIDOTZ As clsIDOTZ
    Public gobj日付管理 As cls日付管理

    Public gFrmプリント範囲 As Frmプリント範囲
    Public gFrmMs_Get As FrmMs_Get
    Public gFrm買掛売掛明細 As Frm買掛売掛明細

    ' A caller that already holds an open connection may set it before the form loads.
    Public mcnnMate As New OracleConnection
    Public mblnFrmChg_Cancel As Boolean
    Public gdtbMain As DataTable
    Public gblnAutoRun As Boolean
    Public gintDate As Integer

    Public gstrAPL_PATH As String
    Public gstrPGMID As String = "MT0556"
    Public gstrName As String
    Public gstrVER As String
    Public gHeaderTitle As String
    Public gstrPrinterNm As String
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer
    Public gdec格下 As Decimal
    Public gdec格上 As Decimal

    '初期設定ファイルの写し
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintIni複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer

    'ファンクションキーの色
    Public gcolB表示 As Color
    Public gcolF表示 As Color
    Public gcolB即印字 As Color
    Public gcolF即印字 As Color
    Public gcolBＰＤＦ As Color
    Public gcolFＰＤＦ As Color
    Public gcolBＣＳＶ As Color
    Public gcolFＣＳＶ As Color

    '画面項目定義（項目 0..15、チェック 1..2、ラジオ 1..3、帳票ヘッダー 1..4、パラメータ 1..5）
    Public gudt項目Data(15) As udt項目Data
    Public gudtチェックボックス項目Data(2) As udtボックス項目Data
    Public gudtラジオボックス項目Data(3) As udtボックス項目Data
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data
    Public gudtCommandData(5) As udtCommandData

    Public Structure udt項目Data
        Public mstrName As String
        Public mintFlag As Integer
        Public mintKey As Integer
        Public mintPosX As Integer
        Public mintPosY As Integer
        Public mintIndex As Integer
        Public mintTabStop As Integer
        Public mintHome As Integer
        Public mintOrder As Integer
        Public mintNoteFlag As Integer
        Public mstrNoteContents As String
        Public mintToTxtFlag As Integer
        Public mlngInitFrom As Long
        Public mlngInitTo As Long
        Public mintNnsMaxByte As Integer
        Public mintCopyFlag As Integer
        Public mstrMemo1 As String
        Public mstrMemo2 As String
    End Structure

    ''' <summary>A check box group or a radio button group: the box and up to six buttons.</summary>
    Public Structure udtボックス項目Data
        Public mintFlag As Integer
        Public mstrGbxNm As String
        Public mintLocationX As Integer
        Public mintLocationY As Integer
        Public mintSizeWidth As Integer
        Public mintSizeHeight As Integer
        Public mblnchkNm1Flag As Boolean
        Public mintchkNm1_X As Integer
        Public mintchkNm1_Y As Integer
        Public mstrchkNm1 As String
        Public mblnchkNm2Flag As Boolean
        Public mintchkNm2_X As Integer
        Public mintchkNm2_Y As Integer
        Public mstrchkNm2 As String
        Public mblnchkNm3Flag As Boolean
        Public mintchkNm3_X As Integer
        Public mintchkNm3_Y As Integer
        Public mstrchkNm3 As String
        Public mblnchkNm4Flag As Boolean
        Public mintchkNm4_X As Integer
        Public mintchkNm4_Y As Integer
        Public mstrchkNm4 As String
        Public mblnchkNm5Flag As Boolean
        Public mintchkNm5_X As Integer
        Public mintchkNm5_Y As Integer
        Public mstrchkNm5 As String
        Public mblnchkNm6Flag As Boolean
        Public mintchkNm6_X As Integer
        Public mintchkNm6_Y As Integer
        Public mstrchkNm6 As String
    End Structure

    Public Structure udt帳票ヘッダー項目Data
        Public mstrHeaderNm1 As String
        Public mstrHeaderNm2 As String
        Public mstrHeaderNm3 As String
        Public mstrHeaderNm4 As String
        Public mstrHeaderNm5 As String
        Public mstrHeaderNm6 As String
        Public mstrHeaderNm7 As String
        Public mstrHeaderNm8 As String
        Public mstrHeaderNm9 As String
        Public mstrHeaderNm10 As String
        Public mstrHeaderNm11 As String
        Public mstrHeaderNm12 As String
        Public mstrHeaderNm13 As String
        Public mstrHeaderNm14 As String
        Public mstrHeaderNm15 As String
        Public mstrHeaderNm16 As String
        Public mstrHeaderNm17 As String
        Public mstrHeaderNm18 As String
        Public mstrHeaderNm19 As String
        Public mstrHeaderNm20 As String
        Public mstrHeaderNm21 As String
        Public mstrHeaderNm22 As String
        Public mstrHeaderNm23 As String
        Public mstrHeaderNm24 As String
        Public mstrHeaderNm25 As String
        Public mstrHeaderNm26 As String
        Public mstrHeaderNm27 As String
        Public mstrHeaderNm28 As String
        Public mstrHeaderNm29 As String
        Public mstrHeaderNm30 As String
    End Structure

    Public Structure udtCommandData
        Public mstrCommand As String
    End Structure

    ''' <summary>
    ''' Runs the form. The command line (date mode, stores, code range) is read by the form itself.
    ''' </summary>
    Public Sub Main()
        Call subObject_Create()
        Dim frmMT0556 As New mFrmMT0556
        ' The program ends with its form: under Mono a close from inside the dialog's own loop
        ' (F1) would leave Application.Run waiting.
        AddHandler frmMT0556.FormClosed, Sub() Application.Exit()
        Application.Run(frmMT0556)
        ' Disposing the dialog lets go of the message boxes Mono leaves owned by it, which would
        ' otherwise fail when they are finalized at the end.
        gFrmプリント範囲.Dispose()
    End Sub

    ''' <summary>
    ''' Creates the shared objects. A calling program that runs the form itself (through its P
    ''' properties) calls this first.
    ''' </summary>
    Public Sub subObject_Create()
        gobjCommDB = New clsCommDB
        gobjSystm = New clsSystm
        gobjSyohn = New clsSyohn
        gobjSSyohn = New clsSSyohn
        gobjBaihn = New clsBaihn
        gobjSNAME = New clsSNAME
        gobjIDOTZ = New clsIDOTZ
        gobj日付管理 = New cls日付管理
        gdtbMain = New DataTable
        gFrmプリント範囲 = New Frmプリント範囲
        gFrmMs_Get = New FrmMs_Get
        gFrm買掛売掛明細 = New Frm買掛売掛明細

        gstrName = My.Application.Info.Title
        gstrVER = My.Application.Info.Version.ToString
    End Sub

End Module
