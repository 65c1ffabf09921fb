' Prints a list of sales rows from the global table gDBTableM as an ActiveReports report, with a
' block above each group showing the search conditions and column headings. The report runs
' unbound: DataInitialize sets up the search-condition labels, column headings and named fields
' once, then FetchData copies one row into those fields per call until the row cursor passes the
' last row. The radio-button setting gintRbn1_Type picks whether the store or the date is the
' grouping key (SUMKEY) and which one goes in the detail key (DATAKEY). The shared counter i
' alternates the detail row shading, and it restarts at each group footer.
Imports System
Imports System.Drawing
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document
Imports System.Data.OracleClient

''' <summary>
''' Report class. Its layout comes from an embedded .rpx resource, and its fields are filled by the
''' event handlers below rather than by a bound data source.
''' </summary>
Public Class RptMT0527_Out
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' Zero-based cursor into gDBTableM. FetchData reads the row at this index and then moves it on
    ''' by one.
    ''' </summary>
    Dim mintI As Int32 = 0
    ''' <summary>
    ''' Parity counter for detail shading. DataInitialize and each group footer set it back to 0,
    ''' and each formatted detail row adds 1.
    ''' </summary>
    Dim i As Int32 = 1
    ''' <summary>
    ''' Row count taken once, when the report object is created, so gDBTableM must already be filled
    ''' before New runs. Rows added later are never fetched, and fewer rows than counted would make
    ''' FetchData index past the end.
    ''' </summary>
    Dim mintDetailMax As Int32 = gDBTableM.Rows.Count
    ''' <summary>
    ''' Row being copied into the fields by the current FetchData call.
    ''' </summary>
    Dim mRow_M As DataRow
#Region " Windows フォーム デザイナで生成されたコード "
    ''' <summary>
    ''' Builds the report and binds its sections and controls through InitializeReport.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        '' このコール は、Windows フォーム デザイナで必要です。
        InitializeReport()
    End Sub
    ''' <summary>
    ''' Section references. The event handlers below are wired through WithEvents, so they only fire
    ''' after InitializeReport assigns these from the loaded layout.
    ''' </summary>
    Private WithEvents PageHeader As DataDynamics.ActiveReports.PageHeader = Nothing
    Private WithEvents GrpHTENPO As DataDynamics.ActiveReports.GroupHeader = Nothing
    Private WithEvents Detail As DataDynamics.ActiveReports.Detail = Nothing
    Private WithEvents GrpFTENPO As DataDynamics.ActiveReports.GroupFooter = Nothing
    Private WithEvents PageFooter As DataDynamics.ActiveReports.PageFooter = Nothing

    'レポート デザイナで必要です。
    Private txtHead As DataDynamics.ActiveReports.TextBox
    Private Label1 As DataDynamics.ActiveReports.Label
    Private Label3 As DataDynamics.ActiveReports.Label
    Private Label4 As DataDynamics.ActiveReports.Label
    Private txtPGMID As DataDynamics.ActiveReports.TextBox
    Private txtVer As DataDynamics.ActiveReports.TextBox
    Private txtSEQ As DataDynamics.ActiveReports.TextBox
    Private lblDATE As DataDynamics.ActiveReports.Label
    Private txtPage As DataDynamics.ActiveReports.TextBox
    Private txtTotalPage As DataDynamics.ActiveReports.TextBox
    Private Label5 As DataDynamics.ActiveReports.Label
    Private Label6 As DataDynamics.ActiveReports.Label
    Private Line1 As DataDynamics.ActiveReports.Line
    Private Label19 As DataDynamics.ActiveReports.Label
    Private lblSUMKEY As DataDynamics.ActiveReports.Label
    Private lblH1 As DataDynamics.ActiveReports.Label
    Private lblH2 As DataDynamics.ActiveReports.Label
    Private lblH3 As DataDynamics.ActiveReports.Label
    Private lblH4 As DataDynamics.ActiveReports.Label
    Private lblH5 As DataDynamics.ActiveReports.Label
    Private lblH6 As DataDynamics.ActiveReports.Label
    Private lbl1 As DataDynamics.ActiveReports.Label
    Private lbl2 As DataDynamics.ActiveReports.Label
    Private lbl3 As DataDynamics.ActiveReports.Label
    Private lbl4 As DataDynamics.ActiveReports.Label
    Private lbl5 As DataDynamics.ActiveReports.Label
    Private lbl6 As DataDynamics.ActiveReports.Label
    Private lbl1Kara As DataDynamics.ActiveReports.Label
    Private lbl2Kara As DataDynamics.ActiveReports.Label
    Private lbl4Kara As DataDynamics.ActiveReports.Label
    Private lbl3Kara As DataDynamics.ActiveReports.Label
    Private lbl1From As DataDynamics.ActiveReports.Label
    Private lbl1To As DataDynamics.ActiveReports.Label
    Private lbl2From As DataDynamics.ActiveReports.Label
    Private lbl2To As DataDynamics.ActiveReports.Label
    Private lbl3From As DataDynamics.ActiveReports.Label
    Private lbl4From As DataDynamics.ActiveReports.Label
    Private lbl3To As DataDynamics.ActiveReports.Label
    Private lbl4To As DataDynamics.ActiveReports.Label
    Private lbl5Kara As DataDynamics.ActiveReports.Label
    Private lbl6Kara As DataDynamics.ActiveReports.Label
    Private lbl5From As DataDynamics.ActiveReports.Label
    Private lbl6From As DataDynamics.ActiveReports.Label
    Private lbl5To As DataDynamics.ActiveReports.Label
    Private lbl6To As DataDynamics.ActiveReports.Label
    Private lbl7 As DataDynamics.ActiveReports.Label
    Private lbl8 As DataDynamics.ActiveReports.Label
    Private lbl7Kara As DataDynamics.ActiveReports.Label
    Private lbl8Kara As DataDynamics.ActiveReports.Label
    Private lbl7From As DataDynamics.ActiveReports.Label
    Private lbl8From As DataDynamics.ActiveReports.Label
    Private lbl7To As DataDynamics.ActiveReports.Label
    Private lbl8To As DataDynamics.ActiveReports.Label
    Private lbl9 As DataDynamics.ActiveReports.Label
    Private lbl10 As DataDynamics.ActiveReports.Label
    Private lbl9Kara As DataDynamics.ActiveReports.Label
    Private lbl9From As DataDynamics.ActiveReports.Label
    Private lbl10From As DataDynamics.ActiveReports.Label
    Private lbl9To As DataDynamics.ActiveReports.Label
    Private lbl10To As DataDynamics.ActiveReports.Label
    Private lbl10Kara As DataDynamics.ActiveReports.Label
    Private LineHead As DataDynamics.ActiveReports.Line
    Private lbl12 As DataDynamics.ActiveReports.Label
    Private lbl11 As DataDynamics.ActiveReports.Label
    Private lbl13 As DataDynamics.ActiveReports.Label
    Private lblH7 As DataDynamics.ActiveReports.Label
    Private lblH8 As DataDynamics.ActiveReports.Label
    Private lblH9 As DataDynamics.ActiveReports.Label
    Private lblREGNO As DataDynamics.ActiveReports.Label
    Private lblNM As DataDynamics.ActiveReports.Label
    Private lblDENP As DataDynamics.ActiveReports.Label
    Private lblJAN As DataDynamics.ActiveReports.Label
    Private lblTANTONM As DataDynamics.ActiveReports.Label
    Private lblMASTER_BAIKA As DataDynamics.ActiveReports.Label
    Private lblBAIKA As DataDynamics.ActiveReports.Label
    Private lblTANTO As DataDynamics.ActiveReports.Label
    Private lblDATAKEY As DataDynamics.ActiveReports.Label
    Private Line2 As DataDynamics.ActiveReports.Line

    ''' <summary>
    ''' Loads the layout from the embedded resource and binds each field to a section control by its
    ''' position. The index order must match the control order in the .rpx file, because a reordered
    ''' layout puts the wrong control in a field or fails the cast.
    ''' </summary>
    Public Sub InitializeReport()
        Me.LoadLayout(Me.GetType, "MT0527.RptMT0527_Out.rpx")
        Me.PageHeader = CType(Me.Sections("PageHeader"), DataDynamics.ActiveReports.PageHeader)
        Me.GrpHTENPO = CType(Me.Sections("GrpHTENPO"), DataDynamics.ActiveReports.GroupHeader)
        Me.Detail = CType(Me.Sections("Detail"), DataDynamics.ActiveReports.Detail)
        Me.GrpFTENPO = CType(Me.Sections("GrpFTENPO"), DataDynamics.ActiveReports.GroupFooter)
        Me.PageFooter = CType(Me.Sections("PageFooter"), DataDynamics.ActiveReports.PageFooter)
        ' Page header controls sit at indexes 0 to 11, group header controls at 0 to 55, detail
        ' controls at 0 to 8, and the group footer line at 0.
        Me.txtHead = CType(Me.PageHeader.Controls(0), DataDynamics.ActiveReports.TextBox)
        Me.Label1 = CType(Me.PageHeader.Controls(1), DataDynamics.ActiveReports.Label)
        Me.Label3 = CType(Me.PageHeader.Controls(2), DataDynamics.ActiveReports.Label)
        Me.Label4 = CType(Me.PageHeader.Controls(3), DataDynamics.ActiveReports.Label)
        Me.txtPGMID = CType(Me.PageHeader.Controls(4), DataDynamics.ActiveReports.TextBox)
        Me.txtVer = CType(Me.PageHeader.Controls(5), DataDynamics.ActiveReports.TextBox)
        Me.txtSEQ = CType(Me.PageHeader.Controls(6), DataDynamics.ActiveReports.TextBox)
        Me.lblDATE = CType(Me.PageHeader.Controls(7), DataDynamics.ActiveReports.Label)
        Me.txtPage = CType(Me.PageHeader.Controls(8), DataDynamics.ActiveReports.TextBox)
        Me.txtTotalPage = CType(Me.PageHeader.Controls(9), DataDynamics.ActiveReports.TextBox)
        Me.Label5 = CType(Me.PageHeader.Controls(10), DataDynamics.ActiveReports.Label)
        Me.Label6 = CType(Me.PageHeader.Controls(11), DataDynamics.ActiveReports.Label)
        Me.Line1 = CType(Me.GrpHTENPO.Controls(0), DataDynamics.ActiveReports.Line)
        Me.Label19 = CType(Me.GrpHTENPO.Controls(1), DataDynamics.ActiveReports.Label)
        Me.lblSUMKEY = CType(Me.GrpHTENPO.Controls(2), DataDynamics.ActiveReports.Label)
        Me.lblH1 = CType(Me.GrpHTENPO.Controls(3), DataDynamics.ActiveReports.Label)
        Me.lblH2 = CType(Me.GrpHTENPO.Controls(4), DataDynamics.ActiveReports.Label)
        Me.lblH3 = CType(Me.GrpHTENPO.Controls(5), DataDynamics.ActiveReports.Label)
        Me.lblH4 = CType(Me.GrpHTENPO.Controls(6), DataDynamics.ActiveReports.Label)
        Me.lblH5 = CType(Me.GrpHTENPO.Controls(7), DataDynamics.ActiveReports.Label)
        Me.lblH6 = CType(Me.GrpHTENPO.Controls(8), DataDynamics.ActiveReports.Label)
        Me.lbl1 = CType(Me.GrpHTENPO.Controls(9), DataDynamics.ActiveReports.Label)
        Me.lbl2 = CType(Me.GrpHTENPO.Controls(10), DataDynamics.ActiveReports.Label)
        Me.lbl3 = CType(Me.GrpHTENPO.Controls(11), DataDynamics.ActiveReports.Label)
        Me.lbl4 = CType(Me.GrpHTENPO.Controls(12), DataDynamics.ActiveReports.Label)
        Me.lbl5 = CType(Me.GrpHTENPO.Controls(13), DataDynamics.ActiveReports.Label)
        Me.lbl6 = CType(Me.GrpHTENPO.Controls(14), DataDynamics.ActiveReports.Label)
        Me.lbl1Kara = CType(Me.GrpHTENPO.Controls(15), DataDynamics.ActiveReports.Label)
        Me.lbl2Kara = CType(Me.GrpHTENPO.Controls(16), DataDynamics.ActiveReports.Label)
        Me.lbl4Kara = CType(Me.GrpHTENPO.Controls(17), DataDynamics.ActiveReports.Label)
        Me.lbl3Kara = CType(Me.GrpHTENPO.Controls(18), DataDynamics.ActiveReports.Label)
        Me.lbl1From = CType(Me.GrpHTENPO.Controls(19), DataDynamics.ActiveReports.Label)
        Me.lbl1To = CType(Me.GrpHTENPO.Controls(20), DataDynamics.ActiveReports.Label)
        Me.lbl2From = CType(Me.GrpHTENPO.Controls(21), DataDynamics.ActiveReports.Label)
        Me.lbl2To = CType(Me.GrpHTENPO.Controls(22), DataDynamics.ActiveReports.Label)
        Me.lbl3From = CType(Me.GrpHTENPO.Controls(23), DataDynamics.ActiveReports.Label)
        Me.lbl4From = CType(Me.GrpHTENPO.Controls(24), DataDynamics.ActiveReports.Label)
        Me.lbl3To = CType(Me.GrpHTENPO.Controls(25), DataDynamics.ActiveReports.Label)
        Me.lbl4To = CType(Me.GrpHTENPO.Controls(26), DataDynamics.ActiveReports.Label)
        Me.lbl5Kara = CType(Me.GrpHTENPO.Controls(27), DataDynamics.ActiveReports.Label)
        Me.lbl6Kara = CType(Me.GrpHTENPO.Controls(28), DataDynamics.ActiveReports.Label)
        Me.lbl5From = CType(Me.GrpHTENPO.Controls(29), DataDynamics.ActiveReports.Label)
        Me.lbl6From = CType(Me.GrpHTENPO.Controls(30), DataDynamics.ActiveReports.Label)
        Me.lbl5To = CType(Me.GrpHTENPO.Controls(31), DataDynamics.ActiveReports.Label)
        Me.lbl6To = CType(Me.GrpHTENPO.Controls(32), DataDynamics.ActiveReports.Label)
        Me.lbl7 = CType(Me.GrpHTENPO.Controls(33), DataDynamics.ActiveReports.Label)
        Me.lbl8 = CType(Me.GrpHTENPO.Controls(34), DataDynamics.ActiveReports.Label)
        Me.lbl7Kara = CType(Me.GrpHTENPO.Controls(35), DataDynamics.ActiveReports.Label)
        Me.lbl8Kara = CType(Me.GrpHTENPO.Controls(36), DataDynamics.ActiveReports.Label)
        Me.lbl7From = CType(Me.GrpHTENPO.Controls(37), DataDynamics.ActiveReports.Label)
        Me.lbl8From = CType(Me.GrpHTENPO.Controls(38), DataDynamics.ActiveReports.Label)
        Me.lbl7To = CType(Me.GrpHTENPO.Controls(39), DataDynamics.ActiveReports.Label)
        Me.lbl8To = CType(Me.GrpHTENPO.Controls(40), DataDynamics.ActiveReports.Label)
        Me.lbl9 = CType(Me.GrpHTENPO.Controls(41), DataDynamics.ActiveReports.Label)
        Me.lbl10 = CType(Me.GrpHTENPO.Controls(42), DataDynamics.ActiveReports.Label)
        Me.lbl9Kara = CType(Me.GrpHTENPO.Controls(43), DataDynamics.ActiveReports.Label)
        Me.lbl9From = CType(Me.GrpHTENPO.Controls(44), DataDynamics.ActiveReports.Label)
        Me.lbl10From = CType(Me.GrpHTENPO.Controls(45), DataDynamics.ActiveReports.Label)
        Me.lbl9To = CType(Me.GrpHTENPO.Controls(46), DataDynamics.ActiveReports.Label)
        Me.lbl10To = CType(Me.GrpHTENPO.Controls(47), DataDynamics.ActiveReports.Label)
        Me.lbl10Kara = CType(Me.GrpHTENPO.Controls(48), DataDynamics.ActiveReports.Label)
        Me.LineHead = CType(Me.GrpHTENPO.Controls(49), DataDynamics.ActiveReports.Line)
        Me.lbl12 = CType(Me.GrpHTENPO.Controls(50), DataDynamics.ActiveReports.Label)
        Me.lbl11 = CType(Me.GrpHTENPO.Controls(51), DataDynamics.ActiveReports.Label)
        Me.lbl13 = CType(Me.GrpHTENPO.Controls(52), DataDynamics.ActiveReports.Label)
        Me.lblH7 = CType(Me.GrpHTENPO.Controls(53), DataDynamics.ActiveReports.Label)
        Me.lblH8 = CType(Me.GrpHTENPO.Controls(54), DataDynamics.ActiveReports.Label)
        Me.lblH9 = CType(Me.GrpHTENPO.Controls(55), DataDynamics.ActiveReports.Label)
        Me.lblREGNO = CType(Me.Detail.Controls(0), DataDynamics.ActiveReports.Label)
        Me.lblNM = CType(Me.Detail.Controls(1), DataDynamics.ActiveReports.Label)
        Me.lblDENP = CType(Me.Detail.Controls(2), DataDynamics.ActiveReports.Label)
        Me.lblJAN = CType(Me.Detail.Controls(3), DataDynamics.ActiveReports.Label)
        Me.lblTANTONM = CType(Me.Detail.Controls(4), DataDynamics.ActiveReports.Label)
        Me.lblMASTER_BAIKA = CType(Me.Detail.Controls(5), DataDynamics.ActiveReports.Label)
        Me.lblBAIKA = CType(Me.Detail.Controls(6), DataDynamics.ActiveReports.Label)
        Me.lblTANTO = CType(Me.Detail.Controls(7), DataDynamics.ActiveReports.Label)
        Me.lblDATAKEY = CType(Me.Detail.Controls(8), DataDynamics.ActiveReports.Label)
        Me.Line2 = CType(Me.GrpFTENPO.Controls(0), DataDynamics.ActiveReports.Line)
    End Sub
#End Region

    ''' <summary>
    ''' Runs once before any FetchData. It lays out the header, declares every field that FetchData
    ''' later fills, and sets the values that stay the same for the whole run.
    ''' </summary>
    Private Sub RptMT0527_Out_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DataInitialize

        ' In total-page-only mode, the page-number box and its label are hidden and Label6 moves
        ' to x = 9.66 in. txtTotalPage then sums over the whole report instead of per page.
        If gintIniTotalPage = 1 Then
            Label6.Left = 9.66!
            txtTotalPage.SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.All
            txtPage.Visible = False
            Label5.Visible = False
        End If

        ' The search-condition and heading labels are filled before any row is fetched, so every
        ' group header shows them.
        Call sub検索条件設定処理()

        ' Field names must be added here before FetchData assigns their values. The detail and
        ' header controls read them by these names.
        GrpFTENPO.Visible = True
        Me.Fields.Add("PGMID")
        Me.Fields.Add("VER")
        Me.Fields.Add("SEQ")
        Me.Fields.Add("DATE")
        Me.Fields.Add("TITLE")
        Me.Fields.Add("SUMKEY")
        Me.Fields.Add("DATAKEY")
        Me.Fields.Add("REGNO")
        Me.Fields.Add("DENP")
        Me.Fields.Add("TANTO")
        Me.Fields.Add("TANTONM")
        Me.Fields.Add("JAN")
        Me.Fields.Add("NM")
        Me.Fields.Add("BAIKA")
        Me.Fields.Add("MASTER_BAIKA")
        ' Restarts the shading counter so the first detail row is white.
        i = 0
        Me.Fields("TITLE").Value = gHeaderTitle
        Me.Fields("PGMID").Value = gstrPGMID
        Me.Fields("VER").Value = gstrVER
        ' The print sequence number shows without leading zeros, so 42 prints as "42" and 0 prints
        ' as "0".
        Me.Fields("SEQ").Value = Format(gobjCommDB.mintPrintSEQ_999, "#######0")
        ' The print timestamp is taken once, so every page shows the same time.
        Me.Fields("DATE").Value = Format(Now, "印字日時 : yyyy年MM月dd日 HH:mm:ss")

        '（ラジオボックス表示）------------------------------------
        Select Case gintRbn1_Type
            ' The caption names the grouping key: the store for type 1 and the date for type 2.
            ' Any other value leaves the layout's text in place.
            Case 1
                Label19.Text = "店舗："
            Case 2
                Label19.Text = "日付："
        End Select

        ''プログレスバーの最大値を設定

        gcntFP.mcntFPintPbar(0) = mintDetailMax

    End Sub

    ''' <summary>
    ''' Supplies one row per call. Setting EOF to True ends the detail pass.
    ''' </summary>
    Private Sub RptMT0527_Out_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles MyBase.FetchData
        ' With mintDetailMax = 3, rows 0, 1 and 2 are fetched, and the fourth call ends the pass.
        ' An empty table ends it on the first call, so no detail rows print.
        If mintI > mintDetailMax - 1 Then
            eArgs.EOF = True
        Else
            ' The row is indexed by the cursor, so rows print in table order. Groups are only
            ' contiguous if gDBTableM is already ordered by the grouping key.
            mRow_M = gDBTableM.Rows(mintI)
            '（ラジオボックス表示）------------------------------------
            Select Case gintRbn1_Type
                ' In type 1, the store (number and name) is the grouping key and the date is the
                ' detail key. Type 2 swaps the two, so one format routine serves both groupings.
                Case 1
                    Me.Fields("SUMKEY").Value = Format(mRow_M("TENPO"), "####0") & " " & FncTenpo_Nm_Get(mRow_M("TENPO"))
                    ' Pattern "0000/00/00" splits an eight-digit number four, two and two with
                    ' slashes, so 12345678 prints as "1234/56/78".
                    Me.Fields("DATAKEY").Value = Format(mRow_M("S_DATE"), "0000/00/00")
                Case 2
                    Me.Fields("SUMKEY").Value = Format(mRow_M("S_DATE"), "0000/00/00")
                    Me.Fields("DATAKEY").Value = Format(mRow_M("TENPO"), "####0") & " " & FncTenpo_Nm_Get(mRow_M("TENPO"))
            End Select
            ' In these numeric patterns, "#" drops leading zeros and the final "0" keeps one
            ' digit, so a register value of 7 prints as "7" and 0 prints as "0".
            Me.Fields("REGNO").Value = Format(mRow_M("REGNO"), "###0")
            Me.Fields("DENP").Value = Format(mRow_M("DENP"), "#######0")
            Me.Fields("TANTO").Value = Format(mRow_M("TANTO"), "####0")
            ' The staff name is looked up from the staff code of the same row.
            Me.Fields("TANTONM").Value = fncTANTO_Nm_Get(mRow_M("TANTO"))
            Me.Fields("JAN").Value = Format(mRow_M("JAN"), "############0")

            ' --------------------------------------------------------
            ' 商品名取得処理
            ' --------------------------------------------------------
            ReDim gobjSyohn.mudtSYOHN(0)
            ' The product lookup takes a one-element array. Slot 0 is loaded with the company, the
            ' store of this row and the JAN code as the search key.
            With gobjSyohn
                With .mudtSYOHN(0)
                    .mintKAISYA = gintIni会社
                    .mintTENPO = mRow_M("TENPO")
                    .mlngCD = mRow_M("JAN")
                End With
            End With
            If gobjSyohn.fnc商品_get Then
                ' On a successful lookup, the name comes from slot 0.
                Me.Fields("NM").Value = gobjSyohn.mudtSYOHN(0).mstrNM
            Else
                With gobjCommDB
                    ' When the product is not found, message 87 is used as the name text. If that
                    ' message cannot be read either, the NM field is not assigned on this call.
                    If .FncGET_MSG(87, 87) = True Then
                        Me.Fields("NM").Value = .mstrMsg_1
                    End If
                End With
            End If

            ' Prices use thousands separators, so 1234567 prints as "1,234,567" and 0 prints as
            ' "0".
            Me.Fields("MASTER_BAIKA").Value = Format(mRow_M("MASTER_BAIKA"), "###,##0")
            Me.Fields("BAIKA").Value = Format(mRow_M("BAIKA"), "###,##0")
            ' The cursor moves on only after every field is set, so the progress bar shows
            ' completed rows, going from 1 up to mintDetailMax.
            mintI += 1
            gcntFP.mcntFPintPbar(1) = mintI
            gcntFP.cntsubFP_Disp(6)
            eArgs.EOF = False

        End If

    End Sub

    ''' <summary>
    ''' Runs for each detail row as it is laid out. It adds a document-map entry and sets the row's
    ''' shading.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        '（ラジオボックス表示）------------------------------------
        Select Case gintRbn1_Type
            Case 1
                ' The backslashes split the bookmark into nested levels: grouping key, then detail
                ' key, then register, then slip number. The level labels follow the grouping that
                ' gintRbn1_Type chooses.
                Detail.AddBookmark("(" & "店舗：" & Me.lblSUMKEY.Text & ")" & "\" & "(" & "売上日付：" & Me.lblDATAKEY.Text & ")" & "\" & "(" & "Reg：" & Me.lblREGNO.Text & ")" & "\" & "(" & "伝票番号：" & Me.lblDENP.Text & ")")
            Case 2
                Detail.AddBookmark("(" & "売上日付：" & Me.lblSUMKEY.Text & ")" & "\" & "(" & "店舗：" & Me.lblDATAKEY.Text & ")" & "\" & "(" & "Reg：" & Me.lblREGNO.Text & ")" & "\" & "(" & "伝票番号：" & Me.lblDENP.Text & ")")
        End Select
        '奇数行・偶数行で背景色を設定する
        If i Mod 2 = 0 Then
            ' Rows alternate white and whitesmoke. Counting from the reset, rows 1, 2 and 3 print
            ' as white, whitesmoke and white.
            Detail.BackColor = Color.White
        Else
            Detail.BackColor = Color.WhiteSmoke
        End If
        ' The increment comes after the colour choice, so the first row after a reset uses i = 0.
        i += 1
    End Sub

    ''' <summary>
    ''' Resetting here makes each group's first detail row white, whatever the parity of the
    ''' previous group.
    ''' </summary>
    Private Sub GrpFTENPO_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrpFTENPO.Format
        i = 0
    End Sub

    ''' <summary>
    ''' Collects the active search conditions, orders them by display position, writes the first two
    ''' into the group header labels, and then sets the radio caption and the column headings.
    ''' </summary>
    Private Sub sub検索条件設定処理()
        Dim dtbTitle As DataTable = New DataTable
        'ソート後格納用変数
        Dim dtbSort As DataTable
        ' Sorting on POSY puts the conditions in the order of their on-screen vertical position.
        Dim sortExpression As String = " POSY "
        Dim intMax As Integer
        Call subdtbTitle_New_Set(dtbTitle)

        ' intMax starts at -1 and Sub検索条件格納 adds 1 per stored row. It ends as the last row index,
        ' and stays -1 when nothing is stored.
        intMax = -1
        Call Sub検索条件格納(dtbTitle, intMax)

        Dim dataView As DataView = dtbTitle.DefaultView
        ' Clone copies only the columns, so the sorted rows can be imported into an empty table of
        ' the same shape.
        dtbSort = dtbTitle.Clone()  '空テーブルを作成

        dataView.Sort = sortExpression  'DataViewをソート

        ' Rows are imported in the order of the sorted view, so index 0 in dtbSort is the
        ' condition with the lowest POSY.
        For Each row As DataRowView In dataView
            dtbSort.ImportRow(row.Row)
        Next

        '一端全てクリア
        dtbTitle.Clear()

        dtbTitle = dtbSort

        ' intMax still matches the row count because sorting neither adds nor removes rows.
        Call Sub検索条件設定(dtbTitle, intMax)
        dtbTitle = Nothing

        ' Entry 1 with flag 1 shows the group box name followed by the option text that
        ' gintRbn1_Type selects.
        If gudtラジオボックス項目Data(C_ラジオ1).mintFlag = 1 Then
            ' lbl11 only becomes visible when radio entry 1 has flag 1. Its text joins the group
            ' box name, two spaces and the option caption for the current type.
            Me.lbl11.Visible = True
            Select Case gintRbn1_Type
                Case 1
                    Me.lbl11.Text = gudtラジオボックス項目Data(C_ラジオ1).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(C_ラジオ1).mstrchkNm1
                Case 2
                    Me.lbl11.Text = gudtラジオボックス項目Data(C_ラジオ1).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(C_ラジオ1).mstrchkNm2
            End Select
        End If
        '（ラジオボックス表示）------------------------------------
        Select Case gintRbn1_Type
            ' The first heading switches between two header names by grouping type. The remaining
            ' headings are fixed.
            Case 1
                Me.lblH1.Text = gudt帳票ヘッダー項目Data(C_ヘッダー1).mstrHeaderNm2
            Case 2
                Me.lblH1.Text = gudt帳票ヘッダー項目Data(C_ヘッダー1).mstrHeaderNm1
        End Select

        Me.lblH2.Text = gudt帳票ヘッダー項目Data(C_ヘッダー1).mstrHeaderNm3
        Me.lblH3.Text = gudt帳票ヘッダー項目Data(C_ヘッダー1).mstrHeaderNm4
        Me.lblH4.Text = gudt帳票ヘッダー項目Data(C_ヘッダー1).mstrHeaderNm5
        Me.lblH5.Text = gudt帳票ヘッダー項目Data(C_ヘッダー1).mstrHeaderNm6
        Me.lblH6.Text = gudt帳票ヘッダー項目Data(C_ヘッダー1).mstrHeaderNm7

        Me.lblH7.Text = gudt帳票ヘッダー項目Data(C_ヘッダー1).mstrHeaderNm8
        Me.lblH8.Text = gudt帳票ヘッダー項目Data(C_ヘッダー1).mstrHeaderNm9
        Me.lblH9.Text = gudt帳票ヘッダー項目Data(C_ヘッダー1).mstrHeaderNm10

    End Sub

    ''' <summary>
    ''' Defines the condition table's columns. Rows made by NewRow start with "" or 0, so a row
    ''' whose TO branch is skipped keeps TOFLAG 0 and shows no upper bound.
    ''' </summary>
    Private Sub subdtbTitle_New_Set(ByRef dtbtitle As DataTable)
        dtbtitle.Clear()
        dtbtitle.Columns.Add("NAME", GetType(String))
        dtbtitle.Columns.Add("POSY", GetType(Integer))
        dtbtitle.Columns.Add("FROM", GetType(String))
        ' The column is named "To", but the code elsewhere writes "TO". DataTable column lookup
        ' falls back to a case-insensitive match, so both names reach this column.
        dtbtitle.Columns.Add("To", GetType(String))
        dtbtitle.Columns.Add("TOFLAG", GetType(Integer))

        dtbtitle.Columns("NAME").DefaultValue = ""
        dtbtitle.Columns("POSY").DefaultValue = 0
        dtbtitle.Columns("FROM").DefaultValue = ""
        dtbtitle.Columns("To").DefaultValue = ""
        dtbtitle.Columns("TOFLAG").DefaultValue = 0

    End Sub

    ''' <summary>
    ''' Adds one row per active condition for the store and date entries of the print-range form,
    ''' taking values from that form's text boxes. intJ is passed by reference and counts the rows
    ''' added.
    ''' </summary>
    Private Sub Sub検索条件格納(ByRef dtbTitle As DataTable, ByRef intJ As Integer)

        Dim drowTitle As DataRow

        ' All 28 entries are visited, but only the store and date cases add rows.
        For intI As Integer = 1 To 28
            With gFrmプリント範囲
                Select Case intI
                    Case C_店舗
                        ' A store row is added when the store entry has flag 1 or a specific store
                        ' is configured (gintIni処理店舗 other than 99999). An upper bound is stored
                        ' only in the 99999 case.
                        If .gudt項目Data(intI).mintFlag = 1 Or gintIni処理店舗 <> 99999 Then
                            intJ += 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(intI).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txt店舗From.Text
                            If gintIni処理店舗 = 99999 Then
                                drowTitle("TO") = gFrmプリント範囲.txt店舗To.Text
                                drowTitle("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            End If
                            dtbTitle.Rows.Add(drowTitle)
                        End If
                        ' Flag 10 adds a separate row whose range text is "自由選択" with no upper
                        ' bound. If a store is also configured, this entry adds two rows.
                        If .gudt項目Data(intI).mintFlag = 10 Then
                            intJ += 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(intI).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            drowTitle("FROM") = "自由選択"
                            drowTitle("TO") = ""
                            drowTitle("TOFLAG") = 0
                            dtbTitle.Rows.Add(drowTitle)
                        End If
                    Case C_日付
                        ' A date row needs flag 1. Its upper bound is stored only when the form's
                        ' date-to box is visible.
                        If .gudt項目Data(intI).mintFlag = 1 Then
                            intJ += 1
                            drowTitle = dtbTitle.NewRow
                            drowTitle("POSY") = .gudt項目Data(intI).mintPosY
                            drowTitle("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            drowTitle("FROM") = gFrmプリント範囲.txt日付From.Text
                            If gFrmプリント範囲.txt日付To.Visible = True Then
                                drowTitle("TO") = gFrmプリント範囲.txt日付To.Text
                                drowTitle("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            End If
                            dtbTitle.Rows.Add(drowTitle)
                        End If
                End Select
            End With
        Next

    End Sub
    ''' <summary>
    ''' Shows the sorted conditions in the group header. Only indexes 0 and 1 are written, so any
    ''' rows beyond the second are not displayed.
    ''' </summary>
    Private Sub Sub検索条件設定(ByVal dtbTitle As DataTable, ByVal intmax As Integer)
        Dim dtbrow As DataRow
        Dim intJ As Integer
        With dtbTitle
            ' When intmax is -1 the loop body never runs, and the condition labels keep their
            ' layout visibility.
            For intJ = 0 To intmax
                dtbrow = .Rows(intJ)
                Select Case intJ
                    Case 0
                        ' The range separator and the upper-bound label appear only when TOFLAG is
                        ' 1. Otherwise only the name and the lower bound are shown.
                        If CInt(dtbrow("TOFLAG")) = 1 Then
                            Me.lbl1Kara.Visible = True
                            Me.lbl1To.Visible = True
                            Me.lbl1To.Text = dtbrow("TO")
                        End If
                        Me.lbl1.Visible = True
                        Me.lbl1From.Visible = True
                        Me.lbl1.Text = dtbrow("NAME")
                        Me.lbl1From.Text = dtbrow("FROM")
                    Case 1
                        If CInt(dtbrow("TOFLAG")) = 1 Then
                            Me.lbl2Kara.Visible = True
                            Me.lbl2To.Visible = True
                            Me.lbl2To.Text = dtbrow("TO")
                        End If
                        Me.lbl2.Visible = True
                        Me.lbl2From.Visible = True
                        Me.lbl2.Text = dtbrow("NAME")
                        Me.lbl2From.Text = dtbrow("FROM")
                End Select
            Next
        End With

    End Sub

End Class
