Imports System.Data.Odbc
Imports System.Diagnostics
Imports System.IO

''' <summary>
''' Runs report definitions through the engine as frmMain does, printing to the cups-pdf
''' printer, and reads the pages back with pdftotext. Creates the test tables once.
''' </summary>
Public Module ReportRun
    ''' <summary>
    ''' Connection string from the TRPT_ODBC environment variable, Nothing when unset; EnsureTables
    ''' opens it and ReportXml embeds it unless another string is passed.
    ''' </summary>
    Public ReadOnly Odbc As String = Environment.GetEnvironmentVariable("TRPT_ODBC")
    ''' <summary>
    ''' A temp folder keyed by process id, created when the module is first used; CreateDirectory
    ''' does not fail if it already exists.
    ''' </summary>
    Public ReadOnly WorkDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "rpttests-" & Process.GetCurrentProcess().Id)).FullName
    ''' <summary>
    ''' Once one full build has succeeded, later calls in the same process reuse the tables.
    ''' </summary>
    Private m_blnTables As Boolean

    ' Groups A (3 rows), B (2 rows) and C (20 rows), inserted in group order.
    Public Sub EnsureTables()
        If m_blnTables Then Return
        Using cn As New OdbcConnection(Odbc)
            cn.Open()
            ' t_sales and t_grp are dropped before the creates so every run starts from empty
            ' tables; IF EXISTS keeps the first run on an empty database from failing.
            For Each strSql In {"DROP TABLE IF EXISTS t_sales", "DROP TABLE IF EXISTS t_grp",
                                "CREATE TABLE t_grp (grp CHAR(1) PRIMARY KEY, grp_name VARCHAR(20))",
                                "CREATE TABLE t_sales (grp CHAR(1), line_no INT, qty INT, price NUMERIC(8,2))"}
                Using cmd As New OdbcCommand(strSql, cn) : cmd.ExecuteNonQuery() : End Using
            Next
            ' The parentheses make each element a two-item String array, code first and name
            ' second, bound to the two markers.
            For Each g In {({"A", "alpha"}), ({"B", "beta"}), ({"C", "gamma"})}
                Exec(cn, "INSERT INTO t_grp VALUES (?, ?)", g(0), g(1))
            Next
            Dim rows As New List(Of Object())
            ' Expected totals: group A qty 10+20+30=60 and qty*price 15+40+15=70; group B qty 12
            ' and 15+7=22. Decimal literals keep price Decimal for the NUMERIC column.
            rows.AddRange({New Object() {"A", 1, 10, 1.5D}, New Object() {"A", 2, 20, 2D}, New Object() {"A", 3, 30, 0.5D},
                           New Object() {"B", 1, 5, 3D}, New Object() {"B", 2, 7, 1D}})
            ' Group C has line_no and qty both 1 to 20 at price 1, so its qty sum and value sum
            ' are both 210.
            For i = 1 To 20 : rows.Add(New Object() {"C", i, i, 1D}) : Next
            ' The Object() row passed straight to the ParamArray supplies its four items as four
            ' parameters, not one array parameter.
            For Each r In rows : Exec(cn, "INSERT INTO t_sales VALUES (?, ?, ?, ?)", r) : Next
        End Using
        ' Set only after every insert succeeded; an exception leaves it False so the next call
        ' starts again from the drops.
        m_blnTables = True
    End Sub

    Private Sub Exec(ByVal cn As OdbcConnection, ByVal strSql As String, ByVal ParamArray values() As Object)
        Using cmd As New OdbcCommand(strSql, cn)
            ' ODBC binds "?" markers by position, so values must come in column order; the names
            ' p0, p1, ... are only labels, taken from Count before each add.
            For Each v In values : cmd.Parameters.AddWithValue("p" & cmd.Parameters.Count, v) : Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The test report; the arguments replace parts of it.</summary>
    Public Function ReportXml(Optional ByVal strSql As String = "select grp, line_no, qty, price from t_sales order by grp",
                              Optional ByVal strDirection As String = "portrait",
                              Optional ByVal strOdbc As String = Nothing,
                              Optional ByVal strImage As String = "") As String
        ' If() falls back to the module string only for Nothing, so an empty strOdbc is embedded
        ' as given; main query and sub-query share this fragment.
        Dim cnx = "<connection_type>odbc</connection_type><connection_string>" & If(strOdbc, Odbc) & "</connection_string>"
        ' Arguments are pasted in without XML escaping, so each must already be valid XML text,
        ' for example "<" in SQL written as "&lt;".
        Return "<?xml version=""1.0""?>
<report id=""T01"" name=""Test Report"">
  <report_configuration>
    <output_media>std</output_media><report_type>custom</report_type><paper_direction>" & strDirection & "</paper_direction>
    <left_margin>50</left_margin><right_margin>400</right_margin><top_margin>50</top_margin>
    <page_break>330</page_break><default_font>Arial</default_font><default_fontsize>8</default_fontsize>
  </report_configuration>
  <database_connection>
    <mainsql>" & cnx & "<sql_statement>" & strSql & "</sql_statement></mainsql>
    <subsql id=""g"">" & cnx & "<sql_statement>select grp_name from t_grp where grp = '[%mainsql.grp%]'</sql_statement></subsql>
  </database_connection>
  <report_header>
    <cell id=""H1"" col1=""50"" row1=""newline""><content>(%reportname%) (%reportid%) P(%pageno{00}%) Y(%date{yyyy}%)</content></cell>
    <cell id=""HI"" col1=""380"" row1=""50"" cellwidth=""40"" cellheight=""20""><content_type>image</content_type><content>" & strImage & "</content></cell>
  </report_header>
  <report_detail_header><cell id=""T1"" col1=""50"" row1=""newline"" cellwidth=""100""><content_type>textwithbox</content_type><content>HDR</content></cell></report_detail_header>
  <report_detail>
    <cell id=""D1"" col1=""50"" row1=""newline""><content>[%mainsql.grp%]</content><show_onbreak>yes</show_onbreak></cell>
    <cell id=""D2"" col1=""80""><content>[%subsql(g).grp_name%]</content><content_pattern>&amp;xxxxxxx</content_pattern></cell>
    <cell id=""D3"" col1=""150""><content>L[%mainsql.line_no{000}%]</content></cell>
    <cell id=""D4"" col1=""200""><content>[%mainsql.qty%]</content></cell>
    <cell id=""D5"" col1=""250""><content>[%mainsql.qty%]*[%mainsql.price%]</content><formula>yes</formula><content_pattern>0.00</content_pattern></cell>
    <cell id=""D6"" col1=""320""><content>N(%linecounter%)</content></cell>
  </report_detail>
  <report_control_break>
    <cell id=""D3"" total_field_type=""counter""><print_total>yes</print_total></cell>
    <cell id=""D4"" total_field_type=""sum""><print_total>yes</print_total></cell>
    <cell id=""D5"" total_field_type=""sum""><print_total>yes</print_total></cell>
  </report_control_break>
  <report_footer><cell id=""F1"" col1=""50"" row1=""newline""><content>FOOT</content></cell></report_footer>
</report>"
    End Function

    Public Function WriteXml(ByVal strXml As String) As String
        ' A new GUID gives every call its own file in WorkDir, so definitions never overwrite each
        ' other.
        Dim strFile = Path.Combine(WorkDir, Guid.NewGuid().ToString("N") & ".xml")
        File.WriteAllText(strFile, strXml)
        Return strFile
    End Function

    Public Function Tool(ByVal strExe As String, ByVal strArgs As String) As String
        Dim psi As New ProcessStartInfo(strExe, strArgs) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            ' Stdout is read to the end before WaitForExit, so a tool with large output cannot
            ' stall on a full pipe while this waits for it.
            Dim strOut = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return strOut
        End Using
    End Function

    Public ReadOnly Property PdfDir As String
        Get
            ' Read on every access: TRPT_PDF_DIR wins when set, otherwise the PDF folder under
            ' HOME.
            Return If(Environment.GetEnvironmentVariable("TRPT_PDF_DIR"), Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF"))
        End Get
    End Property

    ''' <summary>
    ''' Runs the definition file as frmMain does (printing, no preview) and returns the engine's
    ''' ErrorException and the new PDF (Nothing when none came within about 20 s).
    ''' </summary>
    Public Function Run(ByVal strFile As String, ByVal strErrLog As String, ByRef strPdf As String,
                        Optional ByVal strName As String = "", Optional ByVal strSerial As String = "") As Exception
        ' The constructor only prepares the run; the report is produced when PrintPdfs invokes
        ' TTSQLReport through the delegate bound to this instance.
        Dim rpt As New JalvaRel.JalvaRel(strFile, False, False, strErrLog, strName, strSerial)
        ' PrintPdfs returns oldest first, so LastOrDefault picks the newest PDF, or Nothing when
        ' none arrived.
        strPdf = PrintPdfs(AddressOf rpt.TTSQLReport).LastOrDefault()
        Return rpt.ErrorException
    End Function

    ''' <summary>
    ''' Runs the print and returns the new PDFs, oldest first, once the queue is empty and at least
    ''' intCount have come (or what came within about 20 s).
    ''' </summary>
    Public Function PrintPdfs(ByVal print As Action, Optional ByVal intCount As Integer = 1) As List(Of String)
        Directory.CreateDirectory(PdfDir)
        ' Only paths absent before the print count as new, so a file rewritten under an old name
        ' is not picked up.
        Dim before As New HashSet(Of String)(Directory.GetFiles(PdfDir, "*.pdf"))
        print()
        Dim fresh As New List(Of String)
        ' 40 polls of 500 ms bound the wait to about 20 s; sleeping first gives the spooler time
        ' to take the job.
        For i = 1 To 40
            Threading.Thread.Sleep(500)
            ' Any output from lpstat -o means jobs are still pending, so counting is skipped for
            ' this poll.
            If Tool("lpstat", "-o").Trim <> "" Then Continue For
            fresh = Directory.GetFiles(PdfDir, "*.pdf").Where(Function(f) Not before.Contains(f)).OrderBy(Function(f) File.GetLastWriteTimeUtc(f)).ToList()
            ' The extra 300 ms lets the last file finish writing; on time-out the last list
            ' counted is returned, which can be shorter than intCount or empty.
            If fresh.Count >= intCount Then Threading.Thread.Sleep(300) : Exit For
        Next
        Return fresh
    End Function

    ''' <summary>Text of each page.</summary>
    Public Function Pages(ByVal strPdf As String) As String()
        ' With "-" pdftotext writes to stdout and ends each page with a form feed; trimming
        ' trailing form feeds and newlines drops the empty piece after the last page, e.g.
        ' "p1\fp2\f" gives {"p1","p2"}, while no output gives one empty string.
        Return Tool("pdftotext", "-layout """ & strPdf & """ -").TrimEnd(ChrW(12), ChrW(10)).Split(ChrW(12))
    End Function
End Module
