Imports System.Globalization
Imports System.IO
Imports SolvoRio
Imports Xunit

Public Class RuleTests
    <Fact>
    Public Sub FormulaEvaluateValuesAndInvalidExpressions()
        Dim strLog = Path.Combine(WorkDir, "formula.log")
        Dim fm As New FormulaEvaluate.FormulaEvaluate(False, strLog)
        ' Worked: -(2+3)*4 is -5*4 = -20 and 7/2 keeps the fraction 3.5; results are compared to
        ' 10 decimal places.
        For Each pair In {Tuple.Create("3*12.50", 37.5), Tuple.Create("120*0.35", 42.0), Tuple.Create("-(2+3)*4", -20.0), Tuple.Create("7/2", 3.5)}
            fm.FormulaExpression = pair.Item1
            ' ErrorException is read right after setting FormulaExpression, before any Evaluate.
            Assert.Null(fm.ErrorException)
            Assert.Equal(pair.Item2, fm.Evaluate(Nothing), 10)
        Next
        ' Empty input, words, thousands separators, the ^ operator and division by zero each set
        ' ErrorException and make Evaluate return 0.0.
        For Each strBad In {"", "Widget A", "1,234.50", "2^3", "1/0"}
            fm.FormulaExpression = strBad
            Assert.NotNull(fm.ErrorException)
            Assert.Equal(0.0, fm.Evaluate(Nothing))
        Next
        ' One log serves the whole loop, so this only proves some failure was written to it.
        Assert.True(File.ReadAllText(strLog).Contains("FormulaExpression in FormulaEvaluate"))
        Dim ci = CultureInfo.CurrentCulture
        ' The culture is restored in Finally so a failed assertion cannot leave de-DE for later
        ' tests; under de-DE the comma is the decimal separator, so 3*12,50 is 37.5.
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
            Assert.Equal(37.5, New FormulaEvaluate.FormulaEvaluate("3*12,50", False, "").Evaluate(Nothing), 10)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = ci
        End Try
    End Sub

    ''' <summary>
    ''' Writes the definition to its own file in WorkDir and returns the reader's parsed list, which
    ''' is used after the reader is disposed.
    ''' </summary>
    Friend Shared Function Load(ByVal strXml As String) As CList
        Using rdr As New TRPTXML.TRPTXMLReader(WriteXml(strXml), False, "")
            Return rdr.GetXMLContent()
        End Using
    End Function

    <Fact>
    Public Sub OrderByColumnsBecomeBreakListFromLastToFirst()
        ' Expected keys are lower-cased, prefixed with mainsql., keep the table qualifier and lose
        ' DESC.
        Dim lst = Load("<report id=""R""><database_connection><mainsql><sql_statement>select * from t order by Grp, t.Item DESC, qty</sql_statement></mainsql></database_connection></report>")
        Dim bld As New JalvaRel.BuildControlBreakList(lst, "report(R)", False, "")
        bld.DetermineWhetherNeedControlBreak()
        Dim keys As New List(Of String)
        Dim n = bld.ControlBreakList.HeaderNode
        While n IsNot Nothing : keys.Add(CStr(n.KeyValue)) : n = n.NextNode : End While
        Assert.Equal({"mainsql.qty", "mainsql.t.item", "mainsql.grp"}, keys.ToArray())
    End Sub

    Private Shared Function Find(ByVal lst As CList, ByVal strPath As String) As CListNode
        Dim sl As New CSearchList
        ' Each "/" segment becomes one exact key match, one tree level per segment, with an
        ' element's id written in parentheses.
        For Each k In strPath.Split("/"c) : sl.InsertAtBack(k, CListEnum.SearchByWhichItem.KeySearch, CListEnum.SearchResultOption.Equal) : Next
        Return lst.SearchNodeBySearchedList(sl)
    End Function

    <Fact>
    Public Sub KeyPathSearchThroughReaderList()
        ' The mixed-case Cell tag and the padded " D1 " id are still reached as cell(D1).
        Dim lst = Load("<report id=""R1""><report_detail><Cell ID="" D1 "" col1=""50""><content>[%mainsql.a%]</content></Cell>" &
                       "<cell id=""D2""><content>second</content></cell></report_detail></report>")
        Assert.Equal("[%mainsql.a%]", CStr(Find(lst, "report(R1)/report_detail/cell(D1)/content").DataValue))
        Assert.Equal("50", Find(lst, "report(R1)/report_detail/cell(D1)").AttributeValue.Item("col1"))
        Assert.Equal("second", CStr(Find(lst, "report(R1)/report_detail/cell(D2)/content").DataValue))
        ' An absent path yields Nothing rather than an exception.
        Assert.Null(Find(lst, "report(R1)/report_detail/cell(D3)"))
    End Sub
End Class
