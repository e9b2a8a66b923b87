' Keeps report cells in a singly linked chain of TRPTCellListNode objects, tracking the head and a
' cached tail so that appends need no walk. Inserts, removals and searches all take SyncLock on
' the list object. Because that monitor is reentrant, they can call each other, such as IsNull or
' FindLastNode, while holding the lock. Searches compare a caller's IComparable value against each
' cell's CellContent or CellID, and searches driven by a criteria list add the matching cells to a
' new list. Most public operations clear mExcept on entry and store any caught exception there for
' ErrorException, returning Nothing or False instead of throwing.
Option Strict Off
Option Explicit On 
Public Class TRPTCellLinkedList
    Implements IDisposable

    'This variable is for holding the head pointer of the linkedlist
    Private mHeadNode As TRPTCellListNode
    Private mListName As String       '----This variable is for holding the name of the list in case if we'll have more than one lists.
    Private mListID As String         '---This variable is for holding the ID of the list
    ''' <summary>
    ''' Cached tail used by InsertAtBack for constant-time appends; every insert or removal that
    ''' changes the end of the chain must update it, or appends would attach to a stale node.
    ''' </summary>
    Private mLastNode As TRPTCellListNode         'This variable is for holding the last node of the list

    ' this will hold error, if any

    Private mExcept As System.Exception
    'Find out current node
    Private Sub FindOutCurrentNode(ByVal SearchNode As TRPTCellListNode, ByRef RefNode As TRPTCellListNode, ByRef PrevNode As TRPTCellListNode, ByRef blnFound As Boolean)
        ' Finds SearchNode by reference identity, walking from the head, and reports its
        ' predecessor. PrevNode comes back Nothing both when the match is the head and when
        ' nothing matched, so callers must check blnFound to tell the two apart.
        RefNode = mHeadNode
        PrevNode = Nothing
        blnFound = False

        SyncLock Me

            ' Uses Is, so a node holding an equal cell but being a different object does not count
            ' as found.
            Do While Not RefNode Is Nothing And Not blnFound
                If RefNode Is SearchNode Then
                    blnFound = True
                Else
                    PrevNode = RefNode
                    RefNode = RefNode.NextNode
                End If
            Loop
            ' Clears the outputs, which the loop otherwise leaves pointing at the tail, so a
            ' failed lookup never returns a stale predecessor.
            If blnFound = False Then
                RefNode = Nothing
                PrevNode = Nothing
            End If
        End SyncLock

    End Sub
    ''' <summary>
    ''' Puts the list into the empty state the other members expect: no head, no tail, no pending
    ''' error and empty name and ID.
    ''' </summary>
    Private Sub InitialPropertyValue()
        mHeadNode = Nothing
        mLastNode = Nothing
        mExcept = Nothing
        mListName = ""
        mListID = ""
    End Sub
    ''' <summary>
    ''' Tests one cell against one criterion taken from a CSearchNode. Because the comparison is
    ''' SearchValue.CompareTo(cell value), the operator reads from the search value's side. For
    ''' example, with SearchValue 10 and CellID 7, CompareTo is positive, so Greater and
    ''' GreaterAndEqual match, while Less does not.
    ''' </summary>
    Private Function CompareSearchValue(ByVal RefNode As TRPTCellListNode, ByVal SNode As SolvoRio.CSearchNode) As Boolean
        Dim blnFound As Boolean = False

        mExcept = Nothing

        Try

            With SNode
                ' Any compare option or search target not listed here falls through with blnFound
                ' still False, so the cell simply does not match.
                Select Case .SearchCompareOption
                    Case SolvoRio.CListEnum.SearchResultOption.Equal

                        Select Case .SearchOption
                            Case SolvoRio.CListEnum.SearchByWhichItem.DataSearch
                                If .SearchValue.CompareTo(RefNode.ReportCell.CellContent) = 0 Then
                                    blnFound = True
                                End If
                            Case SolvoRio.CListEnum.SearchByWhichItem.KeySearch
                                If .SearchValue.CompareTo(RefNode.ReportCell.CellID) = 0 Then
                                    blnFound = True
                                End If
                        End Select
                    Case SolvoRio.CListEnum.SearchResultOption.Greater
                        Select Case .SearchOption
                            Case SolvoRio.CListEnum.SearchByWhichItem.DataSearch
                                If .SearchValue.CompareTo(RefNode.ReportCell.CellContent) > 0 Then
                                    blnFound = True
                                End If
                            Case SolvoRio.CListEnum.SearchByWhichItem.KeySearch
                                If .SearchValue.CompareTo(RefNode.ReportCell.CellID) > 0 Then
                                    blnFound = True
                                End If
                        End Select
                    Case SolvoRio.CListEnum.SearchResultOption.GreaterAndEqual
                        Select Case .SearchOption
                            Case SolvoRio.CListEnum.SearchByWhichItem.DataSearch
                                If .SearchValue.CompareTo(RefNode.ReportCell.CellContent) >= 0 Then
                                    blnFound = True
                                End If
                            Case SolvoRio.CListEnum.SearchByWhichItem.KeySearch
                                If .SearchValue.CompareTo(RefNode.ReportCell.CellID) >= 0 Then
                                    blnFound = True
                                End If
                        End Select

                    Case SolvoRio.CListEnum.SearchResultOption.Less

                        Select Case .SearchOption
                            Case SolvoRio.CListEnum.SearchByWhichItem.DataSearch
                                If .SearchValue.CompareTo(RefNode.ReportCell.CellContent) < 0 Then
                                    blnFound = True
                                End If
                            Case SolvoRio.CListEnum.SearchByWhichItem.KeySearch
                                If .SearchValue.CompareTo(RefNode.ReportCell.CellID) < 0 Then
                                    blnFound = True
                                End If
                        End Select
                    Case SolvoRio.CListEnum.SearchResultOption.LessAndEqual

                        Select Case .SearchOption
                            Case SolvoRio.CListEnum.SearchByWhichItem.DataSearch
                                If .SearchValue.CompareTo(RefNode.ReportCell.CellContent) <= 0 Then
                                    blnFound = True
                                End If
                            Case SolvoRio.CListEnum.SearchByWhichItem.KeySearch
                                If .SearchValue.CompareTo(RefNode.ReportCell.CellID) <= 0 Then
                                    blnFound = True
                                End If
                        End Select
                    Case SolvoRio.CListEnum.SearchResultOption.NotEqual

                        Select Case .SearchOption
                            Case SolvoRio.CListEnum.SearchByWhichItem.DataSearch
                                If .SearchValue.CompareTo(RefNode.ReportCell.CellContent) <> 0 Then
                                    blnFound = True
                                End If
                            Case SolvoRio.CListEnum.SearchByWhichItem.KeySearch
                                If .SearchValue.CompareTo(RefNode.ReportCell.CellID) <> 0 Then
                                    blnFound = True
                                End If
                        End Select
                End Select
            End With


        Catch ex As Exception
            ' A comparison that throws, for example because the cell value's type does not match,
            ' counts as no match; the exception is kept in mExcept until the next call resets it.
            mExcept = ex
            blnFound = False

        End Try

        Return blnFound
    End Function
    ''' <summary>
    ''' For each criterion in the chain starting at SearchStartNode, scans the cells from StartNode
    ''' and appends the first matching cell to the result list. The result therefore holds at most
    ''' one cell per criterion, in criterion order. A cell matching several criteria appears once
    ''' for each of them.
    ''' </summary>
    Private Function SearchingWebNode(ByVal StartNode As TRPTCellListNode, ByVal SearchStartNode As SolvoRio.CSearchNode) As TRPTCellLinkedList
        Dim blnFound As Boolean = False
        Dim blnSecondFound As Boolean = False
        Dim LastNode As TRPTCellListNode, MatchedLinkedList As TRPTCellLinkedList, TheSearchNode, SecondStartNode As SolvoRio.CSearchNode

        MatchedLinkedList = Nothing
        LastNode = StartNode
        TheSearchNode = SearchStartNode
        blnSecondFound = False
        mExcept = Nothing

        Try
            '----Start comparing the list
            SyncLock Me

                While Not TheSearchNode Is Nothing
                    ' Remembers the current criterion so the loop can advance along its NextNode
                    ' after the inner scan.
                    SecondStartNode = TheSearchNode
                    blnFound = False
                    LastNode = StartNode
                    Do While Not LastNode Is Nothing
                        blnFound = CompareSearchValue(LastNode, TheSearchNode)
                        If blnFound = True Then

                            ' The result list is created only on the first match, so a search with
                            ' no matches returns Nothing rather than an empty list.
                            If MatchedLinkedList Is Nothing Then
                                MatchedLinkedList = New TRPTCellLinkedList
                            End If

                            MatchedLinkedList.InsertAtBack(LastNode.ReportCell)
                            ' Stops at the first matching cell for this criterion; later cells
                            ' that also match are not collected.
                            Exit Do
                        End If
                        LastNode = LastNode.NextNode
                    Loop
                    TheSearchNode = SecondStartNode.NextNode
                End While

            End SyncLock

        Catch ex As Exception
            ' On failure, the partly built result is disposed and Nothing is returned, so callers
            ' never receive a half-filled list. The exception is left in mExcept.
            Try
                If Not MatchedLinkedList Is Nothing Then
                    MatchedLinkedList.Dispose()
                End If
                MatchedLinkedList = Nothing
                mExcept = ex

            Catch
            End Try

        End Try

        Return MatchedLinkedList
    End Function
    ''' <summary>
    ''' Disposes every node reachable from StartUpNode by following NextNode. It does not reset the
    ''' head or tail fields, so RemoveAllNode clears them afterwards.
    ''' </summary>
    Private Sub RemoveAllWebNode(ByRef StartUpNode As TRPTCellListNode)
        Dim LastNode, CurrentNode As TRPTCellListNode
        LastNode = StartUpNode
        CurrentNode = Nothing
        'Start working on the list to remove all node
        Try
            SyncLock Me

                Do While Not LastNode Is Nothing
                    CurrentNode = LastNode
                    ' The next link is read before the current node is disposed, so the walk does
                    ' not depend on the node's state after disposal.
                    LastNode = LastNode.NextNode
                    CurrentNode.Dispose()
                    CurrentNode = Nothing
                Loop
            End SyncLock

        Catch
            'Don't do anything here
        End Try
    End Sub


    '-----This property is for specifying the list ID
    Public Property LinkedListID() As String
        Get
            LinkedListID = mListID
        End Get
        Set(ByVal Value As String)
            mListID = Value
        End Set
    End Property

    '--this property is for specifying the list name.
    Public Property LinkedListName() As String
        Get
            LinkedListName = mListName
        End Get
        Set(ByVal Value As String)
            mListName = Value
        End Set
    End Property


    ' Head/beginning node
    Public Property HeaderNode() As TRPTCellListNode
        Get
            HeaderNode = mHeadNode
        End Get
        Set(ByVal Value As TRPTCellListNode)
            ' Replacing the head re-derives the tail by walking the new chain. Setting Nothing
            ' forgets the chain without disposing its nodes.
            mHeadNode = Value

            SyncLock Me

                If Not mHeadNode Is Nothing Then
                    FindLastNode()
                Else
                    mLastNode = Nothing
                End If
            End SyncLock

        End Set
    End Property

    '-----This is a property for locating the last node of this list---
    Public ReadOnly Property LastNode() As TRPTCellListNode
        Get
            ' Re-walks the whole chain on every read to refresh the cached tail, so each read
            ' costs time proportional to the list length.
            SyncLock Me

                If Not IsNull() Then
                    FindLastNode()

                Else
                    mLastNode = Nothing
                End If
            End SyncLock

            LastNode = mLastNode

        End Get
    End Property


    ' this property only return to you at point-ing time
    Public ReadOnly Property ErrorException() As System.Exception
        Get
            ' Holds the exception from the most recent failing operation. Because most operations
            ' reset it on entry, it must be read right after the call in question.
            ErrorException = mExcept
        End Get
    End Property


    ' destructor class
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposes every node and returns the list to its empty state. The list object itself can
        ' still be used afterwards, for example by inserting into it again.
        RemoveAllNode()
        mHeadNode = Nothing
        mLastNode = Nothing
        mListName = ""
        mListID = ""
    End Sub

    ' constructor
    Public Sub New(ByVal strListID As String, ByVal strListName As String)
        ' Runs the default constructor first so every field is reset before the name and ID are
        ' applied.
        MyClass.New()    ' call default

        mListName = strListName
        mListID = strListID
    End Sub

    ' Default constructor 
    Public Sub New()
        MyBase.New()
        InitialPropertyValue()

    End Sub

    Public Function IsNull() As Boolean
        Dim Flag As Boolean = False
        ' The SyncLock is reentrant for the same thread, so IsNull can be called safely from
        ' methods that already hold the lock.
        SyncLock Me

            If mHeadNode Is Nothing Then
                Flag = True

            End If
        End SyncLock
        IsNull = Flag
    End Function

    'Last Node is for finding out node
    Public Sub FindLastNode()
        Dim LastNode As TRPTCellListNode

        ' Walks from the head and leaves mLastNode on the final node. On an empty list, mLastNode
        ' is left as it was, which is why callers set it to Nothing themselves in that case.
        mExcept = Nothing

        Try
            SyncLock Me

                If Not IsNull() Then

                    LastNode = mHeadNode
                    Do While Not LastNode Is Nothing
                        mLastNode = LastNode
                        LastNode = LastNode.NextNode
                    Loop
                End If
            End SyncLock

        Catch ex As Exception
            mExcept = ex
        End Try
    End Sub

    Public Sub RemoveAllNode()
        'Uses this first


        SyncLock Me

            ' Disposes all nodes and then clears both ends, keeping the empty-list state
            ' consistent: head and tail are both Nothing.
            RemoveAllWebNode(mHeadNode)
            mHeadNode = Nothing
            mLastNode = Nothing
        End SyncLock
    End Sub


    ''' <summary>
    ''' Removes the first node, at or after StartUpNode, whose cell satisfies the criterion, and
    ''' reports the outcome through Succeeded. StartUpNode is only read here, because the search
    ''' works on a copy. Succeeded is False for an empty list or when no node matches.
    ''' </summary>
    Public Sub RemoveSearchNode(ByVal ByItem As SolvoRio.CListEnum.SearchByWhichItem, ByVal SearchResult As SolvoRio.CListEnum.SearchResultNode, ByVal ItemValue As IComparable, ByRef StartUpNode As TRPTCellListNode, ByRef Succeeded As Boolean)
        Dim PrevNode, CurrentNode As TRPTCellListNode
        Dim Flag As Boolean = False

        Try

            SyncLock Me
                If Not IsNull() Then
                    'Find out the node

                    CurrentNode = StartUpNode

                    ' On a match, CurrentNode is the node found and PrevNode is the node before it
                    ' in the walk, or Nothing if the first node examined matched.
                    SearchNodeRoutine(ByItem, SearchResult, ItemValue, CurrentNode, PrevNode, Flag)

                    ' A match at a StartUpNode other than the head comes back without PrevNode, so
                    ' the real predecessor is found from the head.
                    If Flag = True And PrevNode Is Nothing Then FindOutCurrentNode(CurrentNode, CurrentNode, PrevNode, Flag)

                    ' Relinking example: for the chain A, B, C with B matched, PrevNode A,
                    ' A.NextNode becomes C; head and tail stay as they are. Removing the sole node
                    ' makes the head Nothing through the NextNode of that node, and the tail
                    ' Nothing through PrevNode.
                    If Flag = True Then

                        If Not PrevNode Is Nothing Then

                            PrevNode.NextNode = CurrentNode.NextNode

                        End If
                        If CurrentNode Is mHeadNode Then
                            mHeadNode = CurrentNode.NextNode
                        End If
                        ' When the tail is removed, its predecessor becomes the new tail, so later
                        ' appends stay correct.
                        If CurrentNode Is mLastNode Then
                            mLastNode = PrevNode
                        End If

                        'Remove node here
                        'Now implement protection
                        CurrentNode.Dispose()

                        CurrentNode = Nothing
                    End If
                Else
                    ' An empty list reports failure without searching.
                    Flag = False
                End If
            End SyncLock

        Catch ex As Exception
            mExcept = ex
        End Try

        'OK, Report statement
        Succeeded = Flag

    End Sub

    'Insert node at random
    Public Function InsertNode(ByVal ReportCell As TRPTCellStruct, Optional ByVal CurrentNode As TRPTCellListNode = Nothing, Optional ByVal InsertOption As SolvoRio.CListEnum.NodeInsertAction = SolvoRio.CListEnum.NodeInsertAction.AfterCurrentNode) As TRPTCellListNode
        ' Creates and links an empty node through the position-only overload, then stores the cell
        ' in it. If that overload recorded an error, Nothing is returned even when a node object
        ' exists.
        Dim NewNode As TRPTCellListNode = InsertNode(InsertOption, CurrentNode)

        If mExcept Is Nothing Then
            ' insert ok, retrieve error
            If Not NewNode Is Nothing Then

                ' assign value here
                With NewNode
                    .ReportCell = ReportCell
                End With
            End If
        Else
            NewNode = Nothing
        End If

        Return NewNode

    End Function

    'This function is for insert the new node js before thg current node or after the current node
    Public Function InsertNode(ByVal InsertAction As SolvoRio.CListEnum.NodeInsertAction, Optional ByVal CurrentNode As TRPTCellListNode = Nothing) As TRPTCellListNode
        ' Creates a node and links it relative to CurrentNode. On an empty list, the new node
        ' becomes both head and tail, whatever the action.
        Dim blnFound As Boolean, RefNode, NewNode, PrevNode As TRPTCellListNode
        'Try to clear that GarbageCollecting object
        PrevNode = Nothing
        RefNode = Nothing
        mExcept = Nothing

        Try
            SyncLock Me

                NewNode = New TRPTCellListNode
                'Check the head node
                If IsNull() Then
                    mHeadNode = NewNode
                    mLastNode = NewNode
                Else
                    If Not CurrentNode Is Nothing Then

                        FindOutCurrentNode(CurrentNode, RefNode, PrevNode, blnFound)

                        ' If CurrentNode is Nothing or not in this list, the head is used as the
                        ' reference point.
                        If blnFound = False Then
                            RefNode = mHeadNode
                        End If

                    Else
                        RefNode = mHeadNode
                    End If

                    ' Example: for the list A, B, C with CurrentNode B, BeforeCurrentNode gives A,
                    ' N, B, C and AfterCurrentNode gives A, B, N, C. With no CurrentNode, Before
                    ' makes N the new head, while After places N after A, not at the end.
                    Select Case InsertAction
                        Case SolvoRio.CListEnum.NodeInsertAction.BeforeCurrentNode
                            'If the refnode is equal to header node then reference that node
                            If (RefNode Is mHeadNode) Then
                                NewNode.NextNode = mHeadNode
                                mHeadNode = NewNode
                            Else
                                If Not PrevNode Is Nothing Then
                                    NewNode.NextNode = PrevNode.NextNode
                                    PrevNode.NextNode = NewNode
                                Else
                                    NewNode.Dispose()
                                    NewNode = Nothing
                                End If
                            End If

                        Case SolvoRio.CListEnum.NodeInsertAction.AfterCurrentNode
                            ' The new node takes over RefNode's successor before RefNode points at
                            ' it, so the rest of the chain is not lost.
                            NewNode.NextNode = RefNode.NextNode
                            RefNode.NextNode = NewNode

                            ' Inserting after the tail makes the new node the tail, which keeps
                            ' InsertAtBack correct.
                            If mLastNode Is RefNode Then
                                mLastNode = NewNode
                            End If
                    End Select

                End If


            End SyncLock

        Catch ex As Exception
            ' Any failure during an insert empties the entire list through RemoveAllNode and
            ' returns Nothing, with the exception kept in mExcept.
            mExcept = ex

            Try
                RemoveAllNode()
                NewNode = Nothing
            Catch
            End Try

        End Try

        'After that must be error report here
        Return (NewNode)
    End Function

    'This function is for insert node at front.

    Public Function InsertAtFront(Optional ByVal ReportCell As TRPTCellStruct = Nothing) As TRPTCellListNode
        ' Puts the cell in a new node at the head. On a non-empty list, the tail is left
        ' unchanged.
        Dim NewNode As TRPTCellListNode
        mExcept = Nothing
        Try
            SyncLock Me

                NewNode = New TRPTCellListNode
                NewNode.ReportCell = ReportCell

                'Check the head node
                If IsNull() Then
                    mHeadNode = NewNode
                    mLastNode = NewNode
                Else

                    ' The old head becomes the new node's successor before the head moves, so no
                    ' existing node is lost.
                    NewNode.NextNode = mHeadNode
                    mHeadNode = NewNode

                End If

            End SyncLock

        Catch ex As Exception

            ' As with the other inserts, a failure here empties the whole list and returns
            ' Nothing.
            mExcept = ex
            Try
                RemoveAllNode()
                NewNode = Nothing
            Catch
            End Try

        End Try

        'After that must be error report here
        Return (NewNode)

    End Function

    Public Function InsertAtBack(Optional ByVal ReportCell As TRPTCellStruct = Nothing) As TRPTCellListNode
        ' Appends in constant time using the cached tail, with no walk. This depends on mLastNode
        ' being the real last node.
        Dim NewNode As TRPTCellListNode
        mExcept = Nothing

        Try

            SyncLock Me
                'Implement protection here
                NewNode = New TRPTCellListNode  'Initiate node here

                NewNode.ReportCell = ReportCell

                'Check the head node
                If IsNull() Then
                    mHeadNode = NewNode
                    mLastNode = NewNode

                Else

                    NewNode.NextNode = Nothing
                    ' The old tail is linked to the new node, and only then is the tail moved;
                    ' reversing these steps would orphan the new node.
                    mLastNode.NextNode = NewNode
                    mLastNode = NewNode
                End If
            End SyncLock

        Catch ex As Exception

            ' A failure empties the whole list and returns Nothing, leaving the exception in
            ' mExcept.
            mExcept = ex

            Try
                RemoveAllNode()
                NewNode = Nothing
            Catch
            End Try

        End Try

        'After that must be error report here
        Return (NewNode)

    End Function

    Public Function SearchNodeBySearchedList(ByVal SearchList As SolvoRio.CSearchList) As TRPTCellLinkedList
        ' Runs every criterion in SearchList against this list and returns a new list of the
        ' matching cells. It returns Nothing when this list is empty, when nothing matched or when
        ' an error occurred.
        Dim LastNodeFound As TRPTCellLinkedList
        Dim NodeToStart As TRPTCellListNode, SNode As SolvoRio.CSearchNode
        mExcept = Nothing
        LastNodeFound = Nothing  ' Initiate first

        Try
            'Check the head node
            If Not IsNull() Then

                SyncLock Me


                    ' The scan always starts at the head, so every cell is a candidate for each
                    ' criterion.
                    NodeToStart = mHeadNode

                    'Start comparing the list

                    SNode = SearchList.HeaderNode
                    ' SearchList.HeaderNode is the first criterion; SearchingWebNode follows the
                    ' rest through each criterion's NextNode.
                    LastNodeFound = SearchingWebNode(NodeToStart, SNode)


                End SyncLock

            End If

        Catch ex As Exception

            ' After a failure, any result list is disposed so no partial match list is returned.
            mExcept = ex

            Try
                LastNodeFound.Dispose()
                LastNodeFound = Nothing
            Catch
            End Try

        End Try


        Return (LastNodeFound)

    End Function

    ''' <summary>
    ''' Walks forward from the caller's RefNode until a cell satisfies the criterion, comparing
    ''' ItemValue.CompareTo against CellContent or CellID. The operator reads from ItemValue's side,
    ''' as in CompareSearchValue. On return, RefNode is the matching node or Nothing. PreviousNode
    ''' is the node examined just before it, or the last node examined if nothing matched.
    ''' </summary>
    Public Sub SearchNodeRoutine(ByVal ByItem As SolvoRio.CListEnum.SearchByWhichItem, ByVal SearchResult As SolvoRio.CListEnum.SearchResultNode, ByVal ItemValue As IComparable, ByRef RefNode As TRPTCellListNode, ByRef PreviousNode As TRPTCellListNode, ByRef blnFound As Boolean)

        PreviousNode = Nothing
        blnFound = False
        mExcept = Nothing

        Try
            SyncLock Me

                ' The loop also stops at the end of the chain, so a start node of Nothing returns
                ' at once with no match.
                Do While Not RefNode Is Nothing And Not blnFound


                    ' A ByItem or SearchResult value not handled below never sets blnFound, so the
                    ' walk runs to the end and reports no match.
                    Select Case ByItem
                        Case SolvoRio.CListEnum.SearchByWhichItem.DataSearch

                            Select Case SearchResult

                                Case SolvoRio.CListEnum.SearchResultNode.Equal
                                    If ItemValue.CompareTo(RefNode.ReportCell.CellContent) = 0 Then
                                        blnFound = True
                                    End If

                                Case SolvoRio.CListEnum.SearchResultNode.Greater
                                    If ItemValue.CompareTo(RefNode.ReportCell.CellContent) > 0 Then
                                        blnFound = True
                                    End If

                                Case SolvoRio.CListEnum.SearchResultNode.GreaterAndEqual
                                    If ItemValue.CompareTo(RefNode.ReportCell.CellContent) >= 0 Then
                                        blnFound = True
                                    End If

                                Case SolvoRio.CListEnum.SearchResultNode.Less
                                    If ItemValue.CompareTo(RefNode.ReportCell.CellContent) < 0 Then
                                        blnFound = True
                                    End If

                                Case SolvoRio.CListEnum.SearchResultNode.LessAndEqual
                                    If ItemValue.CompareTo(RefNode.ReportCell.CellContent) <= 0 Then
                                        blnFound = True
                                    End If

                                Case SolvoRio.CListEnum.SearchResultNode.NotEqual
                                    If ItemValue.CompareTo(RefNode.ReportCell.CellContent) <> 0 Then
                                        blnFound = True
                                    End If


                            End Select

                        Case SolvoRio.CListEnum.SearchByWhichItem.KeySearch
                            Select Case SearchResult
                                Case SolvoRio.CListEnum.SearchResultNode.Equal
                                    If ItemValue.CompareTo(RefNode.ReportCell.CellID) = 0 Then
                                        blnFound = True
                                    End If

                                Case SolvoRio.CListEnum.SearchResultNode.Greater
                                    If ItemValue.CompareTo(RefNode.ReportCell.CellID) > 0 Then
                                        blnFound = True
                                    End If

                                Case SolvoRio.CListEnum.SearchResultNode.GreaterAndEqual
                                    If ItemValue.CompareTo(RefNode.ReportCell.CellID) >= 0 Then
                                        blnFound = True
                                    End If

                                Case SolvoRio.CListEnum.SearchResultNode.Less
                                    If ItemValue.CompareTo(RefNode.ReportCell.CellID) < 0 Then
                                        blnFound = True
                                    End If

                                Case SolvoRio.CListEnum.SearchResultNode.LessAndEqual
                                    If ItemValue.CompareTo(RefNode.ReportCell.CellID) <= 0 Then
                                        blnFound = True
                                    End If

                                Case SolvoRio.CListEnum.SearchResultNode.NotEqual

                                    If ItemValue.CompareTo(RefNode.ReportCell.CellID) <> 0 Then
                                        blnFound = True
                                    End If

                            End Select

                    End Select


                    ' The node is advanced only when there is no match, so on success RefNode
                    ' still points at the matching node.
                    If Not blnFound Then
                        PreviousNode = RefNode
                        RefNode = RefNode.NextNode
                    End If
                Loop
            End SyncLock
        Catch ex As Exception
            ' A failed comparison ends the search as not found; RefNode is left where the
            ' exception occurred.
            mExcept = ex
            blnFound = False
        End Try

    End Sub

End Class
