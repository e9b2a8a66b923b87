' Keeps a singly linked chain of CSearchNode objects with head and tail pointers. It inserts at
' the front, at the back, or before or after a given node, searches by value, and removes a node
' by identity or by the first match. Searches compare a supplied value with each node's
' SearchValue using the relation chosen from SearchResultOption. Most list changes run under
' SyncLock Me, and because SyncLock is reentrant the nested calls to IsNull and SearchNodeRoutine
' do not block. Operations catch errors into ErrorException instead of throwing them, and a failed
' insert empties the whole list.
Option Strict On
Public Class CSearchList
   Implements System.IDisposable

   ''' <summary>
   ''' First node of the chain; Nothing means the list is empty, which is exactly what IsNull tests.
   ''' </summary>
   Private mHeadNode As CSearchNode
   Private mSearchListName As String
   Private mSearchListID As String
   ''' <summary>
   ''' Tail pointer kept in step with mHeadNode by the insert and remove methods, so that
   ''' InsertAtBack can append without walking the chain.
   ''' </summary>
   Private mLastNode As CSearchNode

   ''' <summary>
   ''' Last exception caught by an operation; most public methods reset it to Nothing when they
   ''' start, so it reflects only the latest call.
   ''' </summary>
   Private mExcept As System.Exception

#Region "Class Properties"
   Private Sub InitialPropertyValue()
      mHeadNode = Nothing
      mLastNode = Nothing
      mExcept = Nothing
      mSearchListName = ""
      mSearchListID = ""
   End Sub

   ''' <summary>
   ''' Finds SearchNode by reference identity, walking from the head while tracking the node before
   ''' it. When the match is the head, PrevNode stays Nothing. On a miss, both RefNode and PrevNode
   ''' come back Nothing.
   ''' </summary>
   Private Sub FindOutCurrentNode(ByVal SearchNode As CSearchNode, _
                                  ByRef RefNode As CSearchNode, _
                                  ByRef PrevNode As CSearchNode, _
                                  ByRef blnFound As Boolean)
      RefNode = mHeadNode
      PrevNode = Nothing
      blnFound = False
      mExcept = Nothing
      ' Searching.....

      Try
         While Not RefNode Is Nothing And Not blnFound
            If RefNode Is SearchNode Then
               blnFound = True
            Else
               PrevNode = RefNode
               RefNode = RefNode.NextNode
            End If
         End While
         If blnFound = False Then
            RefNode = Nothing
            PrevNode = Nothing
         End If
      Catch ex As System.Exception
         mExcept = ex
         blnFound = False
      End Try
   End Sub


   Public Property SearchListID() As String
      Get
         Return mSearchListID
      End Get
      Set(ByVal value As String)
         mSearchListID = value
      End Set
   End Property

   Public Property SearchListName() As String
      Get
         Return mSearchListName
      End Get
      Set(ByVal Value As String)
         mSearchListName = Value
      End Set
   End Property

   Public Property HeaderNode() As CSearchNode
      Get
         Return mHeadNode
      End Get
      Set(ByVal value As CSearchNode)
         ' Replacing the head recomputes the tail by walking the new chain, so a chain built
         ' elsewhere can be attached in one assignment; assigning Nothing empties the list.
         mHeadNode = value
         If mHeadNode Is Nothing = False Then
            FindLastNode()
         Else
            mLastNode = Nothing
         End If
      End Set
   End Property

   Public ReadOnly Property LastNode() As CSearchNode
      Get
         Return mLastNode
      End Get
   End Property

   Public ReadOnly Property ErrorException() As System.Exception
      Get
         Return mExcept
      End Get
   End Property

#End Region

   Public Sub New(ByVal strSearchListID As String, _
                  ByVal strSearchListName As String)
      Me.New()
      mSearchListID = strSearchListID
      mSearchListName = strSearchListName
   End Sub

   Public Sub New()
      InitialPropertyValue()
   End Sub

   ''' <summary>
   ''' Walks from the head to the node whose NextNode is Nothing and stores it as the tail; on an
   ''' empty list mLastNode is left unchanged.
   ''' </summary>
   Public Sub FindLastNode()
      Dim RefNode As CSearchNode
      mExcept = Nothing
      Try
         SyncLock Me
            If IsNull() = False Then
               RefNode = mHeadNode
               While Not RefNode Is Nothing
                  mLastNode = RefNode
                  RefNode = RefNode.NextNode
               End While
            End If
         End SyncLock

      Catch ex As System.Exception
         mExcept = ex
      End Try
   End Sub

   ''' <summary>
   ''' Creates and places a node through the positional overload, then fills in the search value,
   ''' target item and relation. If that call caught an exception, Nothing is returned. Because the
   ''' inner call clears mExcept first, this check sees only that call's failure.
   ''' </summary>
   Public Function InsertNode(ByVal SearchValue As System.IComparable, _
                              ByVal SearchItem As CListEnum.SearchByWhichItem, _
                              ByVal CompareOption As CListEnum.SearchResultOption, _
                              Optional ByVal CurrentNode As CSearchNode = Nothing, _
                              Optional ByVal InsertOption As CListEnum.NodeInsertAction = CListEnum.NodeInsertAction.AfterCurrentNode) As CSearchNode
      Dim SNode As CSearchNode = Nothing

      SNode = InsertNode(InsertOption, CurrentNode)
      If mExcept Is Nothing Then
         If Not SNode Is Nothing Then
            With SNode
               .SearchValue = SearchValue
               .SearchOption = SearchItem
               .SearchCompareOption = CompareOption
            End With
         End If
      Else
         SNode = Nothing
      End If

      Return SNode
   End Function


   ' CurrentNode is the criteria object / node
   '  for list to find out the position specify by insertion action
   '   e.g if insertaction = BeforeCurrentNode
   '        mean new node is insert before current node
   Public Function InsertNode(ByVal InsertAction As CListEnum.NodeInsertAction, _
                              Optional ByVal CurrentNode As CSearchNode = Nothing) As CSearchNode
      ' On an empty list the new node becomes head and tail, whatever the action. Otherwise the
      ' reference is CurrentNode if it is in the chain, else the head. With A→B→C: Before B gives
      ' A→N→B→C, After C gives A→B→C→N and moves the tail to N, and an unknown CurrentNode with
      ' Before gives N→A→B→C. The returned node carries only default search settings.
      Dim blnFound As Boolean
      Dim SNode As CSearchNode
      Dim PrevNode As CSearchNode = Nothing

      Dim RefNode As CSearchNode = Nothing
      PrevNode = Nothing
      mExcept = Nothing
      Try
         SyncLock Me
            SNode = New CSearchNode()
            ' Insert first node into the list
            ' and auto-link with nothing value
            ' and set the node as the header node
            If IsNull() Then
               mHeadNode = SNode
               mLastNode = SNode
               ' Exit Try also leaves the SyncLock block, which releases the lock.
               Exit Try
            End If
            ' Let's try to find the specific node
            ' for linking back with current node
            ' If you specify nothing currentnode
            '  set refnode to first node
            If CurrentNode Is Nothing = False Then
               FindOutCurrentNode(CurrentNode, RefNode, PrevNode, blnFound)
               If blnFound = False Then
                  RefNode = mHeadNode
               End If
            Else
               RefNode = mHeadNode
            End If
            Select Case InsertAction
               Case CListEnum.NodeInsertAction.BeforeCurrentNode
                  ' Before the head there is no predecessor to relink, so the new node becomes the
                  ' head; the tail stays as it is because the list already has nodes.
                  If RefNode Is mHeadNode Then
                     SNode.NextNode = mHeadNode
                     mHeadNode = SNode
                  Else
                     ' Insert new node between prevnode and currentnode
                     If PrevNode Is Nothing = False Then
                        SNode.NextNode = PrevNode.NextNode
                        PrevNode.NextNode = SNode
                     Else
                        SNode.Dispose()
                        SNode = Nothing
                     End If
                  End If
               Case CListEnum.NodeInsertAction.AfterCurrentNode
                  ' Insert new node after rfnode
                  SNode.NextNode = RefNode.NextNode
                  RefNode.NextNode = SNode
                  ' Appending after the tail must move the tail pointer, or InsertAtBack would
                  ' later link onto a node that is no longer last.
                  If mLastNode Is RefNode Then
                     mLastNode = SNode
                  End If
            End Select
         End SyncLock
      Catch ex As System.Exception
         mExcept = ex
         ' On failure the whole list is discarded and Nothing is returned; errors raised by that
         ' cleanup are ignored.
         Try
            RemoveAllNode()
            SNode = Nothing
         Catch
         End Try

      End Try

      Return SNode
   End Function
   ' InsertAtFront - always put new the value into the list head
   Public Function InsertAtFront(ByVal SearchValue As System.IComparable, _
                                 Optional ByVal SearchItem As CListEnum.SearchByWhichItem = CListEnum.SearchByWhichItem.DataSearch, _
                                 Optional ByVal CompareOption As CListEnum.SearchResultOption = CListEnum.SearchResultOption.Equal) As CSearchNode
      Dim SNode As CSearchNode
      mExcept = Nothing
      Try
         SyncLock Me
            SNode = New CSearchNode
            With SNode
               .SearchValue = SearchValue
               .SearchOption = SearchItem
               .SearchCompareOption = CompareOption
            End With

            ' An empty list needs the tail set as well; otherwise only the head changes, since the
            ' old head and the tail stay in the chain.
            If IsNull() Then
               mHeadNode = SNode
               mLastNode = SNode
               Exit Try
            End If
            SNode.NextNode = mHeadNode
            mHeadNode = SNode
         End SyncLock
      Catch ex As System.Exception
         mExcept = ex
         Try
            RemoveAllNode()
            SNode = Nothing
         Catch
         End Try

      End Try
      Return SNode
   End Function

   Public Function InsertAtBack(ByVal SearchValue As System.IComparable, _
                                Optional ByVal SearchItem As CListEnum.SearchByWhichItem = CListEnum.SearchByWhichItem.DataSearch, _
                                Optional ByVal CompareOption As CListEnum.SearchResultOption = CListEnum.SearchResultOption.Equal) As CSearchNode
      Dim SNode As CSearchNode
      mExcept = Nothing
      Try
         SyncLock Me
            SNode = New CSearchNode
            With SNode
               .SearchValue = SearchValue
               .SearchOption = SearchItem
               .SearchCompareOption = CompareOption
            End With

            If IsNull() Then
               mHeadNode = SNode
               mLastNode = SNode
               Exit Try
            End If

            ' Appends in constant time through mLastNode, so this depends on the tail pointer
            ' being current; the new node must end the chain.
            SNode.NextNode = Nothing
            mLastNode.NextNode = SNode
            mLastNode = SNode
         End SyncLock
      Catch ex As System.Exception
         mExcept = ex
         Try
            RemoveAllNode()
            SNode = Nothing
         Catch

         End Try

      End Try
      Return SNode
   End Function

   ''' <summary>
   ''' Reads the head under the lock; callers that already hold the lock re-enter without blocking.
   ''' </summary>
   Public Function IsNull() As Boolean
      Dim blnNull As Boolean = False
      SyncLock Me
         If mHeadNode Is Nothing Then
            blnNull = True
         End If
      End SyncLock
      Return blnNull
   End Function

   ''' <summary>
   ''' Empties the list node by node, disposing each one; any exception is swallowed and
   ''' ErrorException is not set.
   ''' </summary>
   Public Sub RemoveAllNode()
      Dim SNode As CSearchNode
      Try
         SyncLock Me
            SNode = mHeadNode
            While Not SNode Is Nothing
               ' The head is advanced before the node is disposed because Dispose clears NextNode,
               ' which would otherwise cut off the rest of the chain.
               mHeadNode = SNode.NextNode
               SNode.Dispose()
               SNode = Nothing
               SNode = mHeadNode
            End While
            mHeadNode = Nothing
            mLastNode = Nothing
         End SyncLock
      Catch
      End Try
   End Sub

   ''' <summary>
   ''' Removes the node that is SNode by identity, relinking its predecessor and moving the head or
   ''' tail as needed; a node not in the list leaves the list unchanged. The caller's variable still
   ''' refers to the disposed node, whose NextNode is now Nothing, and errors are swallowed without
   ''' setting ErrorException.
   ''' </summary>
   Public Sub RemoveSpecificNode(ByRef SNode As CSearchNode)
      Dim PrevNode As CSearchNode = Nothing
      Dim RefNode As CSearchNode
      Try
         SyncLock Me
            If IsNull() = False Then
               RefNode = mHeadNode
               While Not RefNode Is Nothing
                  If RefNode Is SNode Then
                     If Not PrevNode Is Nothing Then
                        PrevNode.NextNode = RefNode.NextNode
                     End If
                     If RefNode Is mHeadNode Then
                        mHeadNode = RefNode.NextNode
                     End If
                     If RefNode Is mLastNode Then
                        ' Removing the tail makes its predecessor the tail; if it was also the
                        ' head, PrevNode is Nothing and the list ends up empty.
                        mLastNode = PrevNode
                     End If
                     RefNode.Dispose()
                     RefNode = Nothing
                     Exit While
                  Else
                     PrevNode = RefNode
                  End If
                  RefNode = RefNode.NextNode
               End While
            End If
         End SyncLock
      Catch
      End Try
   End Sub

   ''' <summary>
   ''' Searches from StartUpNode for the first node whose value meets SearchResult against
   ''' ItemValue, then unlinks and disposes only that node and reports the outcome in Succeeded.
   ''' StartUpNode is copied into CheckNode, so the caller's reference does not change. A Nothing
   ''' StartUpNode or an empty list gives Succeeded = False.
   ''' </summary>
   Public Sub RemoveSearchNode(ByVal SearchResult As CListEnum.SearchResultOption, _
                      ByVal ItemValue As System.IComparable, _
                      ByRef StartUpNode As CSearchNode, _
                      ByRef Succeeded As Boolean)

      Dim PrevNode As CSearchNode
      Dim blnFound As Boolean
      Dim CheckNode As CSearchNode
      Dim ChainNode As CSearchNode = Nothing
      Dim blnInChain As Boolean
      PrevNode = Nothing

      mExcept = Nothing
      Try
         SyncLock Me
            If IsNull() = False Then
               CheckNode = StartUpNode
               SearchNodeRoutine(ItemValue, SearchResult, CheckNode, PrevNode, blnFound)
               If blnFound Then
                  ' PrevNode is counted from StartUpNode, so it is Nothing when the match is
                  ' StartUpNode itself. The real predecessor is then looked up from the head.
                  If PrevNode Is Nothing Then
                     FindOutCurrentNode(CheckNode, ChainNode, PrevNode, blnInChain)
                  End If
                  If PrevNode Is Nothing = False Then
                     PrevNode.NextNode = CheckNode.NextNode
                  End If
                  If CheckNode Is mHeadNode Then
                     mHeadNode = CheckNode.NextNode
                  End If
                  ' When the match was the tail, the predecessor found above becomes the new tail.
                  If CheckNode Is mLastNode Then
                     mLastNode = PrevNode
                  End If
                  CheckNode.Dispose()
                  CheckNode = Nothing
               End If
            Else
               blnFound = False
            End If
         End SyncLock
      Catch Except As System.Exception
         mExcept = Except
         blnFound = False
      End Try
      Succeeded = blnFound
   End Sub

   ''' <summary>
   ''' Scans forward from RefNode and stops at the first node where ItemValue.CompareTo(node value)
   ''' satisfies CompareResult. RefNode comes back as that node or Nothing. PreviousNode is the node
   ''' before it, counted from the start, or Nothing if the start matched. Example: ItemValue 5 with
   ''' values 7, 3, 9 under Greater. 5 against 7 is negative, 5 against 3 is positive, so RefNode is
   ''' the 3 node and PreviousNode the 7 node.
   ''' </summary>
   Public Sub SearchNodeRoutine(ByVal ItemValue As System.IComparable, _
                               ByVal CompareResult As CListEnum.SearchResultOption, _
                               ByRef RefNode As CSearchNode, _
                               ByRef PreviousNode As CSearchNode, _
                               ByRef blnFound As Boolean)
      Dim i As Integer
      PreviousNode = Nothing
      blnFound = False
      mExcept = Nothing
      Try
         SyncLock Me
            While Not RefNode Is Nothing And Not blnFound
               Select Case CompareResult
                  Case CListEnum.SearchResultOption.Equal
                     ' Each case reads the relation as ItemValue against the node's value, so Less
                     ' matches a node holding a larger value. The node's SearchOption is not
                     ' consulted. A Nothing ItemValue raises an exception that ends up in
                     ' ErrorException with blnFound False.
                     i = ItemValue.CompareTo(RefNode.SearchValue)
                     If i = 0 Then
                        blnFound = True
                     End If
                  Case CListEnum.SearchResultOption.Greater
                     i = ItemValue.CompareTo(RefNode.SearchValue)
                     If i > 0 Then
                        blnFound = True
                     End If
                  Case CListEnum.SearchResultOption.GreaterAndEqual
                     i = ItemValue.CompareTo(RefNode.SearchValue)
                     If i >= 0 Then
                        blnFound = True
                     End If
                  Case CListEnum.SearchResultOption.Less
                     i = ItemValue.CompareTo(RefNode.SearchValue)
                     If i < 0 Then
                        blnFound = True
                     End If
                  Case CListEnum.SearchResultOption.LessAndEqual
                     i = ItemValue.CompareTo(RefNode.SearchValue)
                     If i <= 0 Then
                        blnFound = True
                     End If
                  Case CListEnum.SearchResultOption.NotEqual
                     i = ItemValue.CompareTo(RefNode.SearchValue)
                     If i <> 0 Then
                        blnFound = True
                     End If
               End Select
               ' Only a miss advances, so on a match RefNode is left pointing at the found node.
               If blnFound = False Then
                  PreviousNode = RefNode
                  RefNode = RefNode.NextNode
               End If
            End While
         End SyncLock
      Catch ex As System.Exception
         mExcept = ex
         blnFound = False
      End Try
   End Sub

   ''' <summary>
   ''' Disposes every node through RemoveAllNode and clears the name and identifier.
   ''' </summary>
   Public Sub Dispose() Implements IDisposable.Dispose
      RemoveAllNode()
      mHeadNode = Nothing
      mLastNode = Nothing
      mSearchListName = ""
      mSearchListID = ""
   End Sub
End Class
