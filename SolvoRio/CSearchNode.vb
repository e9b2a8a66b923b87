' Describes one search criterion as a node of the chain that CSearchList manages. It holds the
' value to compare, whether data or key is the target, the comparison relation, and the link to
' the next node.
Option Strict On
Public Class CSearchNode
   Implements System.IDisposable
   Private mSearchValue As System.IComparable
   Private mSearchItem As CListEnum.SearchByWhichItem
   Private mSearchCompare As CListEnum.SearchResultOption
   Private mNextNode As CSearchNode
   ''' <summary>
   ''' The defaults are no value, no link, the Equal relation and a data search, matching the
   ''' optional arguments of InsertAtFront and InsertAtBack.
   ''' </summary>
   Private Sub InitialPropertyValue()
      mSearchValue = Nothing
      mNextNode = Nothing
      mSearchCompare = CListEnum.SearchResultOption.Equal
      mSearchItem = CListEnum.SearchByWhichItem.DataSearch
   End Sub

   ''' <summary>
   ''' Clears the value and the link but keeps both enum settings; CSearchList reads NextNode before
   ''' calling this, since the link is gone afterwards.
   ''' </summary>
   Public Sub Dispose() Implements IDisposable.Dispose
      mSearchValue = Nothing
      mNextNode = Nothing
   End Sub

   Public Sub New()

      InitialPropertyValue()
   End Sub

   Public Sub New(ByVal SearchValue As System.IComparable, _
                  ByVal SearchOption As CListEnum.SearchByWhichItem, _
                  ByVal CompareOption As CListEnum.SearchResultOption)
      Me.New()
      mSearchValue = SearchValue
      mSearchItem = SearchOption
      mSearchCompare = CompareOption
   End Sub

   Public Property NextNode() As CSearchNode
      Get
         Return mNextNode
      End Get
      Set(ByVal Value As CSearchNode)
         mNextNode = Value
      End Set
   End Property

   Public Property SearchValue() As System.IComparable
      Get
         Return mSearchValue
      End Get
      Set(ByVal Value As System.IComparable)
         mSearchValue = Value
      End Set
   End Property

   ''' <summary>
   ''' Stored and returned only; CSearchList.SearchNodeRoutine compares SearchValue and does not
   ''' read this setting.
   ''' </summary>
   Public Property SearchOption() As CListEnum.SearchByWhichItem
      Get
         Return mSearchItem
      End Get
      Set(ByVal Value As CListEnum.SearchByWhichItem)
         mSearchItem = Value
      End Set
   End Property

   Public Property SearchCompareOption() As CListEnum.SearchResultOption
      Get
         Return mSearchCompare
      End Get
      Set(ByVal Value As CListEnum.SearchResultOption)
         mSearchCompare = Value
      End Set
   End Property
End Class
