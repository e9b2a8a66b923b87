Imports Xunit
Imports SolvoRio.CListEnum
Imports JalvaRel

Public Class IniAndTagTests
    <Fact>
    Public Sub RwIniReadsSectionsAndKeys()
        Dim strFile As String = IO.Path.GetTempFileName()
        ' The content covers a key before any section, padded key and value, a semicolon comment,
        ' a value holding "=", a repeated key in other case, an unclosed header and a second block
        ' of the same section.
        IO.File.WriteAllText(strFile, "Orphan=1" & vbLf & "[Main]" & vbLf & " Title = Hello " & vbLf & _
            "; Note=comment" & vbLf & "Conn=a=b;c=d" & vbLf & "title=second" & vbLf & "[Bad" & vbLf & "Lost=1" & vbLf & _
            "[main]" & vbLf & "Extra=yes" & vbLf)
        Try
            Dim ini As New RWINI.RWINI(strFile)
            ' Section and key names match after trimming and ignoring case, and the first "Title"
            ' line ("Hello", trimmed) wins over the later "title=second".
            Assert.Equal("Hello", ini.GetINIKeyValue("MAIN", " tItLe"))
            ' Only the first "=" splits the line, so "a=b;c=d" stays whole as the value.
            Assert.Equal("a=b;c=d", ini.GetINIKeyValue("main", "conn"))
            ' The second "[main]" block adds to the same section rather than starting a new one.
            Assert.Equal("yes", ini.GetINIKeyValue("Main", "Extra"))
            Assert.Equal("", ini.GetINIKeyValue("Main", "; Note"))
            ' A key above every header cannot be read, even with an empty section name.
            Assert.Equal("", ini.GetINIKeyValue("", "Orphan"))
            ' "[Bad" has no closing bracket, so it opens no section and "Lost" is not found under
            ' it.
            Assert.Equal("", ini.GetINIKeyValue("Bad", "Lost"))
            Assert.Equal(0, ini.LastErrCode)
        Finally
            IO.File.Delete(strFile)
        End Try
        ' The file is gone by now: the constructor does not throw, the read gives "" and the
        ' failure is kept in ErrorException.
        Dim missing As New RWINI.RWINI(strFile)
        Assert.Equal("", missing.GetINIKeyValue("Main", "Title"))
        Assert.NotNull(missing.ErrorException)
    End Sub

    <Fact>
    Public Sub ReservedElementsIgnoreCaseAndBlanks()
        Dim r As New TRPTXML.TRPTReservedXMLElement
        ' Reserved names are matched after trimming and without regard to case.
        Assert.True(r.SearchElement("  Sql_Statement "))
        Assert.True(r.SearchElement("REPORT_HEADER"))
        Assert.False(r.SearchElement("no_such_tag"))
        Assert.False(r.SearchElement(" "))
        ' "report_detail" counts as a root element, but "report" does not.
        Assert.True(r.IsRootElement(" Report_Detail"))
        Assert.False(r.IsRootElement("report"))
        Assert.True(r.ElementNeedAttribute("CELL "))
        Assert.False(r.ElementNeedAttribute("content"))
        Assert.True(r.SearchAttribute(" Break_Level "))
        Assert.False(r.SearchAttribute("cell"))
    End Sub

    ''' <summary>
    ''' Builds a cell with only an ID and content set, leaving every other field at its default.
    ''' </summary>
    Private Shared Function Cell(ByVal strID As String, ByVal strContent As String) As TRPTCellStruct
        Dim c As New TRPTCellStruct
        c.CellID = strID
        c.CellContent = strContent
        Return c
    End Function

    <Fact>
    Public Sub CellListInsertSearchAndCopy()
        Dim lst As New TRPTCellLinkedList
        lst.InsertAtBack(Cell("cell(B1)", "beta"))
        lst.InsertAtFront(Cell("cell(A1)", "alpha"))
        lst.InsertAtBack(Cell("cell(C1)", "gamma"))
        Assert.Equal("cell(C1)", lst.LastNode.ReportCell.CellID)

        Dim sl As New SolvoRio.CSearchList
        sl.InsertAtBack("cell(C1)", SearchByWhichItem.KeySearch, SearchResultOption.Equal)
        sl.InsertAtBack("beta", SearchByWhichItem.DataSearch, SearchResultOption.Equal)
        sl.InsertAtBack("none", SearchByWhichItem.DataSearch, SearchResultOption.Equal)
        ' The result is a new list with one node per matching criterion, in criterion order: the
        ' key match gamma comes before beta even though beta is earlier in the list, and "none"
        ' adds nothing.
        Dim found As TRPTCellLinkedList = lst.SearchNodeBySearchedList(sl)
        Assert.Equal("gamma", found.HeaderNode.ReportCell.CellContent)
        Assert.Equal("cell(B1)", found.HeaderNode.NextNode.ReportCell.CellID)
        Assert.Null(found.HeaderNode.NextNode.NextNode)

        Dim node As TRPTCellListNode = lst.HeaderNode, prev As TRPTCellListNode = Nothing, ok As Boolean
        ' node goes in as the start and comes back as the match, and prev comes back as its
        ' predecessor.
        lst.SearchNodeRoutine(SearchByWhichItem.KeySearch, SearchResultNode.Equal, "cell(B1)", node, prev, ok)
        Assert.True(ok)
        Assert.Equal("beta", node.ReportCell.CellContent)
        Assert.Equal("alpha", prev.ReportCell.CellContent)

        Dim src As TRPTCellStruct = Cell("cell(D1)", "delta")
        ' The four numbers are the cell's coordinates; the fourth is read back as CellRow2.
        src.CellRange(1, 2, 3, 4)
        src.CellContentPattern = "xx-xx"
        src.CellContentJustify = TRPTCellEnum.CellJustify.Right
        Dim copy As New TRPTCellStruct
        copy.CopyFrom(src)
        Assert.Equal("cell(D1)", copy.CellID)
        Assert.Equal("delta", copy.CellContent)
        Assert.Equal(4.0F, copy.CellRow2)
        Assert.Equal("xx-xx", copy.CellContentPattern)
        Assert.Equal(TRPTCellEnum.CellJustify.Right, copy.CellContentJustify)
        ' Copying from Nothing resets the target to its defaults: an empty ID and -999 for the
        ' coordinates.
        copy.CopyFrom(Nothing)
        Assert.Equal("", copy.CellID)
        Assert.Equal(-999.0F, copy.CellRow2)
    End Sub
End Class
