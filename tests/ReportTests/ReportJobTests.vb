Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The test report printed once, unregistered, with a logo image from a file.</summary>
Public Class PrintedReport
    ''' <summary>
    ''' All three fields are set once in the constructor: Err is the run's result, and Pdf comes
    ''' back through Run's third argument, which a ReadOnly field allows only inside New.
    ''' </summary>
    Public ReadOnly Err As Exception
    Public ReadOnly Pdf As String
    Public ReadOnly Pages As String()

    Public Sub New()
        EnsureTables()
        Dim strImage = Path.Combine(WorkDir, "logo.png")
        ' A 40 by 20 red bitmap is saved as a PNG file, and its path is given to the report as the
        ' header image.
        Using bmp As New Bitmap(40, 20)
            Using g = Graphics.FromImage(bmp) : g.Clear(Color.Red) : End Using
            bmp.Save(strImage, Imaging.ImageFormat.Png)
        End Using
        Err = Run(WriteXml(ReportXml(strImage:=strImage)), Path.Combine(WorkDir, "main.log"), Pdf)
        Pages = ReportRun.Pages(Pdf)
    End Sub
End Class

''' <summary>
''' As an IClassFixture, PrintedReport is built once by xUnit and shared by every test here, so the
''' costly print runs a single time.
''' </summary>
Public Class ReportJobTests
    Implements IClassFixture(Of PrintedReport)
    Private ReadOnly m_Rpt As PrintedReport

    Public Sub New(ByVal rpt As PrintedReport)
        m_Rpt = rpt
    End Sub

    Private ReadOnly Property AllText As String
        Get
            Return String.Join(vbLf, m_Rpt.Pages)
        End Get
    End Property

    ' Detail lines of one page: "<grp?> <name> L<nnn> <qty> <amount> N<counter>".
    Private Function Lines(ByVal strPattern As String) As List(Of String)
        ' Trims each line of all pages and keeps those matching the pattern, so rows are found
        ' regardless of page.
        Return AllText.Split(ChrW(10)).Select(Function(l) l.Trim).Where(Function(l) Regex.IsMatch(l, strPattern)).ToList()
    End Function

    <Fact>
    Public Sub LoadsDefinitionFromFileAndUrl()
        Dim strFile = WriteXml(ReportXml())
        ' A plain path and its file URI must both load.
        For Each strSource In {strFile, New Uri(strFile).AbsoluteUri}
            Using rpt As New JalvaRel.JalvaRel(strSource, False, False, "", "", "")
                Assert.Null(rpt.ErrorException)
                ' The root key takes the form "report(" plus the report id plus ")".
                Assert.Equal("report(T01)", CStr(rpt.XMLLinkedList.HeaderNode.KeyValue))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub MissingFileOrMalformedXmlIsRecordedAndLogged()
        ' A missing file and an unclosed element; each gets its own log file named from a GUID, so
        ' the cases cannot share output.
        For Each strSource In {Path.Combine(WorkDir, "none.xml"), WriteXml("<report id=""X""><a></report>")}
            Dim strLog = Path.Combine(WorkDir, Guid.NewGuid().ToString("N") & ".log")
            Using rpt As New JalvaRel.JalvaRel(strSource, False, False, strLog, "", "")
                Assert.NotNull(rpt.ErrorException)
                ' The report run is still called after the load failure, and the log must end up
                ' with text.
                rpt.TTSQLReport()
            End Using
            Assert.True(File.Exists(strLog) AndAlso File.ReadAllText(strLog).Trim <> "", strSource)
        Next
    End Sub

    <Fact>
    Public Sub RunsReportWithHeaderDetailSubSqlFooterAndPageBreaks()
        Assert.Null(m_Rpt.Err)
        Assert.True(m_Rpt.Pages.Length >= 3)
        For Each p In m_Rpt.Pages
            Assert.Contains("HDR", p) : Assert.Contains("FOOT", p)
            ' On every page the title comes before the header, and the header before the footer.
            Assert.True(p.IndexOf("Test Report") < p.IndexOf("HDR") AndAlso p.IndexOf("HDR") < p.IndexOf("FOOT"))
        Next
        ' Detail rows in order, each with its group's sub SQL value; page_break splits them.
        Dim rows = Lines("L\d{3} +\d+ +[\d.]+ +N\d+$")
        Assert.Equal(25, rows.Count)
        Assert.Matches("^A +Alpha +L001 +10 +15\.00 +N1$", rows(0))
        Assert.Matches("Beta +L002 +7 +7\.00 +N5$", rows(4))
        Assert.Matches("Gamma +L020 +20 +20\.00 +N25$", rows(24))
        ' L020 is not on the first page, so the rows were split across pages.
        Assert.DoesNotContain("L020", m_Rpt.Pages(0))
    End Sub

    <Fact>
    Public Sub ControlBreakPrintsSubtotalsCountersAndGrandTotal()
        ' Total lines carry only the counter (L), qty and amount figures of the break cells.
        Dim totals = Lines("^\d+ +\d+ +[\d.]+$")
        ' Group subtotals 3+2+20 = 25 rows, 60+12+210 = 282 in qty and 70+22+210 = 302.00 in
        ' amount, which is the grand total line.
        Assert.Equal({"3 60 70.00", "2 12 22.00", "20 210 210.00", "25 282 302.00"},
                     totals.Select(Function(t) Regex.Replace(t, " +", " ")).ToArray())
        Dim strAll = AllText
        ' Group A's subtotal prints after its last row L003 and before the first Beta row.
        Assert.True(strAll.IndexOf("L003") < strAll.IndexOf("70.00") AndAlso strAll.IndexOf("70.00") < strAll.IndexOf("Beta"))
    End Sub

    <Fact>
    Public Sub PageFullAtLastRowPrintsItOnce()
        ' Twelve rows fill the first page exactly; the totals then follow on that page.
        Dim strPdf As String = Nothing
        Assert.Null(Run(WriteXml(ReportXml("select grp, line_no, qty, price from t_sales where grp = 'C' and line_no between 1 and 12 order by grp")), "", strPdf))
        Dim strAll = String.Join(vbLf, ReportRun.Pages(strPdf))
        ' L012 appears once, so the row that fills the page is not printed again on a new page.
        Assert.Single(Regex.Matches(strAll, "L012"))
        ' Two identical total lines are expected: the only group's subtotal and the grand total,
        ' with 12 rows and 1+…+12 = 78.
        Assert.Equal(2, Regex.Matches(strAll, "12 +78 +78\.00").Count)
    End Sub

    <Fact>
    Public Sub FormulaCellPrintsComputedValue()
        ' qty*price: 20*2 and 5*3, patterned with 0.00.
        Assert.Matches("L002 +20 +40\.00", AllText)
        Assert.Matches("L001 +5 +15\.00", AllText)
    End Sub

    <Fact>
    Public Sub ReportConstantsPatternsAndImage()
        Dim strYear = Date.Today.ToString("yyyy")
        For i = 0 To m_Rpt.Pages.Length - 1
            ' Each page shows its number in two digits and the current year.
            Assert.Contains("Test Report T01 P" & (i + 1).ToString("00") & " Y" & strYear, m_Rpt.Pages(i))
        Next
        Assert.Contains("L001", AllText)                  ' {000} inside the placeholder
        Assert.Contains("Gamma", AllText)                 ' content_pattern &xxx on "gamma"
        Assert.Contains("N25", AllText)                   ' (%linecounter%) across pages
        ' pdfimages -list prints two heading lines before one line per image, so the non-blank
        ' lines after them are counted.
        Dim images = Tool("pdfimages", "-list """ & m_Rpt.Pdf & """").Split(ChrW(10)).Skip(2).Where(Function(l) l.Trim <> "").ToList()
        Assert.Equal(m_Rpt.Pages.Length, images.Count)   ' the header image on every page
    End Sub

    <Fact>
    Public Sub UnregisteredRunPrintsNoticeFromPageThree()
        ' The notice is absent from the first two pages.
        Assert.DoesNotContain("Unregistered", m_Rpt.Pages(0))
        Assert.DoesNotContain("Unregistered", m_Rpt.Pages(1))
        Assert.Contains("Unregistered Version", m_Rpt.Pages(2))
        ' A made-up serial is no registration either.
        Dim strPdf As String = Nothing
        ' The extra arguments pass a user and serial that must still count as unregistered.
        Assert.Null(Run(WriteXml(ReportXml()), "", strPdf, "Test User", "ABCD-EFGH"))
        Dim pgs = ReportRun.Pages(strPdf)
        Assert.DoesNotContain("Unregistered", pgs(1))
        Assert.Contains("Unregistered Version", pgs(2))
    End Sub

    <Fact>
    Public Sub ShowOnBreakPrintsGroupOnChangeAndAtPageTop()
        ' "A" on the first row only; every page starts with its group again.
        Assert.Single(Lines("^A +Alpha"))
        ' Group A has three rows: only the first shows "A", and the other two start with the name.
        Assert.Equal(2, Lines("^Alpha +L").Count)
        For Each p In m_Rpt.Pages.Where(Function(x) x.Contains(" L0"))
            ' The first detail line on each page must begin with its group letter again.
            Dim first = p.Split(ChrW(10)).Select(Function(l) l.Trim).First(Function(l) l.Contains(" L0") OrElse l.Contains("L0"))
            Assert.Matches("^[ABC] ", first)
        Next
    End Sub

    <Fact>
    Public Sub LandscapeTurnsThePage()
        Dim strPdf As String = Nothing
        Assert.Null(Run(WriteXml(ReportXml("select grp, line_no, qty, price from t_sales where grp = 'B' order by grp", "landscape")), "", strPdf))
        ' pdfinfo reports the size as width x height, so a landscape page has width greater than
        ' height.
        Dim m = Regex.Match(Tool("pdfinfo", """" & strPdf & """"), "Page size: +([\d.]+) x ([\d.]+)")
        Assert.True(CDbl(m.Groups(1).Value) > CDbl(m.Groups(2).Value), m.Value)
        Assert.Contains("Beta", ReportRun.Pages(strPdf)(0))
    End Sub

    <Fact>
    Public Sub EarlierErrorIsKeptByLaterSteps()
        ' A report_break that is no number (read in BeginPrint) and a header text cell drawn in a
        ' rectangle without col1 record an error; the break list setup and the detail totals that
        ' come after it keep it.
        Dim strXml = ReportXml("select grp, line_no, qty, price from t_sales where grp = 'B' order by grp")
        ' One bad report_break value and one header cell given a width but no col1; each run must
        ' return an error.
        For Each strBad In {strXml.Replace("<page_break>", "<report_break>abc</report_break><page_break>"),
                            strXml.Replace("<cell id=""H1"" col1=""50""", "<cell id=""H1"" cellwidth=""100""")}
            Dim strPdf As String = Nothing
            Assert.NotNull(Run(WriteXml(strBad), "", strPdf))
        Next
    End Sub

    <Fact>
    Public Sub ListWithTwoReportsPrintsBoth()
        ' The reader takes one report per file, so the second report's root is linked after the first.
        Dim strXml = ReportXml("select grp, line_no, qty, price from t_sales where grp = 'B' order by grp")
        Dim lst = New TRPTXML.TRPTXMLReader(WriteXml(strXml), False, "").GetXMLContent()
        ' Each reader result's head is one report root, so linking the second head after the first
        ' gives one list holding two reports.
        lst.HeaderNode.NextNode = New TRPTXML.TRPTXMLReader(WriteXml(strXml.Replace("T01", "T02").Replace("Test Report", "Second Report")), False, "").GetXMLContent().HeaderNode
        Dim wp As New JalvaRel.TWinPrint(lst, False, False, "")
        Dim pdfs = PrintPdfs(AddressOf wp.WinPrintStart, 2)
        Assert.Null(wp.ErrorException)
        ' One PDF is expected per report, in list order.
        Assert.Equal(2, pdfs.Count)
        Assert.Contains("Test Report T01", ReportRun.Pages(pdfs(0))(0))
        Assert.Contains("Second Report T02", ReportRun.Pages(pdfs(1))(0))
    End Sub

    <Fact>
    Public Sub BadSqlOrUnreachableDatabaseIsRecordedAndLogged()
        For Each strXml In {ReportXml("select nothing from t_missing order by grp"),
                            ReportXml(strOdbc:=Regex.Replace(Odbc, "Port=\d+", "Port=1"))}
            Dim strLog = Path.Combine(WorkDir, Guid.NewGuid().ToString("N") & ".log")
            Dim strPdf As String = Nothing
            Dim ex = Run(WriteXml(strXml), strLog, strPdf)
            Assert.NotNull(ex)
            ' Both failures must be returned and also written to a fresh log.
            Assert.True(File.Exists(strLog) AndAlso File.ReadAllText(strLog).Trim <> "")
        Next
    End Sub
End Class
