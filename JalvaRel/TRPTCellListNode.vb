''' <summary>
''' Holds one report cell and a reference to the node after it, so nodes chain into a singly linked
''' list of cells. The constructors and both property setters ignore Nothing, so a stored cell or
''' link is only ever replaced through them, and Dispose releases the held cell and drops the link.
''' </summary>
Public Class TRPTCellListNode
		Implements System.IDisposable

	#Region "Define Private Member Variables"
		Private mRptCell As TRPTCellStruct 
		Private mNextNode As TRPTCellListNode 
	#End Region

	#Region "Initialize Private Member Variables"
		Private Sub InitialPropertyValue() 
			mRptCell = Nothing 
			mNextNode = Nothing 
		End Sub 
	#End Region

	#Region "Define Constructor"
	#Region "Step1 : Initialize Private Member Variables"
		Public Sub New() 
			MyBase.New() 
			InitialPropertyValue() 
		End Sub 
	#End Region

	#Region "Step2 : Initialize Private Member and passing Parameters"
		Public Sub New(ByVal ReportCell As TRPTCellStruct) 
			Me.New() 
			If ReportCell IsNot Nothing Then mRptCell = ReportCell 
			
		End Sub 

		Public Sub New(ByVal ReportCell As TRPTCellStruct, _
				ByVal LinkNextNode As TRPTCellListNode) 
			Me.New() 
			If ReportCell IsNot Nothing Then mRptCell = ReportCell 
			mNextNode = LinkNextNode 
		End Sub 
	#End Region

	#End Region

	#Region "Define Public Property"
		Public Property ReportCell() As TRPTCellStruct 
			Get
				Return mRptCell 
			End Get
			Set
				If Value IsNot Nothing Then mRptCell = Value 
			End Set
		End Property 

	
		Public Property NextNode() As TRPTCellListNode 
			Get
				Return mNextNode 
			End Get
			Set
				' Nothing is ignored, so a link cannot be cleared through this property; only
				' Dispose sets it back to Nothing.
				If Value IsNot Nothing Then 
						mNextNode = Value 
				End If 
			End Set
		End Property 
		
		Public Sub Dispose() Implements IDisposable.Dispose
			Try
				' Only this node's own cell is disposed; the next node is unlinked but not
				' disposed, so each node in a chain has to be disposed on its own.
				If mRptCell IsNot Nothing then
					mRptCell.Dispose()
					mRptCell = Nothing
				End If
				mNextNode = Nothing
			Catch
			End Try
		End Sub 

	#End Region
End Class
