Imports Xunit
Imports SolvoRio
Imports SolvoRio.CListEnum

Public Class SolvoRioTests
    ''' <summary>
    ''' Concatenates DataValue along NextNode, so a broken link or a stale tail shows up as missing
    ''' or misplaced letters.
    ''' </summary>
    Private Shared Function Walk(ByVal node As CListNode) As String
        Dim s As String = ""
        Do While node IsNot Nothing
            s &= node.DataValue.ToString
            node = node.NextNode
        Loop
        Return s
    End Function

    <Fact>
    Public Sub ListInsertsAtEachPlace()
        Dim lst As New CList
        ' InsertAtBack returns the new node, which serves as the anchor for the relative inserts
        ' below.
        Dim c As CListNode = lst.InsertAtBack("c")
        lst.InsertAtFront("a")
        lst.InsertAtBack("e")
        ' Before c gives a,b,c,e; the next insert after c then gives a,b,c,d,e.
        lst.InsertNode("b", Nothing, Nothing, c, NodeInsertAction.BeforeCurrentNode)
        lst.InsertNode("d", Nothing, Nothing, c, NodeInsertAction.AfterCurrentNode)
        Assert.Equal("abcde", Walk(lst.HeaderNode))
        ' after the tail moves the tail, so the next InsertAtBack appends at the real end
        lst.InsertNode("f", Nothing, Nothing, lst.LastNode, NodeInsertAction.AfterCurrentNode)
        lst.InsertAtBack("g")
        Assert.Equal("abcdefg", Walk(lst.HeaderNode))
        ' LastNode is g, so the insert after the old tail did move the tail to f.
        Assert.Equal("g", CStr(lst.LastNode.DataValue))
    End Sub

    ' A report-definition shaped tree: rpt -> (config -> size, mainsql -> sql)
    Private Shared Function BuildTree(ByRef sqlNode As CListNode) As CList
        ' Each level is a separate CList, hung under its parent by pointing the parent's
        ' FirstChildNode at the child list's HeaderNode; the first argument is the data and the
        ' second is the key.
        Dim lst As New CList
        Dim root As CListNode = lst.InsertAtBack("R", "rpt")
        Dim child As New CList
        Dim cfg As CListNode = child.InsertAtBack("C", "config")
        Dim main As CListNode = child.InsertAtBack("M", "mainsql")
        root.FirstChildNode = child.HeaderNode
        Dim grand As New CList
        grand.InsertAtBack("S", "size")
        cfg.FirstChildNode = grand.HeaderNode
        grand = New CList
        ' The sql node is handed back ByRef so the search result can be checked by identity.
        sqlNode = grand.InsertAtBack("select 1", "sql")
        main.FirstChildNode = grand.HeaderNode
        ' A second top-level sibling with no children, used to test a match that cannot descend.
        lst.InsertAtBack("X", "other")
        Return lst
    End Function

    ''' <summary>
    ''' One Equal key criterion per tree level, in order from the top.
    ''' </summary>
    Private Shared Function KeyPath(ByVal ParamArray keys() As String) As CSearchList
        Dim sl As New CSearchList
        For Each k As String In keys
            sl.InsertAtBack(k, SearchByWhichItem.KeySearch, SearchResultOption.Equal)
        Next
        Return sl
    End Function

    <Fact>
    Public Sub SearchByKeyPathFollowsChildChains()
        Dim sqlNode As CListNode = Nothing
        Dim lst As CList = BuildTree(sqlNode)
        ' Each criterion is matched among one level's siblings, then the search descends into that
        ' node's FirstChildNode; Same shows that the node itself is returned.
        Assert.Same(sqlNode, lst.SearchNodeBySearchedList(KeyPath("rpt", "mainsql", "sql")))
        Assert.Equal("X", CStr(lst.SearchNodeBySearchedList(KeyPath("other")).DataValue))
        ' A criterion that matches nothing at its level yields Nothing, not the deepest partial
        ' match.
        Assert.Null(lst.SearchNodeBySearchedList(KeyPath("rpt", "nothere")))
        ' a match with criteria left but no children ends the search
        Assert.Null(lst.SearchNodeBySearchedList(KeyPath("other", "sql")))
        Dim byData As New CSearchList
        ' Criteria given only a value are matched against data: "R" finds the root and "M" finds
        ' the node keyed mainsql.
        byData.InsertAtBack("R")
        byData.InsertAtBack("M")
        Assert.Equal("mainsql", CStr(lst.SearchNodeBySearchedList(byData).KeyValue))

        lst.RemoveAllNode()
        Assert.True(lst.IsNull)
        Assert.Null(lst.LastNode)
        ' RemoveAllNode also clears the contents of nested nodes: the sql node the test still
        ' holds has lost its data.
        Assert.Null(sqlNode.DataValue)
        Assert.Null(lst.SearchNodeBySearchedList(KeyPath("rpt")))
    End Sub

    <Fact>
    Public Sub SearchAndRemoveByValueOrKey()
        Dim lst As New CList
        For Each i As Integer In New Integer() {5, 3, 1}
            ' Data 5, 3, 1 get keys e, c, a (for example 5 gives "a" plus 4, which is "e"), so key
            ' order mirrors data order.
            lst.InsertAtBack(i, ChrW(AscW("a"c) + i - 1).ToString)
        Next
        ' option, searched value, expected data (0 = none); the searched value is compared with the node
        Dim cases(,) As Integer = {{SearchResultNode.Equal, 3, 3}, {SearchResultNode.NotEqual, 5, 3}, _
            {SearchResultNode.Greater, 3, 1}, {SearchResultNode.GreaterAndEqual, 3, 3}, _
            {SearchResultNode.Less, 3, 5}, {SearchResultNode.Less, 5, 0}, {SearchResultNode.LessAndEqual, 5, 5}}
        ' Each case is run once by data and once by key. Trace for Greater 3: 3 > 5 no, 3 > 3 no,
        ' 3 > 1 yes, so data 1 is found; Less 5 finds nothing because no data exceeds 5.
        For r As Integer = 0 To cases.GetUpperBound(0)
            For Each item As SearchByWhichItem In New SearchByWhichItem() {SearchByWhichItem.DataSearch, SearchByWhichItem.KeySearch}
                Dim v As IComparable = cases(r, 1)
                If item = SearchByWhichItem.KeySearch Then v = ChrW(AscW("a"c) + cases(r, 1) - 1).ToString
                ' node must be reset each pass because the routine overwrites it with the match.
                Dim node As CListNode = lst.HeaderNode, prev As CListNode = Nothing, found As Boolean
                lst.SearchNodeRoutine(item, CType(cases(r, 0), SearchResultNode), v, node, prev, found)
                ' An expected value of 0 means the search should fail.
                Assert.Equal(cases(r, 2) <> 0, found)
                If found Then Assert.Equal(cases(r, 2), CInt(node.DataValue))
            Next
        Next

        ' the start node goes in a variable: a property passed ByRef would be written back
        Dim ok As Boolean, start As CListNode = lst.HeaderNode
        ' After 3 and then the node keyed "a" are removed, only 5 remains and the tail has moved
        ' back to it.
        lst.RemoveSearchNode(SearchByWhichItem.DataSearch, SearchResultNode.Equal, 3, start, ok)
        Assert.True(ok)
        lst.RemoveSearchNode(SearchByWhichItem.KeySearch, SearchResultNode.Equal, "a", start, ok)
        Assert.True(ok)
        Assert.Equal("5", Walk(lst.HeaderNode))
        Assert.Equal(5, CInt(lst.LastNode.DataValue))
        start = lst.HeaderNode
        ' start is reset because the node it held has been removed; a value that matches nothing
        ' leaves ok False and the list unchanged.
        lst.RemoveSearchNode(SearchByWhichItem.DataSearch, SearchResultNode.Equal, 9, start, ok)
        Assert.False(ok)
        ' Greater 9 matches 5 (9 > 5), which removes the last node and leaves the list empty.
        lst.RemoveSearchNode(SearchByWhichItem.DataSearch, SearchResultNode.Greater, 9, start, ok)
        Assert.True(ok)
        Assert.True(lst.IsNull)
        ' An append after emptying works, so the head and tail were both reset.
        lst.InsertAtBack(7)
        Assert.Equal("7", Walk(lst.HeaderNode))
    End Sub

    ' A start node that is not the head and matches itself: the real predecessor is relinked, and
    ' removing the tail leaves a tail behind.
    <Fact>
    Public Sub RemoveSearchNodeFromMatchingStartNodeRelinksPredecessor()
        Dim lst As New CList, ok As Boolean
        Dim b As CListNode = Nothing, d As CListNode = Nothing
        For Each v As String In New String() {"a", "b", "c", "d"}
            Dim n As CListNode = lst.InsertAtBack(v)
            If v = "b" Then b = n
            If v = "d" Then d = n
        Next
        ' Start b matches itself, so a must be linked to c.
        lst.RemoveSearchNode(SearchByWhichItem.DataSearch, SearchResultNode.Equal, "b", b, ok)
        Assert.True(ok)
        Assert.Equal("acd", Walk(lst.HeaderNode))
        ' d is the tail, so the tail moves to c and the next append follows c, giving "ace".
        lst.RemoveSearchNode(SearchByWhichItem.DataSearch, SearchResultNode.Equal, "d", d, ok)
        Assert.True(ok)
        lst.InsertAtBack("e")
        Assert.Equal("ace", Walk(lst.HeaderNode))

        Dim sl As New CSearchList
        sl.InsertAtBack("a")
        Dim sb As CSearchNode = sl.InsertAtBack("b")
        sl.InsertAtBack("c")
        Dim sd As CSearchNode = sl.InsertAtBack("d")
        sl.RemoveSearchNode(SearchResultOption.Equal, "b", sb, ok)
        Assert.True(ok)
        sl.RemoveSearchNode(SearchResultOption.Equal, "d", sd, ok)
        Assert.True(ok)
        Assert.Equal("c", CStr(sl.LastNode.SearchValue))
        Assert.Equal("a", CStr(sl.HeaderNode.SearchValue))
        ' The same rules hold for CSearchList: a relinks to c, and c is now both the tail and a's
        ' next node.
        Assert.Same(sl.LastNode, sl.HeaderNode.NextNode)
    End Sub

    <Fact>
    Public Sub SearchListInsertSearchAndRemove()
        Dim sl As New CSearchList
        Dim b As CSearchNode = sl.InsertAtBack("b")
        sl.InsertAtFront("a")
        ' The key-search and Less options passed here are stored on the new node, as checked on
        ' the tail below.
        sl.InsertNode("c", SearchByWhichItem.KeySearch, SearchResultOption.Less, b, NodeInsertAction.AfterCurrentNode)
        Dim ab As CSearchNode = sl.InsertNode("ab", SearchByWhichItem.DataSearch, SearchResultOption.Equal, b, NodeInsertAction.BeforeCurrentNode)
        Dim s As String = "", n As CSearchNode = sl.HeaderNode
        Do While n IsNot Nothing
            s &= CStr(n.SearchValue) & ","
            n = n.NextNode
        Loop
        Assert.Equal("a,ab,b,c,", s)
        Assert.Equal(SearchResultOption.Less, sl.LastNode.SearchCompareOption)

        Dim node As CSearchNode = sl.HeaderNode, prev As CSearchNode = Nothing, found As Boolean
        ' Greater compares the searched value with each node, and "b" > "a" already holds at the
        ' head.
        sl.SearchNodeRoutine("b", SearchResultOption.Greater, node, prev, found)
        Assert.True(found)
        Assert.Equal("a", CStr(node.SearchValue))
        node = sl.HeaderNode
        sl.SearchNodeRoutine("b", SearchResultOption.Equal, node, prev, found)
        ' prev comes back as ab, the node just before the match b.
        Assert.Same(ab, prev)

        Dim ok As Boolean, start As CSearchNode = sl.HeaderNode
        ' Removing the tail c moves LastNode back to b.
        sl.RemoveSearchNode(SearchResultOption.Equal, "c", start, ok)
        Assert.True(ok)
        Assert.Equal("b", CStr(sl.LastNode.SearchValue))
        ' Removes the node given by reference, with no search.
        sl.RemoveSpecificNode(ab)
        ' start still points at the head "a", which matches itself and is removed, leaving b alone
        ' with no next node.
        sl.RemoveSearchNode(SearchResultOption.Equal, "a", start, ok)
        Assert.Same(b, sl.HeaderNode)
        Assert.Null(b.NextNode)
        start = sl.HeaderNode
        ' start is reset because the node it held was removed; "zz" matches nothing.
        sl.RemoveSearchNode(SearchResultOption.Equal, "zz", start, ok)
        Assert.False(ok)
    End Sub
End Class
