' Plain stand-in for the DataDynamics.ActiveReports report engine (a commercial renderer no registry
' serves). It lays a report out as lines of text: each section's visible controls at their places
' (Left in tenths of an inch → column, Top in sixths of an inch → line), pages of PageLines lines.

Namespace DataDynamics.ActiveReports

    Public Enum SummaryRunning
        None
        Group
        All
    End Enum

    ''' <summary>A control of a section. Text boxes whose SummaryType is PageCount show the page count
    ''' (SummaryRunning None) or the page number (Group, All).</summary>
    Public MustInherit Class ARControl
        Public Name As String = ""
        Public Left As Single
        Public Top As Single
        Public Width As Single
        Public Visible As Boolean = True
        Public Text As String = ""
        Public DataField As String = ""
        Public SummaryType As String = ""
        Public SummaryRunning As SummaryRunning = SummaryRunning.None

        Friend Overridable Function fncText() As String
            If SummaryType = "PageCount" Then Return If(SummaryRunning = SummaryRunning.None, ChrW(1), ChrW(2))
            Return Text
        End Function
    End Class

    Public Class Label
        Inherits ARControl
    End Class

    Public Class TextBox
        Inherits ARControl
    End Class

    Public Class Line
        Inherits ARControl
        Friend Overrides Function fncText() As String
            ' A line becomes a row of hyphens, ten per inch of Width, so a Width of 2.5 gives 25
            ' of them; ActiveReports draws a graphic line instead.
            Return New String("-"c, CInt(Width * 10))
        End Function
    End Class

    Public Class Section
        Public Name As String = ""
        Public Visible As Boolean = True
        ''' <summary>
        ''' BackColor is stored but the text layout never uses it, whereas ActiveReports paints the
        ''' section's background in that color.
        ''' </summary>
        Public BackColor As Color = Color.White
        ''' <summary>Group header: the field whose change starts a new group.</summary>
        Public DataField As String = ""
        Public ReadOnly Controls As New List(Of ARControl)
        Friend ReadOnly mlstBookmark As New List(Of String)
        Public Event Format As EventHandler

        Friend Sub subFormat()
            RaiseEvent Format(Me, EventArgs.Empty)
        End Sub

        ''' <summary>The section as lines of text: full-width characters take two columns.</summary>
        Friend Function fncLines() As List(Of String)
            Dim lst As New List(Of StringBuilder)
            For Each ctl As ARControl In Controls
                If Not ctl.Visible Then Continue For
                Dim intRow As Integer = CInt(ctl.Top * 6)
                Dim intCol As Integer = CInt(ctl.Left * 10)
                Dim intMax As Integer = If(ctl.Width > 0, CInt(ctl.Width * 10), Integer.MaxValue)
                While lst.Count <= intRow
                    lst.Add(New StringBuilder)
                End While
                Dim sb As StringBuilder = lst(intRow)
                Dim intW As Integer = 0
                For Each ch As Char In ctl.fncText()
                    Dim intChW As Integer = fncWidth(ch)
                    ' Text that would run past Width is cut off on its one row, whereas
                    ' ActiveReports text boxes can wrap and grow onto further lines.
                    If intW + intChW > intMax Then Exit For
                    While sb.Length < intCol + intW + intChW
                        sb.Append(" "c)
                    End While
                    sb(intCol + intW) = ch
                    If intChW = 2 Then sb(intCol + intW + 1) = ChrW(0)
                    intW += intChW
                Next
            Next
            Dim lstText As New List(Of String)
            For Each sb As StringBuilder In lst
                lstText.Add(sb.ToString().Replace(ChrW(0), "").TrimEnd())
            Next
            Return lstText
        End Function

        Friend Shared Function fncWidth(ByVal ch As Char) As Integer
            Return If(AscW(ch) < &H1100 OrElse (AscW(ch) >= &HFF61 AndAlso AscW(ch) <= &HFF9F), 1, 2)
        End Function
    End Class

    Public Class PageHeader
        Inherits Section
    End Class

    Public Class PageFooter
        Inherits Section
    End Class

    Public Class GroupHeader
        Inherits Section
    End Class

    Public Class GroupFooter
        Inherits Section
    End Class

    Public Class Detail
        Inherits Section
        ''' <summary>The bookmark goes with the page the section is laid out on.</summary>
        Public Sub AddBookmark(ByVal strLabel As String)
            mlstBookmark.Add(strLabel)
        End Sub
    End Class

    Public Class Field
        Public Name As String
        Public Value As Object
    End Class

    Public Class FieldCollection
        Inherits System.Collections.ObjectModel.KeyedCollection(Of String, Field)
        Public Overloads Sub Add(ByVal strName As String)
            Add(New Field With {.Name = strName})
        End Sub
        Protected Overrides Function GetKeyForItem(ByVal item As Field) As String
            Return item.Name
        End Function
    End Class

    Public Class SectionCollection
        Inherits System.Collections.ObjectModel.KeyedCollection(Of String, Section)
        Protected Overrides Function GetKeyForItem(ByVal item As Section) As String
            Return item.Name
        End Function
    End Class

    Public Class ActiveReport
        Public Class FetchEventArgs
            Inherits EventArgs
            Public EOF As Boolean = True
        End Class

        Public Const PageLines As Integer = 44

        Public ReadOnly Sections As New SectionCollection
        Public ReadOnly Fields As New FieldCollection
        Public ReadOnly Document As New Document.Document
        Public Event DataInitialize As EventHandler
        Public Event FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs)

        Private mpage As Document.Page

        ''' <summary>Reads the layout embedded as strResource: sections with their controls, in order.</summary>
        Public Sub LoadLayout(ByVal typ As Type, ByVal strResource As String)
            Dim xml As New System.Xml.XmlDocument
            Using st As Stream = typ.Assembly.GetManifestResourceStream(strResource)
                xml.Load(st)
            End Using
            For Each xSec As System.Xml.XmlElement In xml.DocumentElement.ChildNodes.OfType(Of System.Xml.XmlElement)()
                Dim sec As Section = CType(Activator.CreateInstance(Type.GetType("DataDynamics.ActiveReports." & xSec.Name)), Section)
                sec.Name = xSec.GetAttribute("Name")
                sec.DataField = xSec.GetAttribute("DataField")
                For Each xCtl As System.Xml.XmlElement In xSec.ChildNodes.OfType(Of System.Xml.XmlElement)()
                    Dim ctl As ARControl = CType(Activator.CreateInstance(Type.GetType("DataDynamics.ActiveReports." & xCtl.Name)), ARControl)
                    ctl.Name = xCtl.GetAttribute("Name")
                    ctl.Left = fncSingle(xCtl, "Left") : ctl.Top = fncSingle(xCtl, "Top") : ctl.Width = fncSingle(xCtl, "Width")
                    ctl.Text = xCtl.GetAttribute("Text")
                    ctl.DataField = xCtl.GetAttribute("DataField")
                    ctl.Visible = xCtl.GetAttribute("Visible") <> "False"
                    ctl.SummaryType = xCtl.GetAttribute("SummaryType")
                    If xCtl.HasAttribute("SummaryRunning") Then ctl.SummaryRunning = CType([Enum].Parse(GetType(SummaryRunning), xCtl.GetAttribute("SummaryRunning")), SummaryRunning)
                    sec.Controls.Add(ctl)
                Next
                Sections.Add(sec)
            Next
        End Sub

        Private Shared Function fncSingle(ByVal x As System.Xml.XmlElement, ByVal strName As String) As Single
            Return If(x.HasAttribute(strName), Single.Parse(x.GetAttribute(strName), Globalization.CultureInfo.InvariantCulture), 0)
        End Function

        ''' <summary>DataInitialize, then FetchData until EOF; a group starts when its field's value changes.</summary>
        Public Sub Run()
            RaiseEvent DataInitialize(Me, EventArgs.Empty)
            Dim grpH As Section = fncSection(Of GroupHeader)()
            Dim grpF As Section = fncSection(Of GroupFooter)()
            Dim objKey As Object = Nothing
            Dim blnFirst As Boolean = True
            subNewPage()
            Do
                Dim args As New FetchEventArgs
                RaiseEvent FetchData(Me, args)
                If args.EOF Then Exit Do
                If grpH IsNot Nothing Then
                    Dim objNew As Object = Fields(grpH.DataField).Value
                    If blnFirst OrElse Not Equals(objNew, objKey) Then
                        If Not blnFirst Then subSection(grpF)
                        subSection(grpH)
                        objKey = objNew
                    End If
                End If
                blnFirst = False
                subSection(fncSection(Of Detail)())
            Loop
            If Not blnFirst Then subSection(grpF)
            subEndPage()
            Dim intCount As Integer = Document.Pages.Count
            For Each pg As Document.Page In Document.Pages
                For intI As Integer = 0 To pg.Lines.Count - 1
                    pg.Lines(intI) = pg.Lines(intI).Replace(ChrW(1), CStr(intCount)).Replace(ChrW(2), CStr(pg.mintNumber))
                Next
            Next
        End Sub

        Private Function fncSection(Of T As Section)() As Section
            Return Sections.FirstOrDefault(Function(s) TypeOf s Is T)
        End Function

        ''' <summary>Each control with a DataField takes that field's value.</summary>
        Private Sub subBind(ByVal sec As Section)
            For Each ctl As ARControl In sec.Controls
                If ctl.DataField <> "" Then ctl.Text = "" & Convert.ToString(Fields(ctl.DataField).Value)
            Next
        End Sub

        Private Sub subSection(ByVal sec As Section)
            If sec Is Nothing Then Return
            subBind(sec)
            sec.mlstBookmark.Clear()
            sec.subFormat()
            If Not sec.Visible Then Return
            Dim lstLines As List(Of String) = sec.fncLines()
            Dim secF As Section = fncSection(Of PageFooter)()
            Dim intFooter As Integer = If(secF Is Nothing, 0, secF.fncLines().Count)
            ' A page breaks when its lines plus the footer's would pass 44, unless only the header
            ' is on it, so an oversized section still goes on. ActiveReports breaks by the
            ' printable height of the page instead.
            If mpage.Lines.Count + lstLines.Count + intFooter > PageLines AndAlso mpage.Lines.Count > mpage.mintHeader Then
                subEndPage()
                subNewPage()
            End If
            mpage.Lines.AddRange(lstLines)
            mpage.Bookmarks.AddRange(sec.mlstBookmark)
        End Sub

        Private Sub subNewPage()
            mpage = New Document.Page With {.mintNumber = Document.Pages.Count + 1}
            Document.Pages.Add(mpage)
            Dim secH As Section = fncSection(Of PageHeader)()
            If secH IsNot Nothing Then
                subBind(secH)
                secH.subFormat()
                If secH.Visible Then mpage.Lines.AddRange(secH.fncLines())
            End If
            mpage.mintHeader = mpage.Lines.Count
        End Sub

        Private Sub subEndPage()
            Dim secF As Section = fncSection(Of PageFooter)()
            If secF Is Nothing OrElse Not secF.Visible Then Return
            Dim lstLines As List(Of String) = secF.fncLines()
            While mpage.Lines.Count < PageLines - lstLines.Count
                mpage.Lines.Add("")
            End While
            mpage.Lines.AddRange(lstLines)
        End Sub
    End Class

    ''' <summary>Shows a report's pages.</summary>
    Public Class Viewer
        Inherits System.Windows.Forms.TextBox

        Private mdoc As Document.Document

        ''' <summary>
        ''' This viewer is a read-only text box showing the pages as monospaced text, with a row of
        ''' 100 equal signs between pages and no paging, zoom or printing of its own. The
        ''' ActiveReports viewer instead draws the rendered pages.
        ''' </summary>
        Public Sub New()
            Multiline = True
            [ReadOnly] = True
            WordWrap = False
            ScrollBars = System.Windows.Forms.ScrollBars.Both
            Font = New Font(FontFamily.GenericMonospace, 10)
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            SelectionLength = 0
        End Sub

        Public Property Document As Document.Document
            Get
                Return mdoc
            End Get
            Set(ByVal value As Document.Document)
                mdoc = value
                Text = value.fncText(vbCrLf & New String("="c, 100) & vbCrLf)
            End Set
        End Property
    End Class

End Namespace

Namespace DataDynamics.ActiveReports.Document

    Public Class Page
        Public ReadOnly Lines As New List(Of String)
        Public ReadOnly Bookmarks As New List(Of String)
        Friend mintNumber As Integer
        Friend mintHeader As Integer
    End Class

    ''' <summary>The pages of a run report.</summary>
    Public Class Document
        Public ReadOnly Pages As New List(Of Page)

        Friend Function fncText(ByVal strBetween As String) As String
            Return String.Join(strBetween, Pages.Select(Function(p) String.Join(vbCrLf, p.Lines)))
        End Function

        ''' <summary>Stands in for the printer device: the pages go as text to
        ''' &lt;temp folder&gt;/&lt;printer name&gt;.txt, a form feed between pages.</summary>
        Public Sub Print(ByVal strPrinterName As String)
            ' Characters not allowed in a file name become underscores, so the printer name lp/1
            ' writes lp_1.txt, and printing to the same name again overwrites that file.
            Dim strName As String = String.Concat(strPrinterName.Select(Function(c) If(Path.GetInvalidFileNameChars().Contains(c), "_"c, c)))
            File.WriteAllText(Path.Combine(Path.GetTempPath(), strName & ".txt"), fncText(vbCrLf & vbFormFeed), Encoding.UTF8)
        End Sub
    End Class

End Namespace

Namespace DataDynamics.ActiveReports.Export.Pdf

    ''' <summary>Writes a report as a plain PDF: one page a report page, the text in the non-embedded
    ''' Japanese CID font HeiseiKakuGo-W5 (Adobe-Japan1, UniJIS-UCS2-H), half-width characters 500 wide.</summary>
    Public Class PdfExport
        Public Sub Export(ByVal doc As Document.Document, ByVal strFile As String)
            Dim lstObj As New List(Of String) From {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "",
                "<< /Type /Font /Subtype /Type0 /BaseFont /HeiseiKakuGo-W5 /Encoding /UniJIS-UCS2-H /DescendantFonts [4 0 R] >>",
                "<< /Type /Font /Subtype /CIDFontType0 /BaseFont /HeiseiKakuGo-W5 /CIDSystemInfo << /Registry (Adobe) /Ordering (Japan1) /Supplement 2 >> /FontDescriptor 5 0 R /DW 1000 /W [1 95 500 231 632 500] >>",
                "<< /Type /FontDescriptor /FontName /HeiseiKakuGo-W5 /Flags 4 /FontBBox [-92 -250 1010 922] /ItalicAngle 0 /Ascent 880 /Descent -120 /CapHeight 700 /StemV 93 >>"}
            Dim lstKids As New List(Of String)
            For Each pg As Document.Page In doc.Pages
                Dim sb As New StringBuilder("BT /F1 9 Tf 12 TL 30 565 Td" & vbLf)
                For Each strLine As String In pg.Lines
                    sb.Append("<" & BitConverter.ToString(Encoding.BigEndianUnicode.GetBytes(strLine)).Replace("-", "") & "> Tj T*" & vbLf)
                Next
                sb.Append("ET")
                lstObj.Add("<< /Length " & sb.Length & " >>" & vbLf & "stream" & vbLf & sb.ToString() & vbLf & "endstream")
                lstObj.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 842 595] /Resources << /Font << /F1 3 0 R >> >> /Contents " & lstObj.Count & " 0 R >>")
                lstKids.Add(lstObj.Count & " 0 R")
            Next
            lstObj(1) = "<< /Type /Pages /Kids [" & String.Join(" ", lstKids) & "] /Count " & lstKids.Count & " >>"
            Dim pdf As New StringBuilder("%PDF-1.4" & vbLf)
            Dim lstOffset As New List(Of Integer)
            For intI As Integer = 0 To lstObj.Count - 1
                lstOffset.Add(pdf.Length)
                pdf.Append((intI + 1) & " 0 obj" & vbLf & lstObj(intI) & vbLf & "endobj" & vbLf)
            Next
            Dim intXref As Integer = pdf.Length
            pdf.Append("xref" & vbLf & "0 " & (lstObj.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each intOffset As Integer In lstOffset
                pdf.Append(intOffset.ToString("0000000000") & " 00000 n " & vbLf)
            Next
            pdf.Append("trailer" & vbLf & "<< /Size " & (lstObj.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & intXref & vbLf & "%%EOF" & vbLf)
            File.WriteAllText(strFile, pdf.ToString(), Encoding.ASCII)
        End Sub
    End Class

End Namespace
