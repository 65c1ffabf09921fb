Namespace clsCommDB

    ''' <summary>共通クラス: 初期設定、ＤＢ接続、メッセージ、ログ、書出しファイルの選択</summary>
    Public Class mclsCommDB

        ''' <summary>INI\初期設定.xml の内容</summary>
        Public Structure CfgData
            ''' <summary>
            ''' All settings are strings except Xml実行チェック. XmlSerializer matches XML element names
            ''' to these field names. Callers convert numeric settings with CInt or CLng.
            ''' </summary>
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
            Public Xml実行チェック As Boolean
            Public XmlSuperPassWord As String
            Public XmlPrintNo As String
            Public Xml検索 As String
            Public Xml処理店舗 As String
            Public Xmlプリンター As String
            Public Xml週開始曜日 As String
            Public Xml下代表示 As String
            Public XmlTotalPage As String
        End Structure

        ''' <summary>
        ''' Filled by pfc共通開始 and written back, all fields together, by psb共通終了.
        ''' </summary>
        Public Xml初期設定 As CfgData
        ''' <summary>
        ''' The base folder for the INI folder and for relative log paths. It must be set before
        ''' pfc共通開始.
        ''' </summary>
        Public mstrPATH As String = ""
        Public mcnnMate As New OracleConnection
        ''' <summary>
        ''' The database server's date as a yyyyMMdd integer, filled by pfcGetSysdate.
        ''' mintSYSDATE_Time holds the time as HHmmss.
        ''' </summary>
        Public mintSYSDATE As Integer
        Public mintSYSDATE_Time As Integer
        Public mstrMsg_1 As String = ""
        ''' <summary>印刷連番 1～999: 帳票ごとに次の番号、開始は XmlPrintNo、終了時にそこへ戻す</summary>
        Public mintPrintSEQ_999 As Integer

        Public mstrCSV_Write_Title As String = ""
        Public mstrCSV_Write_Path As String = ""
        Public mstrCSV_Write_Name As String = ""
        Public mstrCSV_Write_Filter As String = ""
        Public mstrCSV_Write_Filter_Chk As String = ""
        Public mstrCSV_Write_File_Name As String = ""
        ''' <summary>0 選択, 1 キャンセル, 2 拡張子違い, 9 エラー</summary>
        Public mintCSV_Write_Status As Integer

        Private ReadOnly mSJIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Private ReadOnly mSerializer As New System.Xml.Serialization.XmlSerializer(GetType(CfgData))

        Private ReadOnly Property mstrCfgFile As String
            Get
                Return mstrPATH & "\INI\初期設定.xml"
            End Get
        End Property

        Public Function pfc共通開始(ByVal objForm As Form) As Boolean
            Try
                ' Any read or parse failure, or a non-numeric XmlPrintNo, is logged and returns
                ' False.
                Using sr As New StreamReader(mstrCfgFile, mSJIS)
                    Xml初期設定 = CType(mSerializer.Deserialize(sr), CfgData)
                End Using
                mintPrintSEQ_999 = CInt(Xml初期設定.XmlPrintNo)
                Return True
            Catch ex As Exception
                psbログ出力ERR("pfc共通開始", mstrCfgFile, ex)
                Return False
            End Try
        End Function

        Public Function pfcDBOpen() As Boolean
            Try
                ' Each call replaces the connection object with a new one built from the
                ' configured connection string.
                mcnnMate = New OracleConnection(Xml初期設定.Xmlオラクル)
                mcnnMate.Open()
                Return True
            Catch ex As Exception
                psbログ出力ERR("pfcDBOpen", "", ex)
                Return False
            End Try
        End Function

        Public Sub pfcGetSysdate()
            ' Uses the server clock rather than the local one. Both values come from the single
            ' DUAL row.
            Dim dtb As DataTable = fncSelect(mcnnMate, "SELECT TO_CHAR(CURRENT_TIMESTAMP, 'YYYYMMDD') D, TO_CHAR(CURRENT_TIMESTAMP, 'HH24MISS') T FROM DUAL")
            mintSYSDATE = CInt(dtb.Rows(0)("D"))
            mintSYSDATE_Time = CInt(dtb.Rows(0)("T"))
        End Sub

        ''' <summary>MSGM の番号 intFrom～intTo の最初の文言を mstrMsg_1 へ。</summary>
        Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
            ' ORDER BY NO makes the lowest number in the range win. When no row is found,
            ' mstrMsg_1 keeps its previous text.
            Dim dtb As DataTable = fncSelect(mcnnMate, "SELECT MSG FROM MSGM WHERE NO BETWEEN :p1 AND :p2 ORDER BY NO", intFrom, intTo)
            If dtb.Rows.Count = 0 Then Return False
            mstrMsg_1 = dtb.Rows(0)("MSG").ToString()
            Return True
        End Function

        Public Sub psbログ出力(ByVal strMsg As String)
            ' `"" &` turns a missing setting into "" so Path.Combine does not throw. An absolute
            ' XmlLOG_PATH overrides mstrPATH. One file is kept per day, named "MT" + yyyyMMdd +
            ' ".log".
            Dim strDir As String = Path.Combine(mstrPATH, "" & Xml初期設定.XmlLOG_PATH)
            File.AppendAllText(Path.Combine(strDir, "MT" & Format(Now, "yyyyMMdd") & ".log"), Format(Now, "yyyy/MM/dd HH:mm:ss") & "," & strMsg & vbCrLf)
        End Sub

        Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strMsg As String, ByVal ex As Exception)
            ' Example: psbログ出力ERR("pfcDBOpen", "", ex) writes "ERR,pfcDBOpen,," followed by
            ' ex.Message.
            psbログ出力("ERR," & strPGMID & "," & strMsg & If(ex Is Nothing, "", "," & ex.Message))
        End Sub

        Public Sub psb共通終了()
            ' The whole structure is serialized over the file, so in-memory changes to any setting
            ' are saved too, not only the print number.
            Xml初期設定.XmlPrintNo = CStr(mintPrintSEQ_999)
            Using sw As New StreamWriter(mstrCfgFile, False, mSJIS)
                mSerializer.Serialize(sw, Xml初期設定)
            End Using
        End Sub

        ''' <summary>保存ダイアログで書出しファイルを選ぶ。結果は mintCSV_Write_Status。</summary>
        Public Sub pfcCSV_Write_Main()
            Try
                Using dlg As New SaveFileDialog
                    dlg.Title = mstrCSV_Write_Title
                    dlg.InitialDirectory = mstrCSV_Write_Path
                    dlg.FileName = mstrCSV_Write_Name
                    dlg.Filter = mstrCSV_Write_Filter
                    If dlg.ShowDialog() <> DialogResult.OK Then
                        mintCSV_Write_Status = 1
                    ElseIf Not dlg.FileName.EndsWith(mstrCSV_Write_Filter_Chk, StringComparison.OrdinalIgnoreCase) Then
                        mintCSV_Write_Status = 2
                    Else
                        mstrCSV_Write_File_Name = dlg.FileName
                        ' Remembers the chosen folder as the starting folder for the next call.
                        mstrCSV_Write_Path = Path.GetDirectoryName(dlg.FileName)
                        mintCSV_Write_Status = 0
                    End If
                End Using
            Catch ex As Exception
                psbログ出力ERR("pfcCSV_Write_Main", mstrCSV_Write_Name, ex)
                mintCSV_Write_Status = 9
            End Try
        End Sub

    End Class

    ''' <summary>共通クラスの SELECT: 値は :p1, :p2 … のパラメータで渡す。</summary>
    Public Module modCommSQL
        ''' <summary>
        ''' Values bind to :p1, :p2 … in the order passed. The connection must already be open, and
        ''' exceptions reach the caller. The reader is disposed after DataTable.Load copies the
        ''' rows.
        ''' </summary>
        Public Function fncSelect(ByVal cnn As OracleConnection, ByVal strSQL As String, ByVal ParamArray values() As Object) As DataTable
            Dim dtb As New DataTable
            Dim cmd As New OracleCommand(strSQL, cnn)
            For intI As Integer = 0 To values.Length - 1
                cmd.Parameters.Add(New OracleParameter("p" & (intI + 1), values(intI)))
            Next
            Using rdr As IDataReader = cmd.ExecuteReader()
                dtb.Load(rdr)
            End Using
            Return dtb
        End Function
    End Module

End Namespace
