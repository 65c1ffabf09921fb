' Holds the module-wide state of the MT0527 report program: settings, item-number constants,
' shared database helper objects, lookup tables and a few name lookup functions. Store and
' department names come from the single shared print-range form gFrmプリント範囲. For each of those
' calls, the form's item flag is set to C_バラ and afterwards copied back from this module's own
' gudt項目Data. Staff names come from the shared gobjTanto object. Name-master names come from the
' in-memory table gdtbSname, which subGetSnameNM must build before FncSNAME_Get can search it.
Option Explicit On
Imports System.Data.OracleClient
Imports System.Windows.Forms
Imports System.Drawing
Imports NnsTextBox.NnsTextBox

Module ModMT0527_Main

#Region "構造体の定義"

    ''' <summary>パラメータ情報変数</summary>
    ''' 
    Public Structure 帳票ヘッダー項目
        ''' <summary>
        ''' Thirty header-name slots for one report header record. gudt帳票ヘッダー項目Data(4) holds five of
        ''' these records, and C_ヘッダー1 to C_ヘッダー4 name indices 1 to 4.
        ''' </summary>
        Public mstrHeaderNm1 As String       '帳票ヘッダー名称１
        Public mstrHeaderNm2 As String       '帳票ヘッダー名称２
        Public mstrHeaderNm3 As String       '帳票ヘッダー名称３
        Public mstrHeaderNm4 As String       '帳票ヘッダー名称４
        Public mstrHeaderNm5 As String       '帳票ヘッダー名称５
        Public mstrHeaderNm6 As String       '帳票ヘッダー名称６
        Public mstrHeaderNm7 As String       '帳票ヘッダー名称７
        Public mstrHeaderNm8 As String       '帳票ヘッダー名称８
        Public mstrHeaderNm9 As String       '帳票ヘッダー名称９
        Public mstrHeaderNm10 As String      '帳票ヘッダー名称１０
        Public mstrHeaderNm11 As String       '帳票ヘッダー名称１１
        Public mstrHeaderNm12 As String       '帳票ヘッダー名称１２
        Public mstrHeaderNm13 As String       '帳票ヘッダー名称１３
        Public mstrHeaderNm14 As String       '帳票ヘッダー名称１４
        Public mstrHeaderNm15 As String       '帳票ヘッダー名称１５
        Public mstrHeaderNm16 As String       '帳票ヘッダー名称１６
        Public mstrHeaderNm17 As String       '帳票ヘッダー名称１７
        Public mstrHeaderNm18 As String       '帳票ヘッダー名称１８
        Public mstrHeaderNm19 As String       '帳票ヘッダー名称１９
        Public mstrHeaderNm20 As String       '帳票ヘッダー名称２０
        Public mstrHeaderNm21 As String       '帳票ヘッダー名称２１
        Public mstrHeaderNm22 As String       '帳票ヘッダー名称２２
        Public mstrHeaderNm23 As String       '帳票ヘッダー名称２３
        Public mstrHeaderNm24 As String       '帳票ヘッダー名称２４
        Public mstrHeaderNm25 As String       '帳票ヘッダー名称２５
        Public mstrHeaderNm26 As String       '帳票ヘッダー名称２６
        Public mstrHeaderNm27 As String       '帳票ヘッダー名称２７
        Public mstrHeaderNm28 As String       '帳票ヘッダー名称２８
        Public mstrHeaderNm29 As String       '帳票ヘッダー名称２９
        Public mstrHeaderNm30 As String       '帳票ヘッダー名称３０
    End Structure

#End Region

#Region "INI変数宣言"

    ''' <summary>
    ''' Public fields shared by every caller in the program; nothing in this module assigns them, so
    ''' they keep their default values until other code sets them.
    ''' </summary>
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintInt複数起動 As Integer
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
    Public gintIni下代表示 As Integer
    Public gintIniTotalPage As Integer
    Public gintSyohnTenpoLock As Integer
    Public gstrAPL_PATH As String
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer
    Public gstrSysADDR As String
    Public gstrSysNM As String
    Public gstrSysTel As String
    Public gintPrintType As Integer
    Public gHeaderTitle As String
    Public gintRbnFlag As Integer
    Public gstrPrinterNm As String
    Public gHandle As IntPtr
    Public gintRbn1_Type As Integer
    Public gintRbn2_Type As Integer
    Public gintRbn3_Type As Integer
    Public mblnFromTo As Boolean
    Public gDBTableM As DataTable

#End Region

#Region "定数定義"

#Region "ファンクションキー"
    ''' <summary>
    ''' Function-key action numbers; they are not contiguous, and 2, 4, 9 to 11 and 14 to 16 have no
    ''' constant here.
    ''' </summary>
    Public Const C_F終了 As Integer = 1                '終了
    Public Const C_F中止 As Integer = 3                '中止
    Public Const C_F印刷 As Integer = 5                '印刷
    Public Const C_F即印刷 As Integer = 6              '即印刷
    Public Const C_FＰＤＦ As Integer = 7              'アクティブレポート
    Public Const C_FＣＳＶ As Integer = 8              'CSV出力
    Public Const C_F実行 As Integer = 12
    Public Const C_F担当 As Integer = 13
    Public Const C_F設定 As Integer = 17               '店舗選択

    Public gint処理タイプ As Integer

#End Region

#Region "コード定数"

    ''' <summary>
    ''' Item codes used as indices into gudt項目Data; 1 to 28 fit inside its upper bound of 28.
    ''' </summary>
    Public Const C_店舗 As Integer = 1
    Public Const C_年月 As Integer = 2
    Public Const C_日付 As Integer = 3
    Public Const C_大分 As Integer = 4
    Public Const C_分類 As Integer = 5
    Public Const C_部門 As Integer = 6
    Public Const C_仕入先 As Integer = 7
    Public Const C_メーカー As Integer = 8
    Public Const C_商品 As Integer = 9
    Public Const C_得意先 As Integer = 10
    Public Const C_担当者 As Integer = 11
    Public Const C_担当者変更 As Integer = 91
    Public Const C_クラス As Integer = 12
    Public Const C_委託 As Integer = 13
    Public Const C_レポート As Integer = 14
    Public Const C_レジ As Integer = 15
    Public Const C_品番 As Integer = 16
    Public Const C_カラー As Integer = 17
    Public Const C_サイズ As Integer = 18
    Public Const C_季節 As Integer = 19

    Public Const C_年月日 As Integer = 20
    Public Const C_年月日２ As Integer = 21
    Public Const C_年月日３ As Integer = 22
    Public Const C_年月日４ As Integer = 23
    Public Const C_年月日５ As Integer = 24

    Public Const C_店舗１ As Integer = 27
    Public Const C_テンダー As Integer = 28

#End Region

#Region "FromTo項目定数"

    ''' <summary>
    ''' Each From number equals 2 × item code − 1; for example C_部門 is 6, so C_部門F is 11.
    ''' </summary>
    Public Const C_店舗F As Integer = 01                '店舗
    Public Const C_年月F As Integer = 03                '期間(月)
    Public Const C_日付F As Integer = 05                '期間(日付)
    Public Const C_大分F As Integer = 07                '大分類
    Public Const C_分類F As Integer = 09                '分類
    Public Const C_部門F As Integer = 11                '部門
    Public Const C_仕入先F As Integer = 13              '仕入先
    Public Const C_メーカーF As Integer = 15            'メーカー
    Public Const C_商品F As Integer = 17                '商品
    Public Const C_得意先F As Integer = 19              '得意先
    Public Const C_担当者F As Integer = 21              '担当者
    Public Const C_クラスF As Integer = 23              'クラス
    Public Const C_委託F As Integer = 25                '委託
    Public Const C_レポートF As Integer = 27            'レポート
    Public Const C_レジF As Integer = 29                'レジ

    Public Const C_品番F As Integer = 31                '品番
    Public Const C_カラーF As Integer = 33              'カラー
    Public Const C_サイズF As Integer = 35              'サイズ
    Public Const C_季節F As Integer = 37                '季節
    Public Const C_年月日F As Integer = 39
    Public Const C_年月日２F As Integer = 41
    Public Const C_年月日３F As Integer = 43
    Public Const C_年月日４F As Integer = 45
    Public Const C_年月日５F As Integer = 47
    ''' <summary>
    ''' C_店舗１F (49) and C_テンダーF (51) continue the odd sequence after C_年月日５F (47) instead of
    ''' following 2 × code − 1 (code 27 would give 53).
    ''' </summary>
    Public Const C_店舗１F As Integer = 49
    Public Const C_テンダーF As Integer = 51

#End Region

#Region "Title項目定数"

    ''' <summary>
    ''' Each Title number equals 2 × item code; for example C_部門 is 6, so C_部門T is 12, one above its
    ''' From number.
    ''' </summary>
    Public Const C_店舗T As Integer = 02                '店舗
    Public Const C_年月T As Integer = 04                '期間(月)
    Public Const C_日付T As Integer = 06                '期間(日付)
    Public Const C_大分T As Integer = 08                '大分類
    Public Const C_分類T As Integer = 10                '分類
    Public Const C_部門T As Integer = 12                '部門
    Public Const C_仕入先T As Integer = 14              '仕入先
    Public Const C_メーカーT As Integer = 16            'メーカー
    Public Const C_商品T As Integer = 18                '商品
    Public Const C_得意先T As Integer = 20              '得意先
    Public Const C_担当者T As Integer = 22              '担当者
    Public Const C_クラスT As Integer = 24              'クラス
    Public Const C_委託T As Integer = 26                '委託
    Public Const C_レポートT As Integer = 28            'レポート
    Public Const C_レジT As Integer = 30                'レジ

    Public Const C_品番T As Integer = 32                '品番
    Public Const C_カラーT As Integer = 34              'カラー
    Public Const C_サイズT As Integer = 36              'サイズ
    Public Const C_季節T As Integer = 38                '季節
    Public Const C_年月日T As Integer = 40
    Public Const C_年月日２T As Integer = 42
    Public Const C_年月日３T As Integer = 44
    Public Const C_年月日４T As Integer = 46
    Public Const C_年月日５T As Integer = 48
    Public Const C_店舗１T As Integer = 50
    Public Const C_テンダーT As Integer = 52


#End Region

#Region "チェックボックス項目定数"

    ''' <summary>
    ''' Indices into gudtチェックボックス項目Data, whose upper bound of 2 makes index 2 the highest.
    ''' </summary>
    Public Const C_チェック1 As Integer = 1
    Public Const C_チェック2 As Integer = 2

#End Region

#Region "ラジオボックス項目定数"

    ''' <summary>
    ''' Indices into gudtラジオボックス項目Data, whose upper bound of 3 makes index 3 the highest.
    ''' </summary>
    Public Const C_ラジオ1 As Integer = 1
    Public Const C_ラジオ2 As Integer = 2
    Public Const C_ラジオ3 As Integer = 3

#End Region

#Region "帳票ヘッダー項目定数"

    ''' <summary>
    ''' Indices into gudt帳票ヘッダー項目Data; index 0 has no constant.
    ''' </summary>
    Public Const C_ヘッダー1 As Integer = 1
    Public Const C_ヘッダー2 As Integer = 2
    Public Const C_ヘッダー3 As Integer = 3
    Public Const C_ヘッダー4 As Integer = 4

#End Region

#Region "ラジオボックス項目定数"

    ''' <summary>
    ''' Values stored in an item's mintFlag; the store and department lookups below force C_バラ for
    ''' the duration of the lookup.
    ''' </summary>
    Public Const C_基本 As Integer = 0
    Public Const C_バラ As Integer = 1

#End Region

#End Region

#Region "集計変数"

    ''' <summary>
    ''' Decimal running totals shared by every caller; they hold their values for the life of the
    ''' program unless other code resets them.
    ''' </summary>
    Public gdecTS_Kosu As Decimal
    Public gdecTS_Dkei As Decimal
    Public gdecTS_Ukei As Decimal
    Public gdecTU_Kosu As Decimal
    Public gdecTU_Dkei As Decimal
    Public gdecTU_URkei As Decimal
    Public gdecTZ_Kosu As Decimal
    Public gdecTZ_Dkei As Decimal
    Public gdecTZ_Ukei As Decimal
    Public gdecTA_kin As Decimal
    Public gdecTA_ritu As Decimal
    Public gstrNameT As String
    Public gstrNameY As String
    Public gintRank_A As Integer
    Public gintRank_B As Integer
    Public gdecUkeiT As Decimal
    Public gdecSoriT As Decimal

#End Region

#Region "変数宣言"

    ' データベース用変数宣言
    Public gstrName As String = "NNS_MATE"
    Public gstrVER As String = ""
    Public gstrPGMID As String = "MT0527"
    ''' <summary>
    ''' Created but not opened here; it only becomes usable once other code sets a connection string
    ''' and opens it.
    ''' </summary>
    Public mcnnMate As New OracleConnection
    ''' <summary>
    ''' Single shared helper instances. Their property values persist between calls, so
    ''' fncTANTO_Nm_Get leaves gobjTanto holding the last company and code it was given.
    ''' </summary>
    Public gobjCommDB As New clsCommDB.mclsCommDB
    Public gobjTenpo As New clsTENPO.mclsTENPO
    Public gobjBumon As New clsBUMON.mclsBUMON
    Public gobjSystm As New clsSYSTM.mclsSYSTM
    Public gobjSyohn As New clsSYOHN.mclsSYOHN
    Public gobjTanto As New clsTANTO.mclsTANTO
    Public gobjSNAME As New clsSNAME.mclsSNAME
    Public gobjPassWord As New cls共通.mFrmPassWord         'パスワード
    Public gobj日付管理 As New cls共通.mCls日付管理  '2010.03.26

    '------2012/08/22追記，追加，修正start
    Public gFrmプリント範囲 As New Frmプリント範囲.mFrmプリント範囲

    ''' <summary>
    ''' Each output mode has a strong colour (F prefix) and a pale colour of the same hue (B
    ''' prefix), for example (40,255,40) and (190,255,190) for 表示.
    ''' </summary>
    Public gcolF表示 As Color = Color.FromArgb(40, 255, 40)
    Public gcolF即印字 As Color = Color.FromArgb(255, 130, 0)
    Public gcolFＰＤＦ As Color = Color.FromArgb(255, 0, 130)
    Public gcolFＣＳＶ As Color = Color.FromArgb(0, 130, 255)
    Public gcolB表示 As Color = Color.FromArgb(190, 255, 190)
    Public gcolB即印字 As Color = Color.FromArgb(255, 255, 190)
    Public gcolBＰＤＦ As Color = Color.FromArgb(255, 190, 255)
    Public gcolBＣＳＶ As Color = Color.FromArgb(190, 255, 255)


    '------2012/08/22追記，追加，修正end 
    '**** メイン画面のデータテーブルスキーマ作成用
    Public gdtbMain As New DataTable
    Public gdtbSyohn_H As New DataTable     ' ヘッダー商品マスタ   
    Public gdtbKyaku_H As New DataTable     ' ヘッダー得意先マスタ 
    Public gdtbSname As New DataTable
    Public gcntFP As New cntFkeyPanel.cntFkeyPanel         ' Fキーパネル
    ''' <summary>
    ''' VB array bounds are upper bounds, so (5) gives six elements, indices 0 to 5.
    ''' </summary>
    Public gudtCommandData(5) As Frmプリント範囲.mFrmプリント範囲.Command項目
    Public gudt帳票ヘッダー項目Data(4) As 帳票ヘッダー項目
    Public gudtチェックボックス項目Data(2) As Frmプリント範囲.mFrmプリント範囲.チェックボックス項目
    Public gudtラジオボックス項目Data(3) As Frmプリント範囲.mFrmプリント範囲.チェックボックス項目
    ''' <summary>
    ''' Indices 0 to 28 cover C_店舗 (1) through C_テンダー (28). The lookup functions copy mintFlag from
    ''' this array back onto the form, so this copy decides the form's flag after each lookup.
    ''' </summary>
    Public gudt項目Data(28) As Frmプリント範囲.mFrmプリント範囲.項目


    '************** 共通 ********************** Start
    Public g日付管理 As New cls共通.mCls日付管理

    '************** 共通 ********************** End

#End Region

    '2015/05/15 2014年度特別対応--------------------
    '▼金額売り上げ
    Public gdtbTenpo As New DataTable      ' 店コード

    ''' <summary>
    ''' Empty tables with no columns; nothing in this module gives them a schema or rows.
    ''' </summary>
    Public gdtbDbnri As New DataTable
    Public gdtbBunri As New DataTable
    Public gdtbBumon As New DataTable
    Public gdtbSiire As New DataTable
    Public gdtbMaker As New DataTable
    Public gdtbTanto As New DataTable
    Public gdtbSyohn As New DataTable
    Public gdtbKmf As New DataTable
    Public gdtbClass As New DataTable

    ''' <summary>
    ''' Seventeen elements, indices 0 to 16. Per the comment, 1 to 10 stand for A to J and 11 to 16
    ''' for AA to FF, which leaves index 0 outside the labelled range.
    ''' </summary>
    Public gintZone_Count(16) As Integer                          ' ゾーン数 1-10はA-J,11-16はAA-FF
    Public gblnZone_Flag(16) As Boolean                           ' ゾーンフラグ
    '2011/07/22
    '売上と利益を明細に割り当てる
    Public gdecUkeiS(6) As Decimal                                ' 売上
    ''' <summary>
    ''' Seven slots, indices 0 to 6, paired by index with gdecUkeiS.
    ''' </summary>
    Public gdecSoriS(6) As Decimal                                ' 粗利益額
    ''' <summary>
    ''' Holds one named From/To pair as strings together with an integer flag.
    ''' </summary>
    Public Structure FromToData                          	      ' ソート　配列
        Public strName As String
        Public strFrom As String
        Public strTo As String
        Public intToFlag As Integer
    End Structure

    '****************************************************************
    '　　処理名　:引数の店コードに該当する店名を返す
    '　　関数名　:FncTenpo_Nm_Get(ByVal intCd as Integer) as String
    '　　機能　　:
    '****************************************************************
    Public Function FncTenpo_Nm_Get(ByVal intCd As Integer) As String

        FncTenpo_Nm_Get = ""
        ' The form's store item is switched to C_バラ only for the lookup and then reset from this
        ' module's copy, not from the form's earlier value. Example: if
        ' ModMT0527_Main.gudt項目Data(1).mintFlag is 0 (C_基本), the form's flag reads 1 during
        ' fncTenpo_Nm_Get and 0 afterwards, whatever it was before.
        With gFrmプリント範囲       'Main処理と関連処理はFrmBumonに集約させた
            '2015/05/19 2014年度特別対応
            .gudt項目Data(C_店舗).mintFlag = C_バラ

            '---end
            FncTenpo_Nm_Get = .fncTenpo_Nm_Get(intCd)
            '2015/05/19 2014年度特別対応
            .gudt項目Data(C_店舗).mintFlag = ModMT0527_Main.gudt項目Data(C_店舗).mintFlag

            ' ---end
        End With

    End Function

    '************************************************************************************************
    '　機能             : 引数の部門コードに該当する部門名を返す
    '　機能説明　　    :
    '　パラメータ説明 : intCd   :検索コード
    '　戻り値　　　     : FncBUMON_Nm_Get
    '　機能種別        : 部門マスタからのデータ取得
    '　備考             :
    '************************************************************************************************
    Public Function fncBUMON_Nm_Get(ByVal intCd As Integer) As String

        fncBUMON_Nm_Get = ""
        With gFrmプリント範囲       'Main処理と関連処理はFrmBumonに集約させた
            ' Same temporary switch as in FncTenpo_Nm_Get, applied to the department item at index
            ' C_部門 (6).
            .gudt項目Data(C_部門).mintFlag = C_バラ

            ' The result is whatever the form's lookup returns; the empty string set above is
            ' replaced by that value.
            fncBUMON_Nm_Get = .fncBumon_Nm_Get(intCd)
            ' Restores the flag from the module's array, so changes made to the form's flag by
            ' other code are overwritten here.
            .gudt項目Data(C_部門).mintFlag = ModMT0527_Main.gudt項目Data(C_部門).mintFlag

        End With

    End Function

    '******************************************************************************
    '　機能名          : 引数の担当者コードに該当する担当者名を返す
    '　機能説明　      : 
    '　パラメータ説明  : lngcd   :検索コード
    '　戻り値　        :fncTANTO_Nm_Get
    '　機能種別        :担当者マスタからのデータ取得
    '　備考            :
    '******************************************************************************
    Public Function fncTANTO_Nm_Get(ByVal lngCD As Long) As String

        fncTANTO_Nm_Get = ""
        ' Sets both inputs on the shared object before the check, because fncTANTO_Check reads
        ' them from its properties rather than taking arguments.
        With gobjTanto
            .mintKAISYA = gintIni会社
            .mlngCD = lngCD
            ' When the check returns False, the function keeps the empty string set above, so
            ' callers cannot tell an unknown code from an empty name.
            If .fncTANTO_Check() Then
                fncTANTO_Nm_Get = .mstrTANTO_Name
            End If
        End With

    End Function

    '************************************************************************************************
    '　機能名          : FncSNAME_Get
    '　機能説明　　    :
    '　パラメータ説明 : intMAIN   :MAIN CD
    '　　　　　　　　   intSUB   :SUB CD 
    '　戻り値　　　     : 
    '　機能種別        : 名称マスタからのデータ取得
    '　備考             :
    '************************************************************************************************
    Public Function FncSNAME_Get(ByVal intMAIN As Integer, ByVal lngSUB As Long) As String

        ' The key order must match the PrimaryKey order set in subGetSnameNM: MAIN first, then
        ' SUB.
        Dim key(1) As Object
        Dim MyRow As DataRow
        FncSNAME_Get = ""

        key(0) = intMAIN
        key(1) = lngSUB
        ' DataRowCollection.Find needs a primary key, so subGetSnameNM must run before this
        ' function; otherwise Find throws MissingPrimaryKeyException.
        MyRow = gdtbSname.Rows.Find(key)
        ' A code pair missing from the table returns the empty string set above.
        If MyRow Is Nothing Then Exit Function
        FncSNAME_Get = CStr(MyRow("NM"))

    End Function


    '************************************************************************************************
    '　機能名          : 
    '　機能説明　　    :
    '　パラメータ説明 : なし
    '　戻り値　　　     : なし
    '　機能種別        : 
    '　備考             :
    '************************************************************************************************
    Public Sub subGetSnameNM()
        ' Builds the schema of gdtbSname and then fills it. Call this only once, because adding
        ' the MAIN, SUB and NM columns a second time throws DuplicateNameException.
        Dim Pkey(1) As DataColumn
        '***** 名称マスタからデータを取得
        Pkey(0) = gdtbSname.Columns.Add("MAIN", GetType(Integer))
        ' The two columns together form a composite key, so FncSNAME_Get can look up one row by
        ' its (MAIN, SUB) pair.
        Pkey(1) = gdtbSname.Columns.Add("SUB", GetType(Long))
        gdtbSname.PrimaryKey = Pkey

        ' NM is the column that FncSNAME_Get reads and returns.
        gdtbSname.Columns.Add("NM", GetType(String))

        '2009/02/03  INSERT　START 名称はすべて取得
        With gobjSNAME
            ' The company code must be set before the fill; the fill reads it from the object's
            ' property.
            .mintKaisya = gintIni会社
            ' Fills the table that was just defined; rows arrive in the MAIN, SUB and NM columns
            ' created above.
            Call .fncSQL_DataTable_Index_Get(gdtbSname)
        End With


    End Sub

End Module
