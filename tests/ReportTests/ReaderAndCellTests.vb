Imports SolvoRio
Imports Xunit

''' <summary>The definition reader, the control break and total lists, and the cell list and cell.</summary>
Public Class ReaderAndCellTests
    ''' <summary>
    ''' Lists KeyValue along a sibling chain so a level's element order can be compared as an array.
    ''' </summary>
    Private Shared Function Keys(ByVal n As CListNode) As String()
        Dim lst As New List(Of String)
        While n IsNot Nothing : lst.Add(CStr(n.KeyValue)) : n = n.NextNode : End While
        Return lst.ToArray()
    End Function

    <Fact>
    Public Sub ReaderKeepsRepeatedSiblingsApartAndReadsCData()
        Dim lst = RuleTests.Load("<report id=""R""><report_header><cell><content>first</content></cell>" &
                       "<cell><content><![CDATA[a < b & c]]></content><font>Arial</font></cell></report_header></report>")
        ' Steps from the report node to report_header and then to its first cell.
        Dim first = lst.HeaderNode.FirstChildNode.FirstChildNode
        Assert.Equal({"content"}, Keys(first.FirstChildNode))
        Assert.Equal("first", CStr(first.FirstChildNode.DataValue))
        ' The two cell elements stay separate siblings, each with its own children, rather than
        ' being merged into one node.
        Assert.Equal({"content", "font"}, Keys(first.NextNode.FirstChildNode))
        ' CDATA text arrives as data unescaped, with "<" and "&" kept literally.
        Assert.Equal("a < b & c", CStr(first.NextNode.FirstChildNode.DataValue))
        ' The attribute check trims and ignores case for subsql as well.
        Assert.True(New TRPTXML.TRPTReservedXMLElement().ElementNeedAttribute(" SubSQL"))
    End Sub

    ''' <summary>
    ''' The control-break list has to be built first, because the total setup takes its
    ''' ControlBreakList; the path returned is the report, then its third child
    ''' (report_control_break), then the first group.
    ''' </summary>
    Private Shared Function TotalGroups(ByVal strGroups As String, ByRef ex As Exception) As CListNode
        Dim lst = RuleTests.Load("<report id=""R""><database_connection><mainsql><sql_statement>select * from t order by grp</sql_statement></mainsql></database_connection>" &
                       "<report_detail><cell id=""D1"" col1=""50""><content>[%mainsql.grp%]</content></cell><cell id=""D2"" col1=""90""><content>[%mainsql.qty%]</content></cell></report_detail>" &
                       "<report_control_break>" & strGroups & "</report_control_break></report>")
        Dim cbl As New JalvaRel.BuildControlBreakList(lst, "report(R)", False, "")
        cbl.DetermineWhetherNeedControlBreak()
        Dim bld As New JalvaRel.BuildReportTotalBreakList(lst, "report(R)", cbl.ControlBreakList, False, "")
        bld.SetupTotalBreakList()
        ' The error is read after setup so that it reflects every group, not just the last.
        ex = bld.ErrorException
        Return lst.HeaderNode.FirstChildNode.NextNode.NextNode.FirstChildNode
    End Function

    <Fact>
    Public Sub GroupWithoutChildrenGetsTotalsAndEarlierGroupErrorIsKept()
        Dim ex As Exception = Nothing
        Dim grp = TotalGroups("<cell id=""D2"" total_field_type=""sum""></cell>", ex)
        Assert.Null(ex)
        ' A group cell with only attributes, and no child elements, gets total_value_figure,
        ' mainsql.grp and content nodes added to it.
        Assert.Equal({"total_value_figure", "mainsql.grp", "content"}, Keys(grp.FirstChildNode))
        ' A group with no detail cell fails; the later group's success must not hide that.
        grp = TotalGroups("<cell id=""ZZ""><print_total>yes</print_total></cell><cell id=""D2""><print_total>yes</print_total></cell>", ex)
        Assert.NotNull(ex)
        ' The second group still gets its added nodes, placed after its own print_total.
        Assert.Equal({"print_total", "total_value_figure", "mainsql.grp", "content"}, Keys(grp.NextNode.FirstChildNode))
    End Sub

    Private Shared Function Cell(ByVal strID As String) As JalvaRel.TRPTCellStruct
        Dim c As New JalvaRel.TRPTCellStruct
        c.CellID = strID
        Return c
    End Function

    ''' <summary>
    ''' Lists the cell IDs in link order, so a broken link shows up as missing IDs.
    ''' </summary>
    Private Shared Function CellIDs(ByVal lst As JalvaRel.TRPTCellLinkedList) As String()
        Dim ids As New List(Of String)
        Dim n = lst.HeaderNode
        While n IsNot Nothing : ids.Add(n.ReportCell.CellID) : n = n.NextNode : End While
        Return ids.ToArray()
    End Function

    <Fact>
    Public Sub CellListRemovesMatchAtNonHeadStartNode()
        Dim lst As New JalvaRel.TRPTCellLinkedList, ok As Boolean
        For Each strID In {"A", "B", "C", "D"} : lst.InsertAtBack(Cell(strID)) : Next
        ' Start at B, which matches itself: A must link to C.
        Dim start = lst.HeaderNode.NextNode
        lst.RemoveSearchNode(CListEnum.SearchByWhichItem.KeySearch, CListEnum.SearchResultNode.Equal, "B", start, ok)
        Assert.True(ok)
        Assert.Equal({"A", "C", "D"}, CellIDs(lst))
        ' Start at the tail D: the tail moves to C and a later append keeps the list.
        start = lst.LastNode
        lst.RemoveSearchNode(CListEnum.SearchByWhichItem.KeySearch, CListEnum.SearchResultNode.Equal, "D", start, ok)
        Assert.True(ok)
        lst.InsertAtBack(Cell("E"))
        ' No error is recorded on append, so the tail left behind by the removal is still valid.
        Assert.Null(lst.ErrorException)
        Assert.Equal({"A", "C", "E"}, CellIDs(lst))
    End Sub

    <Fact>
    Public Sub CellCopyCarriesShowBreakFlag()
        Dim src = Cell("D1")
        src.ShowBreakValue = False
        Dim copy As New JalvaRel.TRPTCellStruct
        copy.CopyFrom(src)
        ' The copy carries ShowBreakValue, which is set to False here so that a default value
        ' cannot pass.
        Assert.False(copy.ShowBreakValue)
    End Sub
End Class
