' Holds one element of a linked structure: a comparable data value, an optional comparable key, an
' attribute Hashtable, and two links, one to the next node and one to a child node, so chains of
' nodes can form a tree. Every constructor first runs the parameterless one, which resets all
' fields, and then stores only the arguments it receives. The properties read and write the fields
' directly with no checks, so either link may be Nothing at any time.
Option Strict On
Imports System

Public Class CListNode
   Implements System.IDisposable
   Private mData As System.IComparable
   Private mKey As System.IComparable
   ''' <summary>
   ''' The table is stored by reference, so later changes made through the caller's Hashtable are
   ''' also seen through AttributeValue.
   ''' </summary>
   Private mAttribute As System.Collections.Hashtable
   ''' <summary>
   ''' Child link; with mNextNode it lets a node be both part of a chain and the parent of another
   ''' chain.
   ''' </summary>
   Private mFirstChildNode As CListNode
   Private mNextNode As CListNode

#Region "Class Properties"

   Private Sub InitialPropertyValue()
      mData = Nothing
      mKey = Nothing
      mAttribute = Nothing
      mNextNode = Nothing
      mFirstChildNode = Nothing
   End Sub

   ''' <summary>
   ''' Only clears this node's own references; the child and next nodes are not disposed, and
   ''' anything else still holding them keeps them intact.
   ''' </summary>
   Public Sub Dispose() Implements IDisposable.Dispose
      ''  for garbage, avoid memory leak
      mAttribute = Nothing
      mNextNode = Nothing
      mKey = Nothing
      mData = Nothing
      mFirstChildNode = Nothing
   End Sub

   Public Sub New()
      InitialPropertyValue()
   End Sub

   Public Sub New(ByVal iData As System.IComparable)
      Me.New()
      mData = iData
   End Sub

   Public Sub New(ByVal iData As System.IComparable, _
                  ByVal iKey As System.IComparable, _
                  ByVal htbAttribute As System.Collections.Hashtable)
      Me.New()
      mData = iData
      mKey = iKey
      mAttribute = htbAttribute
   End Sub

   Public Sub New(ByVal iData As System.IComparable, _
                  ByVal iKey As System.IComparable)
      Me.New()

      mData = iData
      mKey = iKey
   End Sub

   ' With Child Node Constructor
   '  the linked two child nodes make this node become a branch node
   Public Sub New(ByVal iData As System.IComparable, _
                  ByVal LinkChildNode As CListNode, _
                  ByVal LinkNextNode As CListNode, _
                  Optional ByVal iKey As System.IComparable = Nothing, _
                  Optional ByVal htbAttribute As System.Collections.Hashtable = Nothing)
      ' Key and attribute default to Nothing when omitted, which matches what InitialPropertyValue
      ' has already set.
      Me.New()
      mData = iData
      mKey = iKey
      mAttribute = htbAttribute
      mFirstChildNode = LinkChildNode
      mNextNode = LinkNextNode
   End Sub

   ''' <summary>
   ''' Gives the same node as the constructor above, but key and attribute are required and come
   ''' before the two links.
   ''' </summary>
   Public Sub New(ByVal iData As System.IComparable, _
                   ByVal iKey As System.IComparable, _
                   ByVal htbAttribute As System.Collections.Hashtable, _
                   ByVal LinkChildNode As CListNode, _
                   ByVal LinkNextNode As CListNode)
      Me.New()

      mData = iData
      mKey = iKey
      mAttribute = htbAttribute
      mFirstChildNode = LinkChildNode
      mNextNode = LinkNextNode
   End Sub

   Public Property DataValue() As System.IComparable
      Get
         Return mData
      End Get
      Set(ByVal Value As System.IComparable)
         mData = Value
      End Set
   End Property

   Public Property KeyValue() As System.IComparable
      Get
         Return mKey
      End Get
      Set(ByVal Value As System.IComparable)
         mKey = Value
      End Set
   End Property

   Public Property AttributeValue() As System.Collections.Hashtable
      Get
         Return mAttribute
      End Get
      Set(ByVal Value As System.Collections.Hashtable)
         mAttribute = Value
      End Set
   End Property

   Public Property NextNode() As CListNode
      Get
         Return mNextNode
      End Get
      Set(ByVal Value As CListNode)
         mNextNode = Value
      End Set
   End Property

   Public Property FirstChildNode() As CListNode
      Get
         Return mFirstChildNode
      End Get
      Set(ByVal Value As CListNode)
         mFirstChildNode = Value
      End Set
   End Property

#End Region
End Class
