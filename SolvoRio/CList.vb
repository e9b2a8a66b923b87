#Region "Implementation of Link-List Class"
''' <summary>
''' CList is a singly linked list of CListNode objects, and any node may head its own chain of child
''' nodes. The search and remove methods walk this tree. Public members lock on the instance itself.
''' Monitor locks are re-entrant, so the nested calls to IsNull and FindLastNode inside a held lock
''' do not block. Outside code that locks on the same instance shares this lock. Most methods store
''' a failure in mExcept instead of throwing and clear it first, so ErrorException describes only
''' the latest call.
''' </summary>
Public Class CList
    Implements IDisposable
#Region " Class Private Member "
    '// Pointing to head node of current list
    Private mHeadNode As CListNode

    '// List Name
    Private mListName As String
    '// List ID
    Private mListID As String

    '// Cache last node when last time insert
    Private mLastNode As CListNode

    '// Last Exception object
    Private mExcept As Exception

    '/////////////////////////////////////////////////////////////////////
    '//  Method      : Private FindOutCurrentNode
    '//  Abstract    : Find out selected current node on the current list.
    '//                If the current node is there and succeeded to find
    '//                out it then we will store the requested infor to
    '//                the associated input parameters.
    '//  Parameters  : ByVal SearchNode as CListNode
    '//                  * the requested search list node
    '//                ByRef RefNode as CListNode
    '//                  * the searching list node
    '//                ByRef PrevNode as CListNode
    '//                  * the node list prior to searching node (RefNode)
    '//                ByRef blnFound as Boolean
    '//                  * true if found, otherwise false
    '//  Return(s)   : None(void)
    '/////////////////////////////////////////////////////////////////////
    Private Sub FindOutCurrentNode(ByVal SearchNode As CListNode, ByRef RefNode As CListNode, ByRef PrevNode As CListNode, ByRef blnFound As Boolean)
        '// Reset result to safe default value
        RefNode = mHeadNode
        PrevNode = Nothing
        blnFound = False

        SyncLock Me
            Do Until ((RefNode Is Nothing) Or blnFound)
                ' Matching is by reference identity, so another node with equal values is not
                ' found. Only the top-level chain is walked, never child chains.
                If Object.ReferenceEquals(RefNode, SearchNode) Then
                    blnFound = True
                Else
                    PrevNode = RefNode
                    RefNode = RefNode.NextNode
                End If
            Loop

            ' On a miss both outputs are Nothing. On a hit at the head PrevNode stays Nothing,
            ' which is how callers recognise the head.
            If (Not blnFound) Then
                RefNode = Nothing
                PrevNode = Nothing
            End If
        End SyncLock
    End Sub

    '/////////////////////////////////////////////////////////////////////
    '//  Method      : Private InitialPropertyValue
    '//  Abstract    : Initial private member variables value to be the
    '//                safe default value.
    '/////////////////////////////////////////////////////////////////////
    Private Sub InitialPropertyValue()
        mHeadNode = Nothing
        mLastNode = Nothing
        mExcept = Nothing
        mListName = ""
        mListID = ""
    End Sub

    '///////////////////////////////////////////////////////////////////////////////
    '//  Method      : Private CompareSearchValue
    '//  Abstract    : Compare both search node value and reference node(current node
    '//                of searching) value which is depending on association of
    '//                reference node next node whether have any child node, if the
    '//                next node is not existed any child web node available or the
    '//                input search list is come to end of list, then recursive
    '//                searching will be back.
    '//  Parameter   : ByVal RefNode As CListNode
    '//                  * current list node (reference node)
    '//                ByVal SNode As CSearchNode
    '//                  * searching list node
    '//  Return(s)   : True / False
    '///////////////////////////////////////////////////////////////////////////////
    Private Function CompareSearchValue(ByVal RefNode As CListNode, ByVal SNode As CSearchNode) As Boolean
        ' Any option combination not listed below leaves the result False.
        Dim blnResult As Boolean = False

        ' Cleared on every call, so after a search walk only an exception from the last comparison
        ' made is kept.
        mExcept = Nothing
        Try
            With SNode
                ' Every test compares the search value against the node value, not the other way
                ' round. So Greater matches a node whose value is below the search value. With a
                ' search value of 10, a node holding 5 gives 10.CompareTo(5) > 0 and matches,
                ' while a node holding 15 does not.
                Select Case .SearchCompareOption
                    Case CListEnum.SearchResultOption.Equal '// Compare equal
                        Select Case .SearchOption
                            Case CListEnum.SearchByWhichItem.DataSearch
                                If (.SearchValue.CompareTo(RefNode.DataValue) = 0) Then
                                    blnResult = True
                                End If

                            Case CListEnum.SearchByWhichItem.KeySearch
                                If (.SearchValue.CompareTo(RefNode.KeyValue) = 0) Then
                                    blnResult = True
                                End If

                        End Select

                    Case CListEnum.SearchResultOption.Greater '// Greater
                        Select Case .SearchOption
                            Case CListEnum.SearchByWhichItem.DataSearch
                                If (.SearchValue.CompareTo(RefNode.DataValue) > 0) Then
                                    blnResult = True
                                End If

                            Case CListEnum.SearchByWhichItem.KeySearch
                                If (.SearchValue.CompareTo(RefNode.KeyValue) > 0) Then
                                    blnResult = True
                                End If

                        End Select

                    Case CListEnum.SearchResultOption.GreaterAndEqual '// Greater and equal
                        Select Case .SearchOption
                            Case CListEnum.SearchByWhichItem.DataSearch
                                If (.SearchValue.CompareTo(RefNode.DataValue) >= 0) Then
                                    blnResult = True
                                End If

                            Case CListEnum.SearchByWhichItem.KeySearch
                                If (.SearchValue.CompareTo(RefNode.KeyValue) >= 0) Then
                                    blnResult = True
                                End If

                        End Select

                    Case CListEnum.SearchResultOption.Less '// Less
                        Select Case .SearchOption
                            Case CListEnum.SearchByWhichItem.DataSearch
                                If (.SearchValue.CompareTo(RefNode.DataValue) < 0) Then
                                    blnResult = True
                                End If

                            Case CListEnum.SearchByWhichItem.KeySearch
                                If (.SearchValue.CompareTo(RefNode.KeyValue) < 0) Then
                                    blnResult = True
                                End If

                        End Select

                    Case CListEnum.SearchResultOption.LessAndEqual '// Less and equal
                        Select Case .SearchOption
                            Case CListEnum.SearchByWhichItem.DataSearch
                                If (.SearchValue.CompareTo(RefNode.DataValue) <= 0) Then
                                    blnResult = True
                                End If

                            Case CListEnum.SearchByWhichItem.KeySearch
                                If (.SearchValue.CompareTo(RefNode.KeyValue) <= 0) Then
                                    blnResult = True
                                End If

                        End Select

                    Case CListEnum.SearchResultOption.NotEqual '// Not equal
                        Select Case .SearchOption
                            Case CListEnum.SearchByWhichItem.DataSearch
                                If (.SearchValue.CompareTo(RefNode.DataValue) <> 0) Then
                                    blnResult = True
                                End If

                            Case CListEnum.SearchByWhichItem.KeySearch
                                If (.SearchValue.CompareTo(RefNode.KeyValue) <> 0) Then
                                    blnResult = True
                                End If

                        End Select

                End Select

            End With

        Catch ex As Exception
            ' A CompareTo that throws counts as no match instead of ending the search. This
            ' happens, for example, when the two values are of different types or the search value
            ' is Nothing.
            mExcept = ex
            blnResult = False
        End Try

        CompareSearchValue = blnResult

    End Function

    '//////////////////////////////////////////////////////////////////////////////////////
    '//  Method      : Private SearchingWebNode
    '//  Abstract    : Searching available node according to given search list.
    '//  Parameter   : ByVal StartNode As CListNode
    '//                  * start node of searching 
    '//                ByVal SearchStartNode As CSearchNode
    '//                  * searching node
    '//  Return(s)   : Node
    '//////////////////////////////////////////////////////////////////////////////////////
    Private Function SearchingWebNode(ByVal StartNode As CListNode, ByVal SearchStartNode As CSearchNode) As CListNode
        ' With criteria A then B, the result is the first child matching B under the first
        ' top-level node matching A. Each further criterion applies one child level deeper.
        Dim RefNode As CListNode = StartNode : Dim SearchNode As CSearchNode = SearchStartNode
        Dim blnResult As Boolean = False
        Dim ResultNode As CListNode = Nothing

        mExcept = Nothing
        Try
            SyncLock Me
                Do Until ((RefNode Is Nothing))
                    With SearchNode
                        ' Only the first sibling that meets the current criterion is followed. The
                        ' loop then ends with that node, if this was the last criterion, or with
                        ' whatever its child chain yields for the next criterion. Later siblings
                        ' are never tried, so a descent that finds nothing returns Nothing even
                        ' when another sibling could have led to a match.
                        blnResult = CompareSearchValue(RefNode, SearchNode)
                        If blnResult Then
                            If .NextNode Is Nothing Then
                                ResultNode = RefNode
                                Exit Do
                            Else
                                SearchNode = .NextNode
                                If RefNode.FirstChildNode IsNot Nothing Then
                                    ResultNode = SearchingWebNode(RefNode.FirstChildNode, SearchNode)
                                    Exit Do
                                Else
                                    ' A match that still has criteria left but no child nodes ends
                                    ' the whole search with Nothing.
                                    Exit Do
                                End If
                            End If
                        Else
                        End If
                    End With

                    RefNode = RefNode.NextNode
                Loop
            End SyncLock

        Catch ex As Exception
            ResultNode = Nothing
            mExcept = ex
        End Try

        SearchingWebNode = ResultNode

    End Function

    '//////////////////////////////////////////////////////////////////////////////////////
    '//  Method      : Private RemoveAllWebNode
    '//  Abstract    : Deleting all associating web node
    '//  Parameter   : ByRef StartUpNode As CListNode
    '//                  * start node of deleting
    '//  Return(s)   : None (void)
    '//////////////////////////////////////////////////////////////////////////////////////
    Private Sub RemoveAllWebNode(ByRef StartUpNode As CListNode)
        Dim RefNode As CListNode = StartUpNode : Dim ReleaseNode As CListNode = Nothing

        ' Any exception during release ends the walk silently and mExcept is not set. A partial
        ' release is therefore not reported to callers.
        Try
            Dim refRemoveNode As CListNode : Dim refCurrentNode As CListNode : Dim refTempNode As CListNode
            SyncLock Me
                Do While (RefNode IsNot Nothing)
                    refTempNode = RefNode
                    ' Children are released before their parent, depth first, at every level.
                    If (refTempNode.FirstChildNode IsNot Nothing) Then '// If child node is there then we need to remove all child web nodes
                        refRemoveNode = refTempNode : refCurrentNode = refRemoveNode.FirstChildNode
                        RemoveAllWebNode(refCurrentNode)
                        refRemoveNode.FirstChildNode = refCurrentNode
                    End If
                    ' The next sibling is read before Dispose, so the walk never depends on the
                    ' state of a disposed node.
                    ReleaseNode = RefNode : RefNode = refTempNode.NextNode
                    ReleaseNode.Dispose() : ReleaseNode = Nothing : refTempNode = Nothing
                Loop
            End SyncLock
        Catch
        End Try
    End Sub
#End Region

#Region " Class Property "
    '/////////////////////////////////////////////////////////////////////
    '//  Property    : LinkedListID 
    '//  Access Mode : Public Property Read/Write  
    '//  Abstract    : Linked List unique ID  
    '//  Return Type : String 
    '//  Note        :  
    '/////////////////////////////////////////////////////////////////////
    Public Property LinkedListID() As String
        Get
            Return mListID
        End Get
        Set(ByVal Value As String)
            mListID = Value
        End Set
    End Property

    '/////////////////////////////////////////////////////////////////////
    '//  Property    : LinkedListName 
    '//  Access Mode : Public Property Read/Write  
    '//  Abstract    : Linked List name
    '//  Return Type : String 
    '//  Note        :  
    '/////////////////////////////////////////////////////////////////////
    Public Property LinkedListName() As String
        Get
            Return mListName
        End Get
        Set(ByVal Value As String)
            mListName = Value
        End Set
    End Property

    '/////////////////////////////////////////////////////////////////////
    '//  Property    : HeaderNode 
    '//  Access Mode : Public Property Read/Write  
    '//  Abstract    :  
    '//  Return Type : CListNode 
    '//  Note        :  
    '/////////////////////////////////////////////////////////////////////
    Public Property HeaderNode() As CListNode
        Get
            Return mHeadNode
        End Get
        Set(ByVal Value As CListNode)
            ' The previous chain is not released here. The tail cache is then rebuilt by walking
            ' the new chain, so InsertAtBack appends to the real end of a chain that was built by
            ' hand.
            mHeadNode = Value

            SyncLock Me
                If (Not (mHeadNode Is Nothing)) Then
                    Call FindLastNode()
                Else
                    mLastNode = Nothing
                End If
            End SyncLock
        End Set
    End Property

    '/////////////////////////////////////////////////////////////////////
    '//  Property    : LastNode 
    '//  Access Mode : Public Property Read  
    '//  Abstract    :  
    '//  Return Type : CListNode 
    '//  Note        :  
    '/////////////////////////////////////////////////////////////////////
    Public ReadOnly Property LastNode() As CListNode
        Get

            ' The tail is recomputed on every read by walking the whole chain. Each call costs
            ' time proportional to the list length and also refreshes mLastNode.
            SyncLock Me
                If (Not IsNull()) Then
                    Call FindLastNode()
                Else
                    mLastNode = Nothing
                End If
            End SyncLock

            LastNode = mLastNode
        End Get
    End Property

    '/////////////////////////////////////////////////////////////////////
    '//  Property    : ErrorException 
    '//  Access Mode : Public Property Read  
    '//  Abstract    :  
    '//  Return Type : Exception 
    '//  Note        :  
    '/////////////////////////////////////////////////////////////////////
    Public ReadOnly Property ErrorException() As Exception
        Get
            ErrorException = mExcept
        End Get
    End Property
#End Region

#Region " Class Constructor "
    '//////////////////////////////////////////////////////////////////////////////////////
    '//  Method      : Public CList  
    '//  Abstract    :   
    '//  Parameter(s): ByVal strListID As String
    '//                      * linked-list ID
    '//                ByVal strListName As String
    '//                      * linked-list name
    '//  Return(s)   : None(void)
    '//////////////////////////////////////////////////////////////////////////////////////
    Public Sub New(ByVal strListID As String, ByVal strListName As String)
        ' Chains to the parameterless constructor first, so the defaults are set before name and
        ' ID overwrite them.
        Me.New()
        Me.mListName = strListName
        Me.mListID = strListID
    End Sub

    '//////////////////////////////////////////////////////////////////////////////////////
    '//  Method      : Public CList  
    '//  Abstract    :   
    '//  Parameter(s): None
    '//  Return(s)   : None(void)
    '//////////////////////////////////////////////////////////////////////////////////////
    Public Sub New()
        InitialPropertyValue()
    End Sub
#End Region

#Region " Class Public Method "
    '//////////////////////////////////////////////////////////////////////////////////////
    '//  Method      : Public Function IsNull 
    '//  Abstract    : Checking current linked-list whether empty or not
    '//  Parameter(s): None(void)
    '//  Return(s)   : True / False
    '//////////////////////////////////////////////////////////////////////////////////////
    Public Function IsNull() As Boolean
        Dim blnResult As Boolean = False
        SyncLock Me
            If (mHeadNode Is Nothing) Then
                blnResult = True
            End If
        End SyncLock
        IsNull = blnResult
    End Function

    '//////////////////////////////////////////////////////////////////////////////////////
    '//  Method      : Public FindLastNode 
    '//  Abstract    :  
    '//  Parameter(s): None(void)
    '//  Return(s)   : None(void)
    '//////////////////////////////////////////////////////////////////////////////////////
    Public Sub FindLastNode()
        Dim currentNode As CListNode

        '// Reset result to safe default value
        mExcept = Nothing

        Try
            SyncLock Me
                ' On an empty list mLastNode is left as it was. Callers that empty the list clear
                ' it themselves.
                If Not IsNull() Then
                    currentNode = mHeadNode
                    Do While (currentNode IsNot Nothing)
                        mLastNode = currentNode
                        currentNode = currentNode.NextNode
                    Loop
                End If
            End SyncLock
        Catch ex As Exception
            mExcept = ex
        End Try
    End Sub

    '//////////////////////////////////////////////////////////////////////////////////////
    '//  Method      : Public RemoveAllNode 
    '//  Abstract    :  
    '//  Parameter(s): None(void)
    '//  Return(s)   : None(void)
    '//////////////////////////////////////////////////////////////////////////////////////
    Public Sub RemoveAllNode()
        SyncLock Me
            ' Every node and, recursively, every child chain is released before the head and tail
            ' references are dropped.
            RemoveAllWebNode(mHeadNode)
            mHeadNode = Nothing
            mLastNode = Nothing
        End SyncLock
    End Sub

    Public Sub RemoveSearchNode(ByVal ByItem As CListEnum.SearchByWhichItem, ByVal SearchResult As CListEnum.SearchResultNode, ByVal ItemValue As IComparable, ByRef StartUpNode As CListNode, ByRef Succeeded As Boolean)

        Dim prevNode As CListNode
        Dim blnFound As Boolean = False
        Dim foundNode As CListNode
        Dim chainNode As CListNode
        Dim blnInChain As Boolean = False

        Try
            SyncLock Me
                If Not IsNull() Then
                    ' foundNode is a copy, so the caller's StartUpNode is not moved by the search.
                    ' Only the first node that matches is removed.
                    foundNode = StartUpNode
                    ' prevNode is the predecessor counted from StartUpNode. It is Nothing when
                    ' StartUpNode itself matches, so the real predecessor is then looked up from
                    ' the head (it stays Nothing for the head or a node outside the top-level chain).
                    SearchNodeRoutine(ByItem, SearchResult, ItemValue, foundNode, prevNode, blnFound)
                    If (blnFound) Then
                        If (prevNode Is Nothing) Then
                            FindOutCurrentNode(foundNode, chainNode, prevNode, blnInChain)
                        End If
                        If (prevNode IsNot Nothing) Then
                            prevNode.NextNode = foundNode.NextNode
                        End If

                        '// If found node is the same node of current node then we need to set the 
                        '// next node of head node to be new head node of link-list object.
                        If (Object.ReferenceEquals(foundNode, mHeadNode)) Then
                            mHeadNode = foundNode.NextNode
                        End If

                        '// If the found node is the same node of latest node then we need to return 
                        '// the primary to developer when current node has been delete from current link-list object.
                        If (Object.ReferenceEquals(foundNode, mLastNode)) Then
                            ' When the only node is removed, prevNode is Nothing and the head has
                            ' become Nothing too, which leaves a consistent empty list.
                            mLastNode = prevNode
                        End If

                        '// Release possible child web role from current node
                        If foundNode.FirstChildNode IsNot Nothing Then
                            ' Child chains are released before the node itself is disposed.
                            With foundNode
                                Call RemoveAllWebNode(.FirstChildNode)
                            End With
                        End If

                        foundNode.Dispose()
                        foundNode = Nothing
                    End If
                Else
                    blnFound = False
                End If
            End SyncLock
        Catch ex As Exception
            mExcept = ex
        End Try
        Succeeded = blnFound
    End Sub

    '//////////////////////////////////////////////////////////////////////////////////////
    '//  Method      : Public InsertNode 
    '//  Abstract    :  
    '//  Parameter(s): ByVal DataValue As IComparable
    '//                ByVal KeyValue As IComparable = Nothing
    '//                ByVal AttributeHashTable As Hashtable = Nothing
    '//                ByVal CurrentNode As CListNode = Nothing
    '//                ByVal InsertOption As CListEnum.NodeInsertAction = CListEnum.NodeInsertAction.AfterCurrentNode
    '//  Return(s)   : CListNode
    '//////////////////////////////////////////////////////////////////////////////////////
    Public Function InsertNode(ByVal DataValue As IComparable, Optional ByVal KeyValue As IComparable = Nothing, Optional ByVal AttributeHashTable As Hashtable = Nothing, Optional ByVal CurrentNode As CListNode = Nothing, Optional ByVal InsertOption As CListEnum.NodeInsertAction = CListEnum.NodeInsertAction.AfterCurrentNode) As CListNode
        Dim nodeInserted As CListNode

        ' The node is linked first and filled in afterwards. If the inner InsertNode failed, the
        ' whole list has already been cleared and Nothing is returned.
        nodeInserted = InsertNode(InsertOption, CurrentNode)
        If (mExcept Is Nothing) Then
            If (Not nodeInserted Is Nothing) Then
                With nodeInserted
                    .DataValue = DataValue
                    .KeyValue = KeyValue
                    .AttributeValue = AttributeHashTable
                End With
            End If
        Else
            nodeInserted = Nothing
        End If

        InsertNode = nodeInserted
    End Function

    '//////////////////////////////////////////////////////////////////////////////////////
    '//  Method      : Public InsertNode 
    '//  Abstract    :  
    '//  Parameter(s): ByVal InsertAction As CListEnum.NodeInsertAction
    '//                ByVal CurrentNode As CListNode = Nothing
    '//  Return(s)   : CListNode
    '//////////////////////////////////////////////////////////////////////////////////////
    Public Function InsertNode(ByVal InsertAction As CListEnum.NodeInsertAction, Optional ByVal CurrentNode As CListNode = Nothing) As CListNode
        '// Declare empty head node
        Dim RefNode As CListNode = Nothing
        Dim blnFound As Boolean = False
        Dim EmptyNode As CListNode = Nothing
        Dim PrevNode As CListNode = Nothing
        Dim currentRefNode As CListNode = Nothing

        '// Reset result to safe default value
        mExcept = Nothing
        Try
            SyncLock Me
                EmptyNode = New CListNode
                ' On an empty list the new node becomes both head and tail, whatever InsertAction
                ' and CurrentNode say.
                If IsNull() Then
                    mHeadNode = EmptyNode : mLastNode = EmptyNode
                    Exit Try
                Else
                    If Not CurrentNode Is Nothing Then
                        FindOutCurrentNode(CurrentNode, RefNode, PrevNode, blnFound)
                        ' A CurrentNode that is not in the top-level chain is treated as the head.
                        ' This includes a node from a child chain or from another list. Before
                        ' then inserts at the front, and After inserts right after the head.
                        If Not blnFound Then
                            RefNode = mHeadNode
                        End If
                    Else
                        RefNode = mHeadNode
                    End If

                    Select Case InsertAction
                        Case CListEnum.NodeInsertAction.BeforeCurrentNode
                            ' Inserting before a node never creates a new last node, so mLastNode
                            ' is left alone in this branch.
                            If (Object.ReferenceEquals(RefNode, mHeadNode)) Then
                                EmptyNode.NextNode = mHeadNode
                                mHeadNode = EmptyNode
                            ElseIf Not (PrevNode Is Nothing) Then
                                EmptyNode.NextNode = PrevNode.NextNode
                                PrevNode.NextNode = EmptyNode
                            Else
                                EmptyNode.Dispose() : EmptyNode = Nothing '// not found on current list, do nothing
                            End If
                        Case CListEnum.NodeInsertAction.AfterCurrentNode
                            EmptyNode.NextNode = RefNode.NextNode
                            RefNode.NextNode = EmptyNode

                            ' The tail cache moves only when inserting after the current tail.
                            ' Inserting after any other node leaves it valid.
                            If (Object.ReferenceEquals(mLastNode, RefNode)) Then
                                '// Cache last node when last time insert
                                mLastNode = EmptyNode
                            End If
                    End Select
                End If
            End SyncLock
        Catch ex As Exception
            ' Any failure empties the entire list, not just the new node, and the method returns
            ' Nothing.
            mExcept = ex
            Try
                Call RemoveAllNode()
                EmptyNode = Nothing
            Catch
            End Try
        End Try

        ' EmptyNode is Nothing when the insert failed or when the Before case found no place to
        ' link it.
        InsertNode = EmptyNode
    End Function

    '//////////////////////////////////////////////////////////////////////////////////////
    '//  Method      : Public InsertAtFront 
    '//  Abstract    :  
    '//  Parameter(s): ByVal DataValue As IComparable = Nothing
    '//                ByVal KeyValue As IComparable = Nothing
    '//                ByVal AttributeValue As Hashtable = Nothing
    '//  Return(s)   : CListNode
    '//////////////////////////////////////////////////////////////////////////////////////
    Public Function InsertAtFront(Optional ByVal DataValue As IComparable = Nothing, Optional ByVal KeyValue As IComparable = Nothing, Optional ByVal AttributeValue As Hashtable = Nothing) As CListNode
        Dim EmptyNode As CListNode

        '// Reset result to safe default value
        mExcept = Nothing

        Try
            SyncLock Me
                EmptyNode = New CListNode

                With EmptyNode
                    .DataValue = DataValue
                    .KeyValue = KeyValue
                    .AttributeValue = AttributeValue
                End With

                ' Pushing onto a non-empty list leaves the tail unchanged. Only the first node
                ' sets it.
                If IsNull() Then
                    mHeadNode = EmptyNode : mLastNode = EmptyNode
                    Exit Try
                Else
                    EmptyNode.NextNode = mHeadNode
                    mHeadNode = EmptyNode
                End If
            End SyncLock
        Catch ex As Exception
            mExcept = ex
            Try
                Call RemoveAllNode()
                EmptyNode = Nothing
            Catch
            End Try
        End Try

        InsertAtFront = EmptyNode

    End Function

    '//////////////////////////////////////////////////////////////////////////////////////
    '//  Method      : Public InsertAtBack 
    '//  Abstract    :  
    '//  Parameter(s): ByVal DataValue As IComparable = Nothing
    '//                ByVal KeyValue As IComparable = Nothing
    '//                ByVal AttributeValue As Hashtable = Nothing
    '//  Return(s)   : CListNode
    '//////////////////////////////////////////////////////////////////////////////////////
    Public Function InsertAtBack(Optional ByVal DataValue As IComparable = Nothing, Optional ByVal KeyValue As IComparable = Nothing, Optional ByVal AttributeValue As Hashtable = Nothing) As CListNode
        Dim EmptyNode As CListNode

        '// Reset result to safe default value
        mExcept = Nothing

        Try
            SyncLock Me
                EmptyNode = New CListNode

                With EmptyNode
                    .DataValue = DataValue
                    .KeyValue = KeyValue
                    .AttributeValue = AttributeValue
                End With

                If IsNull() Then
                    mHeadNode = EmptyNode : mLastNode = EmptyNode
                    Exit Try
                Else
                    EmptyNode.NextNode = Nothing
                    ' Appends through the cached tail without walking the chain. mLastNode must
                    ' point at the real last node. Otherwise the new node is linked into the
                    ' middle, and every node after the stale tail is cut off.
                    mLastNode.NextNode = EmptyNode
                    mLastNode = EmptyNode
                End If
            End SyncLock
        Catch ex As Exception
            mExcept = ex
            Try
                Call RemoveAllNode()
                EmptyNode = Nothing
            Catch
            End Try
        End Try

        InsertAtBack = EmptyNode

    End Function

    '//////////////////////////////////////////////////////////////////////////////////////
    '//  Method      : Public SearchNodeBySearchedList 
    '//  Abstract    :   
    '//  Parameter(s): SearchList as CSearchList
    '//                  * searching list
    '//  Return(s)   : CListNode
    '//                  * the result of searching the list node whether is available
    '//                  * or not according to input search list.       
    '//////////////////////////////////////////////////////////////////////////////////////
    Public Function SearchNodeBySearchedList(ByVal SearchList As CSearchList) As CListNode
        '// Reset result to safe default value
        mExcept = Nothing

        Dim resultNode As CListNode = Nothing
        Try
            ' An empty list returns Nothing without touching SearchList. A SearchList of Nothing
            ' on a non-empty list ends in the Catch with the exception kept in mExcept.
            If Not IsNull() Then
                SyncLock Me
                    resultNode = SearchingWebNode(mHeadNode, SearchList.HeaderNode)
                End SyncLock
            End If
        Catch ex As Exception
            mExcept = ex
            resultNode = Nothing
        End Try

        SearchNodeBySearchedList = resultNode
    End Function

    '//////////////////////////////////////////////////////////////////////////////////////
    '//  Method      : Public SearchNodeRoutine 
    '//  Abstract    :  
    '//  Parameter(s): ByVal ByItem As CListEnum.SearchByWhichItem
    '//                ByVal SearchResult As CListEnum.SearchResultNode
    '//                ByVal ItemValue As IComparable
    '//                ByRef RefNode As CListNode
    '//                ByRef PreviousNode As CListNode
    '//                ByRef blnFound As Boolean
    '//  Return(s)   : None(void)
    '//////////////////////////////////////////////////////////////////////////////////////
    Public Sub SearchNodeRoutine(ByVal ByItem As CListEnum.SearchByWhichItem, ByVal SearchResult As CListEnum.SearchResultNode, ByVal ItemValue As IComparable, ByRef RefNode As CListNode, ByRef PreviousNode As CListNode, ByRef blnFound As Boolean)

        '// Reset result to safe default value
        PreviousNode = Nothing
        ' RefNode is both input and output. It comes in as the start node and goes out as the
        ' matching node, or as Nothing after walking past the end. PreviousNode is the node before
        ' the match, or Nothing when the start node itself matched.
        blnFound = False

        mExcept = Nothing
        Try
            SyncLock Me
                '//
                '// Find out what pecific node by Data value (DataValue) 
                '//
                Do Until ((RefNode Is Nothing) Or blnFound)
                    ' Same direction as CompareSearchValue: LessAndEqual matches a node whose
                    ' value is at least ItemValue. ItemValue 3 against a node holding 7 gives
                    ' 3.CompareTo(7) < 0 and matches.
                    Select Case ByItem
                        Case CListEnum.SearchByWhichItem.DataSearch
                            Select Case SearchResult
                                Case CListEnum.SearchResultNode.Equal '// Compare equal
                                    If (ItemValue.CompareTo(RefNode.DataValue) = 0) Then
                                        blnFound = True
                                    End If

                                Case CListEnum.SearchResultNode.Greater '// Greater
                                    If (ItemValue.CompareTo(RefNode.DataValue) > 0) Then
                                        blnFound = True
                                    End If

                                Case CListEnum.SearchResultNode.GreaterAndEqual '// Greater and equal
                                    If (ItemValue.CompareTo(RefNode.DataValue) >= 0) Then
                                        blnFound = True
                                    End If

                                Case CListEnum.SearchResultNode.Less '// Less
                                    If (ItemValue.CompareTo(RefNode.DataValue) < 0) Then
                                        blnFound = True
                                    End If

                                Case CListEnum.SearchResultNode.LessAndEqual '// Less and equal
                                    If (ItemValue.CompareTo(RefNode.DataValue) <= 0) Then
                                        blnFound = True
                                    End If

                                Case CListEnum.SearchResultNode.NotEqual '// Not equal
                                    If (ItemValue.CompareTo(RefNode.DataValue) <> 0) Then
                                        blnFound = True
                                    End If
                            End Select

                        Case CListEnum.SearchByWhichItem.KeySearch
                            Select Case SearchResult
                                Case CListEnum.SearchResultNode.Equal '// Compare equal
                                    If (ItemValue.CompareTo(RefNode.KeyValue) = 0) Then
                                        blnFound = True
                                    End If
                                Case CListEnum.SearchResultNode.Greater '// Greater
                                    If (ItemValue.CompareTo(RefNode.KeyValue) > 0) Then
                                        blnFound = True
                                    End If
                                Case CListEnum.SearchResultNode.GreaterAndEqual '// Greater and equal
                                    If (ItemValue.CompareTo(RefNode.KeyValue) >= 0) Then
                                        blnFound = True
                                    End If
                                Case CListEnum.SearchResultNode.Less '// Less
                                    If (ItemValue.CompareTo(RefNode.KeyValue) < 0) Then
                                        blnFound = True
                                    End If
                                Case CListEnum.SearchResultNode.LessAndEqual '// Less and equal
                                    If (ItemValue.CompareTo(RefNode.KeyValue) <= 0) Then
                                        blnFound = True
                                    End If
                                Case CListEnum.SearchResultNode.NotEqual '// Not equal
                                    If (ItemValue.CompareTo(RefNode.KeyValue) <> 0) Then
                                        blnFound = True
                                    End If
                            End Select
                    End Select

                    If (Not blnFound) Then
                        PreviousNode = RefNode
                        RefNode = RefNode.NextNode
                    End If
                Loop
            End SyncLock
        Catch ex As Exception
            mExcept = ex
            ' After a failed comparison RefNode stays at the node being compared, so callers must
            ' check blnFound rather than RefNode.
            blnFound = False
        End Try

    End Sub
#End Region

#Region " Finalize And Dispose "
    '/////////////////////////////////////////////////////////////////////
    '//  Method      : Public Dispose
    '//  Access Mode : Public  
    '//  Abstract    : clean up all object components  
    '//  Parameter(s): None
    '//  Return Type : None (void)
    '//  Note        :   
    '/////////////////////////////////////////////////////////////////////
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Releases every node and child chain. Calling Dispose again on the emptied list finds no
        ' nodes and only resets the fields.
        RemoveAllNode()
        mHeadNode = Nothing
        mLastNode = Nothing
        mListName = ""
        mListID = ""
    End Sub

#End Region

End Class
#End Region
