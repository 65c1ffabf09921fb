' 共通のマスタクラス: 店舗、部門、システム、商品、担当者、名称

Namespace clsTENPO
    ''' <summary>
    ''' Holds only the connection and the common object. No query methods exist in this class.
    ''' </summary>
    Public Class mclsTENPO
        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
    End Class
End Namespace

Namespace clsBUMON
    Public Class mclsBUMON
        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
    End Class
End Namespace

Namespace clsSYSTM
    Public Class mclsSYSTM
        Public Structure Data
            Public mintKAISYA As Integer
            Public mstrNM As String
            Public mstrADDR1 As String
            Public mstrADDR2 As String
            Public mstrTEL As String
            Public mintHAJIME As Integer
            Public mintSIME As Integer
        End Structure

        Public mcnnMate As OracleConnection
        ''' <summary>
        ''' A single-element array. The caller sets mudtSYSTM(0).mintKAISYA before calling
        ''' fncシステム_get.
        ''' </summary>
        Public mudtSYSTM(0) As Data

        Public Sub subシステム_Clear_All()
            ' ReDim replaces the element, so mintKAISYA, mintHAJIME and mintSIME return to 0. The
            ' strings are then set to "" instead of Nothing.
            ReDim mudtSYSTM(0)
            With mudtSYSTM(0)
                .mstrNM = "" : .mstrADDR1 = "" : .mstrADDR2 = "" : .mstrTEL = ""
            End With
        End Sub

        ''' <summary>システムマスタ SYSTMM を mudtSYSTM(0).mintKAISYA で読む。</summary>
        Public Function fncシステム_get() As Boolean
            ' NVL turns a missing HAJIME or SIME into 0 so CInt does not fail on DBNull. A null NM
            ' or address becomes "" through ToString.
            Dim dtb As DataTable = clsCommDB.fncSelect(mcnnMate, "SELECT NM, ADDR1, ADDR2, TEL, NVL(HAJIME,0) HAJIME, NVL(SIME,0) SIME FROM SYSTMM WHERE KAISYA = :p1", mudtSYSTM(0).mintKAISYA)
            ' When no row is found, False is returned and the earlier field values stay as they
            ' were.
            If dtb.Rows.Count = 0 Then Return False
            With mudtSYSTM(0)
                .mstrNM = dtb.Rows(0)("NM").ToString()
                .mstrADDR1 = dtb.Rows(0)("ADDR1").ToString()
                .mstrADDR2 = dtb.Rows(0)("ADDR2").ToString()
                .mstrTEL = dtb.Rows(0)("TEL").ToString()
                .mintHAJIME = CInt(dtb.Rows(0)("HAJIME"))
                .mintSIME = CInt(dtb.Rows(0)("SIME"))
            End With
            Return True
        End Function
    End Class
End Namespace

Namespace clsSYOHN
    Public Class mclsSYOHN
        Public Structure Data
            Public mintKAISYA As Integer
            Public mintTENPO As Integer
            Public mlngCD As Long
            Public mstrNM As String
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        ''' <summary>0 以外: 商品マスタはこの店舗のものを読む（名称マスタ 999/40）</summary>
        Public mintSyohnTenpoLock As Integer
        Public mudtSYOHN(0) As Data

        ''' <summary>商品マスタ SYOHNM から mudtSYOHN(0) の商品名を読む。</summary>
        Public Function fnc商品_get() As Boolean
            With mudtSYOHN(0)
                ' A non-zero lock overrides the record's shop. For example, lock 5 with mintTENPO
                ' 12 reads shop 5.
                Dim intTenpo As Integer = If(mintSyohnTenpoLock <> 0, mintSyohnTenpoLock, .mintTENPO)
                Dim dtb As DataTable = clsCommDB.fncSelect(mcnnMate, "SELECT NM FROM SYOHNM WHERE KAISYA = :p1 AND TENPO = :p2 AND CD = :p3", .mintKAISYA, intTenpo, .mlngCD)
                ' On a miss, mstrNM keeps whatever it held before.
                If dtb.Rows.Count = 0 Then Return False
                .mstrNM = dtb.Rows(0)("NM").ToString()
            End With
            Return True
        End Function
    End Class
End Namespace

Namespace clsTANTO
    ''' <summary>
    ''' The caller must set mcnnMate, mintKAISYA and mlngCD before calling fncTANTO_Check.
    ''' </summary>
    Public Class mclsTANTO
        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mintKAISYA As Integer
        Public mlngCD As Long
        Public mstrTANTO_Name As String = ""

        ''' <summary>担当者マスタ TANTOM に mintKAISYA, mlngCD があれば名前を mstrTANTO_Name へ。</summary>
        Public Function fncTANTO_Check() As Boolean
            Dim dtb As DataTable = clsCommDB.fncSelect(mcnnMate, "SELECT NM FROM TANTOM WHERE KAISYA = :p1 AND CD = :p2", mintKAISYA, mlngCD)
            ' On a miss, mstrTANTO_Name keeps its previous value.
            If dtb.Rows.Count = 0 Then Return False
            mstrTANTO_Name = dtb.Rows(0)("NM").ToString()
            Return True
        End Function
    End Class
End Namespace

Namespace clsSNAME
    Public Class mclsSNAME
        Public Structure Data
            Public mintKAISYA As Integer
            Public mintMAIN As Integer
            Public mlngSUB As Long
            Public mstrNM As String
            Public mdecVALUE1 As Decimal
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mintKaisya As Integer
        Public mudtSNAME(0) As Data

        ''' <summary>名称マスタ SNAMEM を会社・MAIN・SUB で読む。</summary>
        Public Function fncその他名_get() As Boolean
            With mudtSNAME(0)
                ' NVL gives VALUE1 = 0 when the column is null, so CDec succeeds.
                Dim dtb As DataTable = clsCommDB.fncSelect(mcnnMate, "SELECT NM, NVL(VALUE1,0) VALUE1 FROM SNAMEM WHERE KAISYA = :p1 AND MAIN = :p2 AND SUB = :p3", .mintKAISYA, .mintMAIN, .mlngSUB)
                If dtb.Rows.Count = 0 Then Return False
                .mstrNM = dtb.Rows(0)("NM").ToString()
                .mdecVALUE1 = CDec(dtb.Rows(0)("VALUE1"))
            End With
            Return True
        End Function

        ''' <summary>会社 mintKaisya の名称を MAIN, SUB, NM の表へ。</summary>
        Public Sub fncSQL_DataTable_Index_Get(ByVal dtb As DataTable)
            ' dtb must already define three columns, in MAIN, SUB, NM order, that accept Integer,
            ' Long and String values. Rows are appended, and existing rows are kept.
            For Each row As DataRow In clsCommDB.fncSelect(mcnnMate, "SELECT MAIN, SUB, NM FROM SNAMEM WHERE KAISYA = :p1", mintKaisya).Rows
                dtb.Rows.Add(CInt(row("MAIN")), CLng(row("SUB")), row("NM").ToString())
            Next
        End Sub
    End Class
End Namespace
