' Lists POS sales lines flagged BAIHENFLAG = 1, showing each line's master price and its
' registered price, as a report, a PDF or a CSV file. Load starts the common object, opens or
' adopts the database connection and copies the settings into globals. It then turns the
' screen-definition XML, or built-in defaults that it saves, into the global item, checkbox, radio
' and header tables. Shown hands those tables to the shared dialog gFrmプリント範囲, wires its events to
' handlers here and blocks in ShowDialog. Function keys reach gFrmプリント範囲_Out, which runs one
' parameterized query through mFrm集計中 into gDBTableM and passes the rows on. FormClosed writes the
' user and last CSV folder back and releases the shared objects.
Option Explicit On
Option Strict Off

Imports System.Data.OracleClient
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Text
Imports System.Drawing
Imports System.Xml.Serialization
Imports System.Windows.Forms
Partial Public Class mFrmMT0527

    ''' <summary>
    ''' Relative to Application.StartupPath; subXml_画面定義_Read prefixes it to build the absolute
    ''' path, while Shown passes this relative form to the dialog.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\MT0527_POS売変操作確認表.xml"          '画面定義データファイル（全定義）
    ''' <summary>
    ''' Holds one comma-joined definition string per screen element, filled by deserializing the XML
    ''' file or by subXML_NoFile and then split by subXml_to_項目Data.
    ''' </summary>
    Public mXml画面定義 As XmlData

    Private mstrXml画面定義_File As String          '画面定義データファイル（絶対パス指定）
    ''' <summary>
    ''' Reading and writing the definition file both use this encoding, so a file saved by
    ''' subXML_NoFile reads back with the same text.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' One serializer built for XmlData serves both the read in subXml_画面定義_Read and the write in
    ''' subXML_NoFile.
    ''' </summary>
    Private serializer As New XmlSerializer(GetType(XmlData))

    '起動パラメータ
    Private mintTag As Integer
    ''' <summary>
    ''' Raw command-line text from Command(), later split on commas into gudtCommandData slots 1 to
    ''' 5.
    ''' </summary>
    Private mstrCommand As String
    ''' <summary>
    ''' Last field index passed to gFrmプリント範囲_Got; a repeat of the same index returns early there.
    ''' </summary>
    Private mintBakGot_e As Integer

    Private mblnBumonFree_Get As Boolean
    Private mblnMakerFree_Get As Boolean
    Private mblnkisetFree_Get As Boolean

    'データベース接続用項目
    Private mblnDBOpen As Boolean

    ''' <summary>
    ''' Row count of the last query; gFrmプリント範囲_Out opens a report or writes a file only when it is
    ''' above zero.
    ''' </summary>
    Private mdecRec_Cnt As Decimal = 0
    Private mdecRec_Cnt_M As Decimal = 0
    Private mdecRec_Cnt_T As Decimal = 0

    Private mTxtBox As NnsTextBox.NnsTextBox

#Region "レイアウト定義"
    '通常登録項目用レイアウト
    Public Structure XmlData
        ''' <summary>
        ''' XmlSerializer maps each public field to an element of the same name, so an element
        ''' missing from the file leaves its field Nothing. Each value is a comma list whose element
        ''' 0 the converters ignore; Xml名称 names the columns of the ordinary item strings and is
        ''' itself never converted.
        ''' </summary>
        Public Xml名称 As String
        ''' <summary>
        ''' Converted into gudt項目Data(0); its Memo1 column (element 17) becomes the header title
        ''' used in the caption, the CSV title line and the output file names.
        ''' </summary>
        Public Xmlタイトル As String
        Public Xml店舗 As String
        Public Xml年月 As String
        Public Xml日付 As String
        Public Xml大分類 As String
        Public Xml分類 As String
        Public Xml部門 As String
        Public Xml仕入先 As String
        Public Xmlメーカー As String
        Public Xml商品 As String
        Public Xml得意先 As String
        Public Xml担当者 As String
        Public Xmlクラス As String
        Public Xml委託 As String
        Public Xmlレポート As String
        Public Xmlレジ As String
        Public Xml品番 As String
        Public Xmlカラー As String
        Public Xmlサイズ As String
        Public Xml季節 As String
        Public Xml年月日 As String
        Public Xml年月日２ As String
        Public Xml年月日３ As String
        Public Xml年月日４ As String
        Public Xml年月日５ As String
        Public Xml店舗１ As String
        Public Xmlテンダー As String

        ''' <summary>
        ''' Checkbox and radio strings use their own layout: flag, group caption, X, Y, width,
        ''' height, then eight groups of enabled flag, X, Y and caption.
        ''' </summary>
        Public Xmlチェック1 As String
        Public Xmlチェック2 As String
        Public Xmlラジオ1 As String
        Public Xmlラジオ2 As String
        Public Xmlラジオ3 As String
        ''' <summary>
        ''' Header lists: element 0 is a label the converter skips, elements 1 to 12 become the
        ''' header names; Xml帳票ヘッダーB supplies the CSV header row.
        ''' </summary>
        Public Xml帳票ヘッダーA As String
        Public Xml帳票ヘッダーB As String
        Public Xml帳票ヘッダーC As String
        Public Xml帳票ヘッダーD As String
        ''' <summary>
        ''' Printer name; when not blank it is shown in header slot 11, and it is copied to
        ''' gstrPrinterNm.
        ''' </summary>
        Public Xmlプリンター As String
    End Structure
#End Region

    ''' <summary>
    ''' Windows Forms runs its UI, including the modal dialogs this program opens, on a
    ''' single-threaded apartment thread.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        ' Runs the message loop on a new instance; Load and then Shown drive the rest of the
        ' program.
        Application.Run(New mFrmMT0527())
    End Sub

    '終了処理
    Private Sub mFrmMT0527_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Writes the current user back as five digits (42 becomes "00042") and the level as one
        ' digit, before psb共通終了 runs, so it runs with the updated settings.
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        ' This folder is updated by subＣＳＶ書出処理 after a successful CSV write.
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        gobjCommDB.psb共通終了()

        ' Closes the connection only when Load opened it; a connection that was already open is
        ' left open.
        If mblnDBOpen Then gobjCommDB.mcnnMate.Close()

        ' Load and Shown test gobjCommDB and gFrmプリント範囲 for Nothing to stop early, so clearing
        ' them here is what makes a close during the definition read end startup.
        gobjCommDB = Nothing
        gobjTenpo = Nothing
        gobjBumon = Nothing
        gobjTanto = Nothing
        gobjSystm = Nothing
        gobjSyohn = Nothing
        gobjSNAME = Nothing
        gFrmプリント範囲 = Nothing
    End Sub

    '初期処理
    Private Sub mFrmMT0527_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '共通クラスをインスタンス化する前に設定が必要な変数をセットする
        Dim intRtn As Integer

        ' Version text from the assembly, shown later in header slot 2.
        gstrVER = "Ver " & Me.ProductVersion

        ' Startup folder; the common class path and the screen-definition path both hang off it.
        gstrAPL_PATH = Application.StartupPath 'AplPath取得（BINまで）
        gobjCommDB.mstrPATH = gstrAPL_PATH

        '必須・・・共通クラス初期処理  pfc共通開始(業務Path)
        intRtn = gobjCommDB.pfc共通開始(Nothing)
        ' The result is held in an Integer and compared with False, so only a zero result ends the
        ' program; End stops the process at once without raising FormClosed.
        If intRtn = False Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        'データベースをオープンする  pfcDBOpen
        If mcnnMate.State = ConnectionState.Closed Then
            ' Closed-connection branch: the common class opens its own connection, this form
            ' adopts it and sets mblnDBOpen so FormClosed closes it; a failure ends the program.
            intRtn = gobjCommDB.pfcDBOpen()
            If Not intRtn Then
                'データベースをオープンする
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            End If

            '共通クラスを介してDBにアクセスする場合
            mcnnMate = gobjCommDB.mcnnMate
            mblnDBOpen = True
        Else
            ' Connection already open: it is handed to the common class and mblnDBOpen stays
            ' False, so closing this form leaves it open.
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False

        End If

        ' Every helper object and the dialog share the one connection and common object; these
        ' must be set before the system, name and product lookups below.
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate      '必須
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate      '必須
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate      '必須
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate      '必須
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjSNAME.mcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate

        gobjTenpo.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjSNAME.mobjcommDB = gobjCommDB
        gFrmプリント範囲.gobjCommDB = gobjCommDB

        'システム日付を共通クラスより取得
        gobjCommDB.pfcGetSysdate()
        ' Start date and time from the common class; both are overwritten from the local clock
        ' further down.
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        'ｏｒａｃｌｅユーザー情報取得

        gintIni会社 = CInt(gobjCommDB.Xml初期設定.Xml会社)
        ' CInt and CLng throw if a setting is blank or not numeric.
        gintIni店舗 = CInt(gobjCommDB.Xml初期設定.Xml店舗)
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = CInt(gobjCommDB.Xml初期設定.Xml端末)
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = CLng(gobjCommDB.Xml初期設定.Xml担当者)
        gintInt複数起動 = CInt(gobjCommDB.Xml初期設定.Xml複数起動)

        ' Connection text passed to mFrm集計中 when the query runs.
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル

        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        ' Value 1 makes CSV saves start in the last-used folder instead of the configured one.
        gintIniCSV_READ_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_READ_Last)

        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last)

        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        ' Fixed starting folder for the PDF save in subPDFFile_Out.
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH

        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG

        gintIni端末Level = CInt(gobjCommDB.Xml初期設定.Xml端末Level)
        gintIni担当Level = CInt(gobjCommDB.Xml初期設定.Xml担当Level)

        gintIniメンテMode = CInt(gobjCommDB.Xml初期設定.XmlメンテMode)
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = CInt(gobjCommDB.Xml初期設定.XmlSuperPassWord)

        gintIniPrintNo = CInt(gobjCommDB.Xml初期設定.XmlPrintNo)
        gintIni検索 = CInt(gobjCommDB.Xml初期設定.Xml検索)
        ' The value 99999 lets the dialog's first focus go to the store field when that field is
        ' enabled (see gFrmプリント範囲_Disp_New_Go).
        gintIni処理店舗 = CInt(gobjCommDB.Xml初期設定.Xml処理店舗)
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = CInt(gobjCommDB.Xml初期設定.Xml週開始曜日)
        gintIni下代表示 = CInt(gobjCommDB.Xml初期設定.Xml下代表示)
        gintIniTotalPage = CInt(gobjCommDB.Xml初期設定.XmlTotalPage)

        '起動パラメータセット
        mstrCommand = Command()

        '画面定義データを取得する
        Call subXml_画面定義_Read()
        ' Message 90 closed the form, and FormClosed released the common objects.
        If gobjCommDB Is Nothing Then Exit Sub

        'システム情報取得
        gobjSystm.subシステム_Clear_All()

        ' The company key goes into slot 0 before the fetch, which fills the rest of slot 0.
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()

        ' Fiscal start and closing day also feed gobj日付管理 below.
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME

        With gobjSystm
            ' Both address parts are trimmed and joined with no separator.
            gstrSysADDR = .mudtSYSTM(0).mstrADDR1.Trim() + .mudtSYSTM(0).mstrADDR2.Trim()
            gstrSysNM = .mudtSYSTM(0).mstrNM
            gstrSysTel = .mudtSYSTM(0).mstrTEL
        End With

        '固定シェルフロックのある店舗取得
        gintSyohnTenpoLock = 0
        ' Looks up one name-table row keyed by company and the main and sub codes shown; only on
        ' success does its VALUE1 replace the default of 0, which is then handed to gobjSyohn.
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40
            intRtn = .fncその他名_get()
            If intRtn Then
                gintSyohnTenpoLock = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
            End If
        End With

        gobjSyohn.mintSyohnTenpoLock = gintSyohnTenpoLock

        gobj日付管理.mint週開始 = gintIni週開始曜日
        gobj日付管理.mint期首 = gint期首
        gobj日付管理.mint締日 = gint締日

        ' Replaces the start date and time taken from the common class with the local clock, as
        ' yyyyMMdd and HHmmss integers.
        gintSTART_Date = CInt(Format(Now, "yyyyMMdd"))
        gintSTART_Time = CInt(Format(Now, "HHmmss"))

        '商品マスタの退避DB
        gdtbSyohn_H.Clear()

        '得意先マスタの退避DB
        gdtbKyaku_H.Clear()

    End Sub


    '処理選択画面表示
    Private Sub FrmMT0527_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim intI As Integer

        ' Mono raises Shown even after a Close in Load (message 90).
        If gFrmプリント範囲 Is Nothing Then Exit Sub

        ' Everything below prepares the shared dialog before ShowDialog; the dialog raises these
        ' events and the handlers in this form answer them.
        With gFrmプリント範囲
            '処理選択画面のイベントマッピング
            AddHandler .Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo
            AddHandler .Frmプリント範囲_Disp_New_Go, AddressOf gFrmプリント範囲_Disp_New_Go
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_Lost, AddressOf gFrmプリント範囲_Lost
            AddHandler .Frmプリント範囲_Got, AddressOf gFrmプリント範囲_Got
            AddHandler .Frmプリント範囲_Txtchg, AddressOf gFrmプリント範囲_TxtChg

            AddHandler .Frmプリント範囲_Rbn1Chg, AddressOf gFrmプリント範囲_Rbn1Chg
            AddHandler .Frmプリント範囲_Rbn2Chg, AddressOf gFrmプリント範囲_Rbn2Chg
            AddHandler .Frmプリント範囲_Rbn3Chg, AddressOf gFrmプリント範囲_Rbn3Chg

            AddHandler .Frmプリント範囲_Chk1Chg, AddressOf gFrmプリント範囲_Chk1Chg
            AddHandler .Frmプリント範囲_Chk2chg, AddressOf gFrmプリント範囲_Chk2Chg

            ' The dialog receives the relative definition path, not the absolute one.
            .mstr画面定義_File = mstr画面定義_File      '画面定義データファイル（全定義）

            ' Each ReDim is replaced at once by the assignment after it, so the dialog ends up
            ' holding the same array objects as the globals and changes on either side are seen by
            ' both.
            ReDim .gudtCommandData(gudtCommandData.Length)
            .gudtCommandData = gudtCommandData

            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data

            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data

            ReDim .gudt項目Data(gudt項目Data.Length)
            .gudt項目Data = gudt項目Data

            ' Title from the title entry's Memo1 with trailing blanks removed; with the default
            ' definition it becomes ＰＯＳ売変操作確認表.
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd
            ' The window caption is the program id followed by the title with half-width and
            ' full-width spaces removed.
            .Text = gstrPGMID & Replace(Replace(gHeaderTitle, "　", ""), " ", "")

            'ヘッダーの表示
            .CntHP.mcntHP_Init()                                                '機能表示の初期化
            ' Header slots: 0 title, 1 name, 2 version, 3 to 8 label and value pairs for store,
            ' terminal and user; "####0" prints 7 as "7".
            .CntHP.mcntHP_NAME(0) = gHeaderTitle                                'モジュールの名前を表示
            .CntHP.mcntHP_NAME(1) = gstrName
            .CntHP.mcntHP_NAME(2) = gstrVER                              'バージョンを表示
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")

            If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If

            .CntHP.mcntHP_Disp()

            ' FP arrays are indexed by key position; entries 1 to 12 carry the F1 to F12 captions,
            ' and entries 13 and 17 are labelled "F1 " and "F5 " with a trailing space.
            .CntFP.mcntFP_Init()                                                '↓↓機能表示（上段）のセット↓↓

            ' Sets the enabled flag and caption per key; both FUNC(0) and FUNC(1) are set True.
            .CntFP.mcntFPintF_FUNC(0) = True : .CntFP.mcntFPintF_FUNC(1) = True '終了
            .CntFP.mcntFPstrL_NAME(1) = "F1" : .CntFP.mcntFPstrB_NAME(1) = "終了"
            .CntFP.mcntFPcolBColor(1) = Color.LightCoral : .CntFP.mcntFPcolFColor(1) = Color.Black

            '↑↑機能表示（上段）のセット実行↑↑
            .CntFP.mcntFPintF_FUNC(3) = False : .CntFP.mcntFPstrL_NAME(3) = "F3" : .CntFP.mcntFPstrB_NAME(3) = "中止"
            .CntFP.mcntFPcolBColor(3) = Color.LightPink : .CntFP.mcntFPcolFColor(3) = Color.Red

            '表示-印刷
            .CntFP.mcntFPintF_FUNC(5) = True : .CntFP.mcntFPstrL_NAME(5) = "F5" : .CntFP.mcntFPstrB_NAME(5) = "表示"
            .CntFP.mcntFPcolBColor(5) = gcolB表示 : .CntFP.mcntFPcolFColor(5) = gcolF表示

            '即印字
            .CntFP.mcntFPintF_FUNC(6) = True : .CntFP.mcntFPstrL_NAME(6) = "F6" : .CntFP.mcntFPstrB_NAME(6) = "即印字"
            .CntFP.mcntFPcolBColor(6) = gcolB即印字 : .CntFP.mcntFPcolFColor(6) = gcolF即印字

            'ＰＤＦ
            .CntFP.mcntFPintF_FUNC(7) = True : .CntFP.mcntFPstrL_NAME(7) = "F7" : .CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ : .CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ

            'ＣＳＶ
            .CntFP.mcntFPintF_FUNC(8) = True : .CntFP.mcntFPstrL_NAME(8) = "F8" : .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ : .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ

            '再分析
            .CntFP.mcntFPintF_FUNC(9) = False : .CntFP.mcntFPstrL_NAME(9) = "F9" : .CntFP.mcntFPstrB_NAME(9) = "再分析"
            .CntFP.mcntFPcolBColor(9) = gcolBＣＳＶ : .CntFP.mcntFPcolFColor(9) = gcolFＣＳＶ

            '実行・・・
            .CntFP.mcntFPintF_FUNC(12) = False : .CntFP.mcntFPstrL_NAME(12) = "F12" : .CntFP.mcntFPstrB_NAME(12) = "実行"
            .CntFP.mcntFPcolBColor(12) = Color.White : .CntFP.mcntFPcolFColor(12) = Color.Black

            '担当者　・・・
            .CntFP.mcntFPintF_FUNC(13) = False : .CntFP.mcntFPstrL_NAME(13) = "F1 " : .CntFP.mcntFPstrB_NAME(13) = "担当者"
            .CntFP.mcntFPcolBColor(13) = Color.LightGray : .CntFP.mcntFPcolFColor(13) = Color.Black

            '設定　・・・
            .CntFP.mcntFPintF_FUNC(17) = False : .CntFP.mcntFPstrL_NAME(17) = "F5 " : .CntFP.mcntFPstrB_NAME(17) = "設定"
            .CntFP.mcntFPcolBColor(17) = Color.LightGray : .CntFP.mcntFPcolFColor(17) = Color.Black

            '使用するファンクションをセット・・・各処理呼出し毎にコーディングすること
            For intI = 1 To 24
                ' Copies each of the 24 enabled flags into the dialog's Fkey array; the explicit
                ' Fkey assignments after the redraw override these.
                .Fkey(intI) = .CntFP.mcntFPintF_FUNC(intI)
            Next intI

            .CntFP.cntsubFP_Disp(1)

            ' Clears the cancel flag that gFrmプリント範囲_Lost checks before its per-field work.
            .mblnChk_Cancel = False

            ' Redraws the user as five digits, replacing the "####0" form set above.
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()

            ' These flags decide which keys can reach gFrmプリント範囲_Out; C_F実行 stays off.
            .Fkey(C_F終了) = True
            .Fkey(C_F中止) = True
            .Fkey(C_F印刷) = True

            .Fkey(C_F即印刷) = True
            .Fkey(C_FＰＤＦ) = True
            .Fkey(C_FＣＳＶ) = True
            .Fkey(C_F実行) = False

            .Fkey(C_F担当) = True
            .Fkey(C_F設定) = True

            .subFkey_Function()
            ' Must follow subXml_to_項目Data, which filled gudtCommandData from the command line
            ' during Load.
            Call subCommand_処理()

            ' Marks the first option of radio group 1 as checked in the shared data before the
            ' dialog is shown.
            gFrmプリント範囲.gudtラジオボックス項目Data(C_ラジオ1).mblnchkNm1_Chk = True

            .gblnSNAME_Home_get = True
            Call subGetSnameNM()

            ' Blocks until the dialog closes, normally through F1 in gFrmプリント範囲_Out, which also
            ' closes this form.
            .ShowDialog()

            ' Mono closes no disabled form.
            Me.Enabled = True
            ' Closing the host after the dialog returns raises FormClosed, which saves settings
            ' and releases the shared objects.
            Me.Close()

        End With

    End Sub

    ''' <summary>
    ''' Sets gint処理タイプ from the first command-line value: an empty value gives 0, otherwise Val, so
    ''' "3" gives 3 and "A" gives 0.
    ''' </summary>
    Private Sub subCommand_処理()

        '起動パラメータセット
        If gudtCommandData(1).mstrConnand = "" Then
            gint処理タイプ = 0
        Else
            gint処理タイプ = Val(gudtCommandData(1).mstrConnand)
        End If

    End Sub

    ''' <summary>
    ''' Designer-required constructor; all runtime setup waits for Load.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Builds the absolute path, then either deserializes and converts the file or writes and
    ''' converts the built-in defaults; a read or conversion failure shows message 90 and closes the
    ''' form.
    ''' </summary>
    Private Sub subXml_画面定義_Read()

        ' The result has the form <startup folder>\INI\MT0527_POS売変操作確認表.xml.
        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File

        'ファイル存在チェック
        Dim obj As System.IO.StreamReader

        If System.IO.File.Exists(mstrXml画面定義_File) Then

            obj = New StreamReader(mstrXml画面定義_File, Shift_JIS)

            Try

                ' Fields whose elements are missing from the file stay Nothing.
                mXml画面定義 = CType(serializer.Deserialize(obj), XmlData)

                obj.Close()

                ' The conversion runs inside the Try, so a definition string with too few fields
                ' or a non-numeric number column also lands in the Catch below.
                Call subXml_to_項目Data()

            Catch ex As Exception

                If gobjCommDB.FncGET_MSG(90, 90) Then
                    MsgBox(gobjCommDB.mstrMsg_1)
                End If

                ' The reader may already be closed when the failure came from the conversion;
                ' closing it again does no harm.
                obj.Close()
                ' Mono closes no disabled form, and this host form is disabled.
                Me.Enabled = True
                Me.Close()

            End Try

        Else

            ' With no file, the defaults are built and written to that same path, so the next
            ' start reads them from the file.
            Call subXML_NoFile()

            Call subXml_to_項目Data()

        End If

    End Sub

    'ファイル無い時用
    Private Sub subXML_NoFile()


        ' Column names for the item strings: 19 elements including the leading Dummy, plus an
        ' empty one from the trailing comma.
        mXml画面定義.Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        ' The title entry: Memo1 (element 17) holds the title text and Home (element 8) is 0999.
        mXml画面定義.Xmlタイトル = "Dummy,           ,0001,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,ＰＯＳ売変操作確認表                                        ,                  ,"
        ' Worked through sub各項目定義変換処理: Flag 0001 becomes 1, so ToTxtFlag 000000001 becomes 1;
        ' InitFrom is 0, InitTo 99999 and NnsMaxByte 5.
        mXml画面定義.Xml店舗 = "Dummy,店舗*:         ,0001,003,0220,0110,0001,0001,0003,00000,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = "Dummy,基準年月*:     ,0000,000,0220,0160,0000,0000,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        mXml画面定義.Xml日付 = "Dummy,処理日*:       ,0001,001,0220,0160,0002,0001,0900,00000,0002,日付                  ,000000001,0000000000000,0000088888888,0000000010,00000001,範囲日付を設定してください。                                   ,                  ,"
        mXml画面定義.Xml大分類 = "Dummy,大分類*:     ,0000,004,0220,0215,0000,0000,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = "Dummy,分類*:         ,0000,005,0220,0200,0000,0000,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml部門 = "Dummy,部門*:      　 ,0000,006,0220,0250,0000,0000,0005,00000,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml仕入先 = "Dummy,仕入先*:     ,0000,007,0220,0210,0000,0000,0008,00000,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        mXml画面定義.Xmlメーカー = "Dummy,メーカー*: ,0000,008,0220,0350,0000,0000,0009,00000,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        mXml画面定義.Xml商品 = "Dummy,商品*:         ,0000,010,0220,0415,0000,0000,0101,00000,0000,商品　　              ,000000001,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        mXml画面定義.Xml得意先 = "Dummy,顧客*:       ,0000,012,0220,0210,0003,0001,0022,00000,0000,得意先　              ,000000001,0000000000000,9999999999999,0000000013,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = "Dummy,担当者*:   　,0000,011,0220,0460,0008,0001,0014,00000,0000,担当者　　            ,000000001,0000000000000,9999999999999,0000000013,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = "Dummy,クラス*:   　,0000,009,0220,0498,0000,0000,0023,00000,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        ' Flag is 0000 here, so the converter stores ToTxtFlag as 0 whatever element 12 holds; the
        ' range runs 1 to 2.
        mXml画面定義.Xml委託 = "Dummy,取引区分 :     ,0000,019,0220,0260,0004,0001,0999,00000,0001,1:売上 2:返品　　　　 ,000000001,0000000000001,0000000000002,0000000001,00000000,売上区分を設定してください　１or２　             　　　,                  ,"
        mXml画面定義.Xmlレポート = "Dummy,伝票番号 : ,0000,015,0220,0360,0006,0001,0999,00000,0000,伝票番号              ,000000001,000000000000 ,0000009999999,0000000008,00000000,対象伝票番号を設定してください。　０－９９９９９９９９  　　       ,                  ,"
        mXml画面定義.Xmlレジ = "Dummy,レジ番号 :     ,0000,020,0220,0310,0005,0001,0999,00000,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"
        ' The range here is text (blanks up to z's), which the converter keeps as strings only for
        ' C_品番; numeric conversion would throw on it.
        mXml画面定義.Xml品番 = "Dummy,品番*: 　　　　,0000,021,0220,0436,0000,0000,0030,00000,0000,品番番号　            ,000000001,           ,zzzzzzzzzzzzzzz,0000000015,00000001,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"
        mXml画面定義.Xmlカラー = "Dummy,会社*:   　　,0000,021,0220,0220,0000,0000,1391,00000,0000,会社　　　            ,000000001,0000000000000,0000000009999,0000000003,00000001,会社番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xmlサイズ = "Dummy,船名*:   　　,0000,021,0220,0270,0000,0000,1392,00000,0000,船名　                ,000000001,0000000000000,0000000009999,0000000003,00000001,船名番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xml季節 = "Dummy,部署*:     　　,0000,021,0220,0320,0000,0000,1393,00000,0000,部署　　              ,000000001,0000000000000,0000000009999,0000000001,00000001,部署番号を設定してください。　　　　　　　　　　　　   ,                  ,"
        mXml画面定義.Xml年月日 = "Dummy,  伝票日付*: ,0000,001,0220,0410,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000010,00000000,伝票日付を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日２ = "Dummy,売上期間*: ,0000,001,0220,0265,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,売上対象期間を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日３ = "Dummy,年月日３*: ,0000,001,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日４ = "Dummy,年月日４*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日５ = "Dummy,年月日５*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml店舗１ = "Dummy,移動先店舗*: ,0000,003,0220,0210,0000,0000,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,移動先店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xmlテンダー = "Dummy,テンダー*: ,0000,003,0220,0410,0007,0001,1307,00001,0000,テンダー              ,000000001,0000000000001,0000000000010,0000000003,00000000,テンダーを設定してください。　０－９９９                   ,                  ,"
        ' Flag 0, caption, location 220,500, size 590 by 62, then eight groups of flag, X, Y and
        ' caption; with the trailing comma Split yields 40 elements, and the converter reads up to
        ' index 38.
        mXml画面定義.Xmlチェック1 = "Dummy,0,区分選択  　,220,500,590,062,1,100,024,取置中　,1,250,024,引渡済み,1,400,024,取消済み,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6            ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlチェック2 = "Dummy,0,０を印字する,220,500,590,062,1,152,024,数量０を印字する,0,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"
        ' Replaced at the end of this method, so this value never reaches the file.
        mXml画面定義.Xmlラジオ1 = "　Dummy,0,縦軸項目　　,820,100,180,250,1,040,030,売上数  ,1,040,055,売上額  ,1,040,080,仕入数  ,1,040,105,仕入額  ,1,040,130,在庫数　,1,040,155,在庫額　        ,1,040,180,粗利益率,1,040,205,粗利益額,"
        ' The leading full-width space changes only element 0, which the converter ignores.
        mXml画面定義.Xmlラジオ2 = "　Dummy,0,期間指定    ,010,100,200,300,1,040,040,日 次   ,1,040,080,週      ,1,040,120,月　次  ,1,040,160,４半期  ,1,040,200,年　次  ,1,040,240,期間指定        ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlラジオ3 = "　Dummy,0,横軸項目    ,820,360,180,250,1,040,030,売上数  ,1,040,055,売上額  ,1,040,080,仕入数  ,1,040,105,仕入額  ,1,040,130,在庫数　,1,040,155,在庫額　        ,1,040,180,粗利益率,1,040,205,粗利益額,"

        ' The report header label in element 0 is dropped; the twelve names after it are kept.
        mXml画面定義.Xml帳票ヘッダーA = "帳表 ,店舗,日付,Reg,伝票番号,担当者ｺｰﾄﾞ,担当者,JAN,商品名,マスタ売価,POS登録売価,,,,,,,,"
        ' CSV header names: 1 集計単位, 2 店舗ｺｰﾄﾞ, 3 店舗, 4 日付, then 5 Reg through 12 POS登録売価;
        ' fncCSV_Write_All reorders 1 to 4 by grouping and writes 5 to 12 as listed.
        mXml画面定義.Xml帳票ヘッダーB = "CSV  ,集計単位,店舗ｺｰﾄﾞ,店舗,日付,Reg,伝票番号,担当者ｺｰﾄﾞ,担当者,JAN,商品名,マスタ売価,POS登録売価,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"

        ' An empty printer name leaves header slot 11 unset in Shown.
        mXml画面定義.Xmlプリンター = ""

        ' Final radio group 1: caption 集計単位, options 店舗別 and 日付別 enabled and the other six
        ' disabled; option captions 1 and 2 are written into the first CSV column.
        mXml画面定義.Xmlラジオ1 = "Dummy,1,集計単位　　,820,100,180,250,1,040,030,店舗別  ,1,040,055,日付別  ,0,040,080,仕入数  ,0,040,105,仕入額  ,0,040,130,在庫数　,0,040,155,在庫額　        ,0,040,180,粗利益率,0,040,205,粗利益額,"

        Dim obj As StreamWriter

        ' False overwrites any existing file; Shift_JIS matches the reader.
        obj = New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)

        serializer.Serialize(obj, mXml画面定義)

        obj.Close()

    End Sub

    ''' <summary>
    ''' Splits each definition string on commas and converts it into its slot of the global tables,
    ''' then copies the printer name and splits the command line; the slot constants decide where
    ''' each entry lands.
    ''' </summary>
    Private Sub subXml_to_項目Data()
        Dim aryXml_data() As String

        ' The title conversion just below reads Home from element 8 and writes over this value.
        gudt項目Data(0).mintHome = 14

        ' Each item string must split into at least 19 elements, or sub各項目定義変換処理 throws an index
        ' error, which on the file path ends in message 90.
        aryXml_data = Split(mXml画面定義.Xmlタイトル, ",")
        Call sub各項目定義変換処理(aryXml_data, 0)

        aryXml_data = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(aryXml_data, C_店舗)

        aryXml_data = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(aryXml_data, C_年月)

        aryXml_data = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(aryXml_data, C_日付)

        aryXml_data = Split(mXml画面定義.Xml大分類, ",")
        Call sub各項目定義変換処理(aryXml_data, C_大分)

        aryXml_data = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(aryXml_data, C_分類)

        aryXml_data = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(aryXml_data, C_部門)

        aryXml_data = Split(mXml画面定義.Xml仕入先, ",")
        Call sub各項目定義変換処理(aryXml_data, C_仕入先)

        aryXml_data = Split(mXml画面定義.Xmlメーカー, ",")
        Call sub各項目定義変換処理(aryXml_data, C_メーカー)

        aryXml_data = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(aryXml_data, C_商品)

        aryXml_data = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(aryXml_data, C_得意先)

        aryXml_data = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(aryXml_data, C_担当者)

        aryXml_data = Split(mXml画面定義.Xmlクラス, ",")
        Call sub各項目定義変換処理(aryXml_data, C_クラス)

        aryXml_data = Split(mXml画面定義.Xml委託, ",")
        Call sub各項目定義変換処理(aryXml_data, C_委託)

        aryXml_data = Split(mXml画面定義.Xmlレポート, ",")
        Call sub各項目定義変換処理(aryXml_data, C_レポート)

        aryXml_data = Split(mXml画面定義.Xmlレジ, ",")
        Call sub各項目定義変換処理(aryXml_data, C_レジ)

        aryXml_data = Split(mXml画面定義.Xml品番, ",")
        Call sub各項目定義変換処理(aryXml_data, C_品番)

        aryXml_data = Split(mXml画面定義.Xmlカラー, ",")
        Call sub各項目定義変換処理(aryXml_data, C_カラー)

        aryXml_data = Split(mXml画面定義.Xmlサイズ, ",")
        Call sub各項目定義変換処理(aryXml_data, C_サイズ)

        aryXml_data = Split(mXml画面定義.Xml季節, ",")
        Call sub各項目定義変換処理(aryXml_data, C_季節)

        aryXml_data = Split(mXml画面定義.Xml年月日, ",")
        Call sub各項目定義変換処理(aryXml_data, C_年月日)

        aryXml_data = Split(mXml画面定義.Xml年月日２, ",")
        Call sub各項目定義変換処理(aryXml_data, C_年月日２)

        aryXml_data = Split(mXml画面定義.Xml年月日３, ",")
        Call sub各項目定義変換処理(aryXml_data, C_年月日３)

        aryXml_data = Split(mXml画面定義.Xml年月日４, ",")
        Call sub各項目定義変換処理(aryXml_data, C_年月日４)

        ' In VB a string equals Nothing when it is Nothing or empty, so a missing or blank element
        ' skips its slot.
        If mXml画面定義.Xml年月日５ = Nothing Then
        Else
            aryXml_data = Split(mXml画面定義.Xml年月日５, ",")
            Call sub各項目定義変換処理(aryXml_data, C_年月日５)
        End If

        If mXml画面定義.Xml店舗１ = Nothing Then
        Else
            aryXml_data = Split(mXml画面定義.Xml店舗１, ",")
            Call sub各項目定義変換処理(aryXml_data, C_店舗１)
        End If

        If mXml画面定義.Xmlテンダー = Nothing Then
        Else
            aryXml_data = Split(mXml画面定義.Xmlテンダー, ",")
            Call sub各項目定義変換処理(aryXml_data, C_テンダー)
        End If

        'チェックボックス定義
        '-------------------------------------------------------------------
        aryXml_data = Split(mXml画面定義.Xmlチェック1, ",")
        ' Checkbox and radio strings need at least 39 elements, since the converter reads index
        ' 38.
        Call subチェックボックス定義変換処理(aryXml_data, C_チェック1)

        aryXml_data = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(aryXml_data, C_チェック2)

        'ラジオボタン定義
        '-------------------------------------------------------------------
        aryXml_data = Split(mXml画面定義.Xmlラジオ1, ",")
        Call subラジオボックス定義変換処理(aryXml_data, C_ラジオ1)

        aryXml_data = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(aryXml_data, C_ラジオ2)

        aryXml_data = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(aryXml_data, C_ラジオ3)

        'CSVデータ書き込み時のヘッダー名称
        '-------------------------------------------------------------------
        aryXml_data = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        ' Header strings need at least 13 elements, since the converter reads index 12.
        Call sub帳票ヘッダー項目定義変換処理(aryXml_data, C_ヘッダー1)

        aryXml_data = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(aryXml_data, C_ヘッダー2)

        aryXml_data = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(aryXml_data, C_ヘッダー3)

        aryXml_data = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(aryXml_data, C_ヘッダー4)

        ' Nothing when the file lacks the printer element.
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        ' mstrCommand was set from Command() in Load before the definition read; an empty command
        ' line splits into one empty element.
        aryXml_data = Split(mstrCommand, ",")
        subＣｏｍｍａｎｄ項目定義変換処理(aryXml_data)


    End Sub

    ''' <summary>
    ''' Fills one checkbox group from a split string; with Option Strict Off each text element
    ''' converts implicitly to its field's type, so "024" becomes 24.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtチェックボックス項目Data(intI)
            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)

            .mintLocationX = strData(3)
            .mintLocationY = strData(4)

            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)

            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = strData(10).Trim

            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14).Trim

            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18).Trim

            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22).Trim

            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26).Trim

            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30).Trim

            .mblnchkNm7Flag = strData(31)
            .mintchkNm7_X = strData(32)
            .mintchkNm7_Y = strData(33)
            .mstrchkNm7 = strData(34).Trim

            .mblnchkNm8Flag = strData(35)
            .mintchkNm8_X = strData(36)
            .mintchkNm8_Y = strData(37)
            .mstrchkNm8 = strData(38).Trim

        End With

    End Sub

    ''' <summary>
    ''' Same layout and conversions as the checkbox converter, written into the radio table.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtラジオボックス項目Data(intI)
            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)

            .mintLocationX = strData(3)
            .mintLocationY = strData(4)

            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)

            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = strData(10).Trim

            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14).Trim

            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18).Trim

            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22).Trim

            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26).Trim

            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30).Trim

            .mblnchkNm7Flag = strData(31)
            .mintchkNm7_X = strData(32)
            .mintchkNm7_Y = strData(33)
            .mstrchkNm7 = strData(34).Trim

            .mblnchkNm8Flag = strData(35)
            .mintchkNm8_X = strData(36)
            .mintchkNm8_Y = strData(37)
            .mstrchkNm8 = strData(38).Trim

        End With

    End Sub

    ''' <summary>
    ''' Maps elements 1 to 18 of an item string onto one slot of the item table in the column order
    ''' named by Xml名称.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt項目Data(intI)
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

            ' ToTxtFlag is read only for items whose Flag is 1; the store entry (Flag 1, element
            ' 12 "000000001") gets 1, 取引区分 (Flag 0) gets 0.
            If gudt項目Data(intI).mintFlag = 1 Then
                .mintToTxtFlag = strData(12)
            Else
                .mintToTxtFlag = 0
            End If

            ' Only C_品番 keeps the range as strings, with InitTo trimmed; every other slot converts
            ' elements 13 and 14 to numbers, so "0000000099999" becomes 99999.
            If intI = C_品番 Then
                .mstrInitFrom = strData(13)
                .mstrInitTo = strData(14).Trim
            Else
                .mlngInitFrom = strData(13)
                .mlngInitTo = strData(14)
            End If

            .mintNnsMaxByte = strData(15)
            .mintCopyFlag = strData(16)
            .mstrMemo1 = strData(17)
            .mstrMemo2 = strData(18)

        End With

    End Sub

    ''' <summary>
    ''' Copies up to five comma-separated command values into slots 1 to 5 of gudtCommandData; slot
    ''' 0 is never written and values past the fifth are dropped, so "2,X" fills slots 1 and 2 and
    ''' leaves 3 to 5 as they were.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        Dim intI As Integer

        For intI = 0 To strData.GetUpperBound(0)
            Select Case intI
                Case 0
                    gudtCommandData(1).mstrConnand = strData(0)
                Case 1
                    gudtCommandData(2).mstrConnand = strData(1)
                Case 2
                    gudtCommandData(3).mstrConnand = strData(2)
                Case 3
                    gudtCommandData(4).mstrConnand = strData(3)
                Case 4
                    gudtCommandData(5).mstrConnand = strData(4)
                Case Else
                    '非機能
            End Select
        Next intI

    End Sub

    ''' <summary>
    ''' Takes names 1 to 12; element 0 and anything past index 12 are ignored.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt帳票ヘッダー項目Data(intI)
            .mstrHeaderNm1 = strData(1)
            .mstrHeaderNm2 = strData(2)
            .mstrHeaderNm3 = strData(3)
            .mstrHeaderNm4 = strData(4)
            .mstrHeaderNm5 = strData(5)
            .mstrHeaderNm6 = strData(6)
            .mstrHeaderNm7 = strData(7) : .mstrHeaderNm8 = strData(8)
            .mstrHeaderNm9 = strData(9)

            .mstrHeaderNm10 = strData(10)
            .mstrHeaderNm11 = strData(11)
            .mstrHeaderNm12 = strData(12)

        End With

    End Sub

    ''' <summary>
    ''' When the dialog is shown, both date boxes start at today in yyyy/MM/dd form, the title is
    ''' redrawn and focus goes to the store From box.
    ''' </summary>
    Public Sub gFrmプリント範囲_ShownGo()

        With gFrmプリント範囲
            'タイトル
            .txt日付From.Text = Format(Now, "yyyy/MM/dd")
            .txt日付To.Text = Format(Now, "yyyy/MM/dd")

            .CntHP.mcntHP_NAME(0) = gHeaderTitle             'モジュールの名前を表示
            .CntHP.mcntHP_Disp()

            .txt店舗From.Focus()
        End With

    End Sub

    ''' <summary>
    ''' Focuses store From when gintIni処理店舗 is 99999 and the store item's Flag is 1, otherwise date
    ''' From; SelectAll lets typing replace the old value.
    ''' </summary>
    Public Sub gFrmプリント範囲_Disp_New_Go()
        With gFrmプリント範囲
            If gintIni処理店舗 = 99999 Then
                If .gudt項目Data(C_店舗).mintFlag = 1 Then
                    .txt店舗From.Focus()
                    .txt店舗From.SelectAll()
                Else
                    .txt日付From.Focus()
                    .txt日付From.SelectAll()
                End If

            Else
                .txt日付From.Focus()
                .txt日付From.SelectAll()
            End If
        End With
    End Sub

    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)

        With gFrmプリント範囲
            Select Case e
                Case 1
                    '項目名
                Case 2
            End Select

        End With

    End Sub


    '条件入力のフォーカスが外れたら
    Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)

        ' The dialog can still raise this after FormClosed has cleared the global.
        If gFrmプリント範囲 Is Nothing Then Exit Sub        '20220208

        With gFrmプリント範囲
            ' A cancel flag set on the dialog suppresses the per-field work for one focus loss;
            ' the flag is cleared afterwards either way.
            If .mblnChk_Cancel = False Then '20220630
                Select Case e
                    Case 1
                        '担当者
                    Case 2
                End Select
            End If
            .mblnChk_Cancel = False
        End With


    End Sub

    ''' <summary>
    ''' Shown wires every dialog event to a handler in this form, so each handler must exist even
    ''' where no index needs work.
    ''' </summary>
    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)

        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
            Case Else
        End Select

    End Sub

    Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)

        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
            Case Else
        End Select

    End Sub

    Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)

        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
            Case Else
        End Select

    End Sub

    Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)

        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
            Case Else
        End Select
    End Sub

    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)

        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
            Case Else
        End Select
    End Sub

    Public Sub gFrmプリント範囲_Got(ByVal e As Integer)

        ' Repeated focus on the same field index is ignored, so per-field work runs once per
        ' change of field.
        If mintBakGot_e = e Then Exit Sub

        mintBakGot_e = e

        With gFrmプリント範囲
            Select Case e
                Case 1
                Case 2
                        '回数
            End Select
        End With
    End Sub


    ''' <summary>
    ''' Picks the CSV target through the common save routine and writes the file when the status is
    ''' 0; statuses 1, 2 and any other value show messages 21, 23 and 20 in the function panel.
    ''' </summary>
    Private Sub subＣＳＶ書出処理()
        Dim intRtn As Integer
        Dim blnRtn As Boolean

        '-------------------------
        'CSVデータ書込み準備
        '-------------------------
        With gobjCommDB
            If .FncGET_MSG(26, 26) Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        ' Dialog title, default name and filter derive from the header title with spaces removed;
        ' the default title gives the file name ＰＯＳ売変操作確認表_ followed by gstrPGMID and .csv.
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"

        ' Setting 1 starts in the last folder a CSV was written to.
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If

        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"

        ' The status and file name used next are read from gobjCommDB after this call, so
        ' fncCSV_Write_All must run after it.
        gobjCommDB.pfcCSV_Write_Main()

        intRtn = gobjCommDB.mintCSV_Write_Status

        If intRtn = 0 Then
            With gobjCommDB
                If .FncGET_MSG(26, 26) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With

            '-------------------------
            'CSVデータ書込み 表示-印刷
            '-------------------------
            blnRtn = fncCSV_Write_All()
            ' Only a full write shows the success message and remembers the folder, which
            ' FormClosed later saves; on failure fncCSV_Write_All has already shown message 20.
            If blnRtn Then
                '-------------------------
                'CSVデータ書込み ＯＫ常態入れる
                '-------------------------
                With gobjCommDB
                    If .FncGET_MSG(27, 27) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                '-------------------------
                'CSVデータ書込み最終パスの退避CVSインプットパス
                '-------------------------
                gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path

            End If

        ElseIf intRtn = 1 Then
            With gobjCommDB
                If .FncGET_MSG(21, 21) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        ElseIf intRtn = 2 Then
            With gobjCommDB
                If .FncGET_MSG(23, 23) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        End If


    End Sub

    ''' <summary>
    ''' Writes gDBTableM to the chosen CSV file as a title line, a header row and one line per row
    ''' with names looked up per row; any exception is logged, shown as message 20 and returned as
    ''' False.
    ''' </summary>
    Private Function fncCSV_Write_All() As Boolean
        Dim blnRtn As Boolean
        Dim objRow As DataRow
        Dim strRec As String
        Dim intC As Integer
        Dim blnBMN As Boolean

        blnRtn = True

        intC = 0

        Try

            ' Using disposes the writer when an exception leaves the block; the title line below
            ' ends with an extra CrLf, so a blank line follows it.
            Using sw As New System.IO.StreamWriter(gobjCommDB.mstrCSV_Write_File_Name, False, System.Text.Encoding.Default)

                '------------------------------------------------------------------------
                'タイトル行の書込み
                '------------------------------------------------------------------------
                sw.WriteLine(Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & ControlChars.CrLf)

                '------------------------------------------------------------------------
                'ヘッダー行の書込み
                '------------------------------------------------------------------------
                strRec = ""
                'gintRbn1_Type=1  店舗別  ,集計単位,店舗ｺｰﾄﾞ,日付,Reg,伝票番号,担当者ｺｰﾄﾞ,担当者,JAN,商品名,マスタ売価,POS登録売価
                'gintRbn1_Type=2  日付別  ,集計単位,日付,店舗ｺｰﾄﾞ,Reg,伝票番号,担当者ｺｰﾄﾞ,担当者,JAN,商品名,マスタ売価,POS登録売価

                'ヘッダーの表示（タイトル＆ヘッダー行）
                strRec = ""
                ' Columns 1 to 4 follow gintRbn1_Type: type 1 writes names 1,2,3,4 (集計単位, 店舗ｺｰﾄﾞ,
                ' 店舗, 日付), type 2 writes 1,4,2,3 (集計単位, 日付, 店舗ｺｰﾄﾞ, 店舗); with type 0 both header
                ' and rows omit these four columns.
                Select Case gintRbn1_Type
                    Case 1
                        strRec = strRec & gudt帳票ヘッダー項目Data(C_ヘッダー2).mstrHeaderNm1 & ","
                        strRec = strRec & gudt帳票ヘッダー項目Data(C_ヘッダー2).mstrHeaderNm2 & ","
                        strRec = strRec & gudt帳票ヘッダー項目Data(C_ヘッダー2).mstrHeaderNm3 & ","
                        strRec = strRec & gudt帳票ヘッダー項目Data(C_ヘッダー2).mstrHeaderNm4 & ","
                    Case 2
                        strRec = strRec & gudt帳票ヘッダー項目Data(C_ヘッダー2).mstrHeaderNm1 & ","
                        strRec = strRec & gudt帳票ヘッダー項目Data(C_ヘッダー2).mstrHeaderNm4 & ","
                        strRec = strRec & gudt帳票ヘッダー項目Data(C_ヘッダー2).mstrHeaderNm2 & ","
                        strRec = strRec & gudt帳票ヘッダー項目Data(C_ヘッダー2).mstrHeaderNm3 & ","

                End Select

                ' Names 5 to 12 are the same in both layouts; every name, the last included, is
                ' followed by a comma.
                strRec = strRec & gudt帳票ヘッダー項目Data(C_ヘッダー2).mstrHeaderNm5 & ","
                strRec = strRec & gudt帳票ヘッダー項目Data(C_ヘッダー2).mstrHeaderNm6 & ","
                strRec = strRec & gudt帳票ヘッダー項目Data(C_ヘッダー2).mstrHeaderNm7 & ","
                strRec = strRec & gudt帳票ヘッダー項目Data(C_ヘッダー2).mstrHeaderNm8 & ","
                strRec = strRec & gudt帳票ヘッダー項目Data(C_ヘッダー2).mstrHeaderNm9 & ","
                strRec = strRec & gudt帳票ヘッダー項目Data(C_ヘッダー2).mstrHeaderNm10 & ","
                strRec = strRec & gudt帳票ヘッダー項目Data(C_ヘッダー2).mstrHeaderNm11 & ","
                strRec = strRec & gudt帳票ヘッダー項目Data(C_ヘッダー2).mstrHeaderNm12 & ","

                sw.WriteLine(strRec)

                ' The progress maximum is the row count and the position advances by one per row
                ' written.
                gFrmプリント範囲.CntFP.mcntFPintPbar(0) = gDBTableM.Rows.Count      'プログレスバーの設定 
                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intC

                blnRtn = True
                '-------------------------------------------
                '各明細をファイル書込み
                For Each objRow In gDBTableM.Rows
                    intC += 1
                    gFrmプリント範囲.CntFP.mcntFPintPbar(1) = intC
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

                    strRec = ""

                    ' Same four-column order as the header; column 1 repeats the radio caption
                    ' (店舗別 or 日付別 with the default definition) on every line.
                    Select Case gintRbn1_Type
                        Case 1  '店舗別  ,集計単位,店舗ｺｰﾄﾞ,日付,Reg,伝票番号,担当者ｺｰﾄﾞ,担当者,JAN,商品名
                            strRec = strRec & gudtラジオボックス項目Data(C_ラジオ1).mstrchkNm1 & ","
                            strRec = strRec & objRow("TENPO").ToString & ","
                            strRec = strRec & FncTenpo_Nm_Get(objRow("TENPO")) & ","

                            strRec = strRec & objRow("S_DATE").ToString & ","
                        Case 2  '日付別  ,集計単位,日付,店舗ｺｰﾄﾞ,Reg,伝票番号,担当者ｺｰﾄﾞ,担当者,JAN,商品名
                            strRec = strRec & gudtラジオボックス項目Data(C_ラジオ1).mstrchkNm2 & ","
                            strRec = strRec & objRow("S_DATE").ToString & ","

                            strRec = strRec & objRow("TENPO").ToString & ","
                            strRec = strRec & FncTenpo_Nm_Get(objRow("TENPO")) & ","

                    End Select
                    strRec = strRec & objRow("REGNO").ToString & ","
                    strRec = strRec & objRow("DENP").ToString & ","
                    ' "####0" prints the user number without leading zeros and 0 as 0.
                    strRec = strRec & Format(objRow("TANTO"), "####0") & ","
                    strRec = strRec & fncTANTO_Nm_Get(objRow("TANTO")) & ","
                    ' JAN printed as digits with no grouping or leading zeros.
                    strRec = strRec & Format(objRow("JAN"), "############0") & ","
                    '商品マスタナシの場合マスタナシと表示
                    ReDim gobjSyohn.mudtSYOHN(0)
                    With gobjSyohn
                        .mudtSYOHN(0).mintKAISYA = gintIni会社
                        ' The lookup key is company, the row's store and its JAN; when no product
                        ' is found, message 87's text fills the name column.
                        .mudtSYOHN(0).mintTENPO = objRow("TENPO")
                        .mudtSYOHN(0).mlngCD = objRow("JAN")
                        blnBMN = gobjSyohn.fnc商品_get()
                        If blnBMN = True Then
                            strRec = strRec & .mudtSYOHN(0).mstrNM & ","
                        Else
                            With gobjCommDB
                                If .FncGET_MSG(87, 87) Then
                                    strRec = strRec & .mstrMsg_1 & ","
                                End If
                            End With
                        End If
                    End With

                    ' MASTER_BAIKA (from UKIN) comes before BAIKA (from URKIN), both in "###,##0"
                    ' form.
                    strRec = strRec & Format(objRow("MASTER_BAIKA"), "###,##0") & ","
                    strRec = strRec & Format(objRow("BAIKA"), "###,##0") & ","

                    sw.WriteLine(strRec)

                Next

                sw.Close()
            End Using
            blnRtn = True

        Catch ex As Exception
            ' Logs the target file name, then shows message 20.
            Call gobjCommDB.psbログ出力ERR(gstrPGMID, "書出しエラー" & gobjCommDB.mstrCSV_Write_File_Name, Nothing)
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            blnRtn = False

        End Try

        Return blnRtn

    End Function
    ''' <summary>
    ''' Handles a function key raised by the dialog, e being the key constant: it resets the
    ''' progress bar and message, reads the grouping radios into gintRbn1_Type, then runs settings,
    ''' exit, display, immediate print, PDF or CSV.
    ''' </summary>
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)
        ' One report form is created up front for whichever print branch runs.
        Dim frm As New mFrmRptPrint
        Dim intPDF_RTN As Integer

        Dim frm設定 As FrmMT0527_設定

        With gFrmプリント範囲
            '集計中のプログレスバー
            .CntFP.mcntFPintPbar(0) = 20          'プログレスバーの設定 
            .CntFP.mcntFPintPbar(1) = 0

            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)
            ' Cleared so a branch sees only data fetched during this key press; subプリント実行処理 fills
            ' it through its ByRef parameter.
            gDBTableM = Nothing

            ' 1 when rbn1_1 is checked, 2 when rbn1_2 is, 0 when neither; this picks the SQL ORDER
            ' BY and the CSV column layout.
            gintRbn1_Type = 0
            If gFrmプリント範囲.rbn1_1.Checked = True Then
                gintRbn1_Type = 1  '店舗別
            ElseIf gFrmプリント範囲.rbn1_2.Checked = True Then
                gintRbn1_Type = 2  '日付別
            End If

            Select Case e
                Case C_F設定     '設定
                    ' The settings form is modal; the function panel is redrawn after it closes.
                    frm設定 = New FrmMT0527_設定
                    frm設定.ShowDialog()
                    frm設定 = Nothing
                    .CntFP.cntsubFP_Disp(1)

                ' Copies the user back from the dialog so FormClosed saves it, then closes the
                ' dialog and this form.
                Case C_F終了                                '終了
                    glngIni担当者 = .glngIni担当者
                    .Close()
                    Me.Close()

                Case C_F印刷                            '画面出力・・・実行チェックあり
                    ' The input check runs before any query; fnc実行条件チェック shows message 17 and
                    ' returns False when the dialog reports an error.
                    If fnc実行条件チェック() Then

                        ' The Finally disposes gDBTableM after the report form returns, and also
                        ' when the query or the report throws.
                        Try
                            'データ取得
                            subプリント実行処理(gDBTableM)

                            ' The report form opens only when rows came back; gintPrintType is 1
                            ' here, 2 for immediate print and 3 for PDF.
                            If mdecRec_Cnt > 0 Then
                                gintPrintType = 1

                                frm.ShowDialog()
                                frm = Nothing

                            End If

                        Finally
                            'クリーン
                            If Not gDBTableM Is Nothing Then gDBTableM.Dispose()

                        End Try

                    End If
                Case C_F即印刷    '即字印
                    If fnc実行条件チェック() Then

                        Try
                            'データ取得
                            subプリント実行処理(gDBTableM)

                            If mdecRec_Cnt > 0 Then
                                gintPrintType = 2

                                frm.ShowDialog()
                                frm = Nothing

                            End If

                        Finally
                            'クリーン
                            If Not gDBTableM Is Nothing Then gDBTableM.Dispose()

                        End Try

                    End If
                Case C_FＰＤＦ                          'ＰＤＦ
                    If fnc実行条件チェック() Then
                        Try
                            'データ取得
                            subプリント実行処理(gDBTableM)

                            If mdecRec_Cnt > 0 Then
                                With gobjCommDB
                                    If .FncGET_MSG(28, 28) Then
                                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                    End If
                                End With
                                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                                ' The save dialog runs only when the program started without
                                ' arguments; with arguments intPDF_RTN stays 0 and the report form
                                ' opens with type 3 anyway.
                                If My.Application.CommandLineArgs.Count = 0 Then
                                    intPDF_RTN = subPDFFile_Out()
                                End If

                                ' Any non-zero status from the save step skips the report form;
                                ' subPDFFile_Out has already shown its message.
                                If intPDF_RTN = 0 Then


                                    gintPrintType = 3

                                    frm.ShowDialog()
                                    frm = Nothing
                                End If
                            Else
                                ' With no rows, only the running message is cleared; subプリント実行処理
                                ' has already shown message 15.
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = ""

                                .CntFP.cntsubFP_Disp(5)
                            End If

                        Finally
                            'クリーン
                            If Not gDBTableM Is Nothing Then gDBTableM.Dispose()
                        End Try
                    End If

                Case C_FＣＳＶ
                    'データ取得

                    If fnc実行条件チェック() Then
                        Try
                            'データ取得
                            subプリント実行処理(gDBTableM)
                            ' The CSV is written only when rows exist; otherwise the message is
                            ' just cleared.
                            If mdecRec_Cnt > 0 Then
                                subＣＳＶ書出処理()
                            Else
                                .CntFP.mcntFPstrMsg = ""
                                .CntFP.cntsubFP_Disp(5)
                            End If

                        Finally
                            If Not gDBTableM Is Nothing Then gDBTableM.Dispose()

                        End Try

                    End If

            End Select

        End With

        e = 0

    End Sub

    ''' <summary>
    ''' Returns False and shows message 17 when the dialog's mblnERR_On flag is set, otherwise True.
    ''' </summary>
    Private Function fnc実行条件チェック() As Boolean
        Dim blnRtn As Boolean

        blnRtn = True

        With gFrmプリント範囲
            If .mblnERR_On Then
                If gobjCommDB.FncGET_MSG(17, 17) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
                End If
                .CntFP.cntsubFP_Disp(5)

                blnRtn = False
            End If
        End With

        Return blnRtn

    End Function

    '**********************************************************************************
    '　機能：データを集計し、結果のデータテーブルを取得する
    '　引数：objDT - 集計結果のデータテーブル
    '**********************************************************************************
    Private Sub subプリント実行処理(ByRef objDT As DataTable)
        ' Runs the query through the mFrm集計中 dialog, with progress steps 1, 2 and 3; objDT is
        ' replaced only when that dialog returns OK, and then by its first result table.
        Dim frm As mFrm集計中

        Dim lstSQL As List(Of OracleCommand)

        With gFrmプリント範囲
            '集計中のプログレスバー
            .CntFP.mcntFPintPbar(1) = 1
            .CntFP.cntsubFP_Disp(6)

            '実行中メッセージ
            With gobjCommDB
                If .FncGET_MSG(37, 37) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            'ＳＱＬ作成
            lstSQL = fncSQL作成()
            '集計処理実行
            mdecRec_Cnt = 0
            ' The count was reset just above, so a cancelled or failed run reads as no data.
            .CntFP.mcntFPintPbar(1) = 2
            .CntFP.cntsubFP_Disp(6)

            '集計処理モード
            frm = New mFrm集計中(gobjCommDB, gstrIniオラクル, gstrPGMID, lstSQL)

            '集計結果受け取り
            If frm.ShowDialog = DialogResult.OK Then
                'データテーブルを取得する
                objDT = frm.glstDT(0)
                '取得件数を取得する
                mdecRec_Cnt = objDT.Rows.Count

            End If

            '処理終了             
            .CntFP.mcntFPintPbar(1) = 3
            .CntFP.cntsubFP_Disp(6)

            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)

            ' No data: message 15, focus back to store From if it is enabled, else date From, and
            ' the progress bar is cleared.
            If mdecRec_Cnt = 0 Then
                'データ無し
                With gobjCommDB
                    If .FncGET_MSG(15, 15) Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With

                If .txt店舗From.Enabled Then
                    .txt店舗From.Focus()
                Else
                    .txt日付From.Focus()
                End If

                .CntFP.mcntFPintPbar(1) = 0
                .CntFP.cntsubFP_Disp(6)

            End If

        End With

    End Sub

    '**********************************************************************************
    '　機能：ＳＱＬを作成する
    '　戻値：ＳＱＬコマンドのリスト
    '**********************************************************************************
    Private Function fncSQL作成() As List(Of OracleCommand)
        ' Builds one parameterized SELECT over URTZM for the company, store range and date range,
        ' limited to KUBN 1 or 2, DELDATE 0 and BAIHENFLAG 1; NVL turns nulls into 0, so the CSV
        ' and report never see DBNull in these columns.
        Dim lstCmd As New List(Of OracleCommand)
        Dim strSQL As String
        Dim cmdSQL As OracleCommand

        'ＳＱＬを作成する
        strSQL = ""
        strSQL = strSQL & "SELECT " & ControlChars.CrLf
        strSQL = strSQL & "NVL(TENPO,0) TENPO," & ControlChars.CrLf
        strSQL = strSQL & "NVL(S_DATE,0) S_DATE," & ControlChars.CrLf
        strSQL = strSQL & "NVL(REGNO,0) REGNO," & ControlChars.CrLf
        strSQL = strSQL & "NVL(DENP,0) DENP," & ControlChars.CrLf
        strSQL = strSQL & "NVL(TANTO,0) TANTO," & ControlChars.CrLf
        strSQL = strSQL & "NVL(JAN,0) JAN," & ControlChars.CrLf
        ' URKIN is returned as BAIKA and UKIN as MASTER_BAIKA; fncCSV_Write_All writes
        ' MASTER_BAIKA first.
        strSQL = strSQL & "NVL(URKIN,0) BAIKA, " & ControlChars.CrLf
        strSQL = strSQL & "NVL(UKIN,0) MASTER_BAIKA " & ControlChars.CrLf

        strSQL = strSQL & "FROM URTZM A " & ControlChars.CrLf

        strSQL = strSQL & "WHERE " & ControlChars.CrLf
        strSQL = strSQL & "A.KAISYA = :会社 AND" & ControlChars.CrLf

        strSQL = strSQL & "A.TENPO BETWEEN :店舗開始 AND :店舗終了 AND" & ControlChars.CrLf
        strSQL = strSQL & "A.S_DATE BETWEEN :日付開始 AND :日付終了 AND" & ControlChars.CrLf

        strSQL = strSQL & "A.KUBN IN (1,2) AND" & ControlChars.CrLf
        strSQL = strSQL & "A.DELDATE = 0 AND" & ControlChars.CrLf
        strSQL = strSQL & "A.BAIHENFLAG = 1 " & ControlChars.CrLf

        ' Type 1 sorts store first and type 2 date first, each then by DENP and GYO; type 0 adds
        ' no ORDER BY.
        Select Case gintRbn1_Type
            Case 1  '店舗別
                strSQL = strSQL & "ORDER BY TENPO, S_DATE, DENP, GYO" & ControlChars.CrLf
            Case 2  '日付別
                strSQL = strSQL & "ORDER BY S_DATE, TENPO, DENP, GYO" & ControlChars.CrLf
        End Select

        cmdSQL = New OracleCommand(strSQL)

        With gFrmプリント範囲

            cmdSQL.Parameters.Add(New OracleParameter("会社", gintIni会社.ToString))
            ' Dates go in as typed with slashes removed, so a yyyy/MM/dd entry becomes the eight
            ' digits yyyyMMdd that S_DATE is compared with.
            cmdSQL.Parameters.Add(New OracleParameter("日付開始", .txt日付From.Text.Replace("/", "")))
            cmdSQL.Parameters.Add(New OracleParameter("日付終了", .txt日付To.Text.Replace("/", "")))
            ' Store bounds are the raw text of the From and To boxes; all five values are passed
            ' as strings.
            cmdSQL.Parameters.Add(New OracleParameter("店舗開始", .txt店舗From.Text))
            cmdSQL.Parameters.Add(New OracleParameter("店舗終了", .txt店舗To.Text))

        End With

        ' A single command in the list; subプリント実行処理 reads only table 0 of the result.
        lstCmd.Add(cmdSQL)

        Return lstCmd

    End Function

    ''' <summary>
    ''' Picks the PDF target through the same common save routine as the CSV, using the PDF folder
    ''' and a .PDF filter; it shows message 29, 21, 22 or 20 for status 0, 1, 2 or any other value
    ''' and returns the status for _Out to test.
    ''' </summary>
    Private Function subPDFFile_Out() As Integer
        Dim intRtn As Integer

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"

        ' Always starts in the configured PDF folder; unlike the CSV, no last-used folder is kept.
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"

        gobjCommDB.pfcCSV_Write_Main()


        intRtn = gobjCommDB.mintCSV_Write_Status

        If intRtn = 0 Then
            With gobjCommDB
                If .FncGET_MSG(29, 29) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        ElseIf intRtn = 1 Then
            With gobjCommDB
                If .FncGET_MSG(21, 21) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        ElseIf intRtn = 2 Then
            With gobjCommDB
                If .FncGET_MSG(22, 22) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        End If

        Return intRtn

    End Function

End Class
