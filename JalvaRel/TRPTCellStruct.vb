' Describes one report cell: its grid position or size, content type and justification, text
' value, format and pattern, font, image, colors, line settings, and flags for totals, breaks and
' line increments. Most text setters trim their input and ignore Nothing. The color setters keep a
' name only when ColorNameExist returns True. The enum setters check their value with a type
' converter. Enum and copy failures go to ClassErrorHandle, which stores the exception, may log it
' and may show it, and they are reported only while no exception is stored yet. CopyFrom copies
' another cell with its own clone of the image, and Dispose frees that image.
Imports System.Drawing
Imports ErrorLogFile
Imports WellaTor.TColorUtil 
Public Class TRPTCellStruct
		Implements System.IDisposable
#Region "Define Constant Values"
		''' <summary>
		''' Used to build the module name for error reports, in the form "Proc in TRPTCellStruct".
		''' </summary>
		Private Const cstrClassName As String = "TRPTCellStruct"
		''' <summary>
		''' Starting value for all four coordinates, so a column or row never given by CellRange,
		''' CellWidthHeight or a setter reads -999.
		''' </summary>
		Private Const csngDefaultValue As Single = - 999 
#End Region

#Region "Define Private Member Variables"
		Private m_CellID As String 
		Private m_Col1 As Single 
		Private m_Col2 As Single 
		Private m_Row1 As Single 
		Private m_Row2 As Single 
		Private m_CellWidth As Single 
		Private m_CellHeight As Single 
		
		Private m_ContentType As TRPTCellEnum.CellType 
		Private m_ContentJustify As TRPTCellEnum.CellJustify 
		Private m_ContentFormat As String 
		Private m_ContentPattern As String 
		Private m_ContentFont As System.Drawing.Font 
		Private m_ContentValue As String 
		
		Private m_LineWidth As Single 
		Private m_fgColor As String 
		Private m_bgColor As String 
		Private m_LineColor As String 
		
		Private m_LineBefore As String 
		Private m_LineAfter As String 
		Private m_TotalFieldType As String 
		
		Private m_blnShowErrOnScreen As Boolean 
		Private m_ErrLogFile As String 
		''' <summary>
		''' Holds the first exception passed to ClassErrorHandle, or one copied in by CopyFrom;
		''' while it is set, further property and copy errors are not reported.
		''' </summary>
		Private m_ExObj As System.Exception 
		
		Private m_ShowOnBreak As String 
		
		Private m_PrintSubTotal As String 
		Private m_PrintTotal As String 
		Private m_FormulaExpress As String 
		Private m_ContentImage As System.Drawing.Image 
		
		Private m_blnShowBreak As Boolean 
		
		Private m_IncrementLine As Integer 
		Private m_blnIncrementLine As Boolean 
	#End Region

	#Region "Initialize Private member variables"
		''' <summary>
		''' Resets every field to its default: coordinates to -999, sizes and line width to zero,
		''' strings to empty except PrintSubTotal and PrintTotal ("yes") and FormulaExpression
		''' ("no"), font and image to Nothing, and ShowBreakValue to True. The error options and the
		''' stored exception are cleared too, which matters when CopyFrom calls this for a Nothing
		''' source.
		''' </summary>
		Private Sub InitialPropertyValue() 
			m_Col1 = csngDefaultValue 
			m_Col2 = csngDefaultValue 
			m_Row1 = csngDefaultValue 
			m_Row2 = csngDefaultValue 
			m_CellWidth = 0 
			m_CellHeight = 0 
			m_ContentType = TRPTCellEnum.CellType.Text 
			m_ContentJustify = TRPTCellEnum.CellJustify.Left 
			m_ContentFormat = "" 
			m_ContentPattern = "" 
			m_ContentFont = Nothing 
			m_fgColor = "" 
			m_bgColor = "" 
			m_ContentValue = "" 
			m_LineColor = "" 
			m_LineWidth = 0 
			m_blnShowErrOnScreen = False 
			m_ErrLogFile = "" 
			m_ExObj = Nothing 
			m_LineBefore = "" 
			m_LineAfter = "" 
			m_TotalFieldType = "" 
			m_CellID = "" 
			m_ShowOnBreak = "" 
			m_PrintSubTotal = "yes" 
			m_PrintTotal = "yes" 
			m_FormulaExpress = "no" 
			m_ContentImage = Nothing 
			m_blnShowBreak = True 
							
			m_IncrementLine = 0 
			m_blnIncrementLine = False 
		End Sub 

	#End Region

	#Region "Private Procedure - Class Error Handle"
		''' <summary>
		''' Stores ex as ErrorException, writes it to the error log when a log path is set, and
		''' shows a message box when ShowErrorOnScreen is True. The module name passed on is, for
		''' example, "Clone in TRPTCellStruct".
		''' </summary>
		Private Sub ClassErrorHandle(ByVal ex As System.Exception, ByVal strProcName As String) 
			Dim objErrFile As Global.ErrorLogFile.ErrorLogFile = Nothing 
			Dim strMsg As String 
			Dim strFunctionName As String = strProcName.Trim() & " in " & cstrClassName 
			strMsg = "" 

			Try
				m_ExObj = ex 
				' An empty path skips the file log, but the exception has already been stored
				' above.
				If m_ErrLogFile <> "" Then
					objErrFile = New Global.ErrorLogFile.ErrorLogFile(m_ErrLogFile) 
					With objErrFile
						.ErrModuleName = strFunctionName 
						.ExceptionObject = ex 
						.WriteToErrorLog() 
					End With 
				End If 
				
				If m_blnShowErrOnScreen Then 
					strMsg = strFunctionName & vbNewLine & ex.Message 
					System.Windows.Forms.MessageBox.Show( _
						strMsg, "Critical Error", _
						System.Windows.Forms.MessageBoxButtons.OK, _
						System.Windows.Forms.MessageBoxIcon.Error ) 
				End If 
				
			Catch exError As Exception 
			Finally
				objErrFile = Nothing 
			End Try 
			
		End Sub 
	#End Region

	#Region "Define Public Property"
		Public Property ShowBreakValue() As Boolean 
			Get
				Return m_blnShowBreak 
			End Get
			Set
				m_blnShowBreak = value 
			End Set
		End Property 

		
		Public Property CellID() As String 
			Get
				Return m_CellID 
			End Get
			Set
				' Nothing leaves the current ID in place, and other values are stored trimmed, so
				' " A1 " becomes "A1".
				If value IsNot Nothing Then 
					m_CellID = value.Trim() 
				End If 
			End Set
		End Property 
	
		Public Property CellWidth() As Single 
			Get
				Return m_CellWidth 
			End Get
			Set
				m_CellWidth = Value 
			End Set
		End Property 

		''' <summary>
		''' The setter stores the caller's image reference itself, and Nothing is ignored. Dispose
		''' and CopyFrom later dispose whatever image is held here.
		''' </summary>
		Public Property ContentImage() As System.Drawing.Image 
			Get
				Return m_ContentImage 
			End Get
			Set
				If Value IsNot Nothing Then 
					m_ContentImage = Value 
				End If 
			End Set
		End Property 


		Public Property CellHeight() As Single 
			Get
				Return m_CellHeight 
			End Get
			Set
				m_CellHeight = Value 
			End Set
		End Property 

		Public Property CellColumn1() As Single 
			Get
				Return m_Col1 
			End Get
			Set
				m_Col1 = Value 
			End Set
		End Property 

		Public Property IncrementLine() As Integer 
			Get
				Return m_IncrementLine 
			End Get
			Set
				m_IncrementLine = Value 
			End Set
		End Property 
			
		Public Property NeedIncrementLine() As Boolean 
			Get
				Return m_blnIncrementLine 
			End Get
			Set
				m_blnIncrementLine = Value 
			End Set
		End Property 
	

		Public Property CellColumn2() As Single 
			Get
				Return m_Col2 
			End Get
			Set
				m_Col2 = Value 
			End Set
		End Property 

		Public Property CellRow2() As Single 
			Get
				Return m_Row2 
			End Get
			Set
				m_row2 = Value 
			End Set
		End Property 

		Public Property CellRow1() As Single 
			Get
				Return m_Row1 
			End Get
			Set
				m_Row1 = Value 
			End Set
		End Property 

		Public Property FormulaExpression() As String 
			Get
				Return m_FormulaExpress 
			End Get
			Set
				If value IsNot Nothing Then 
					m_FormulaExpress = Value.Trim() 
				End If 
			End Set
		End Property 

		''' <summary>
		''' A value that fails the check is not stored, and the previous content type stays.
		''' </summary>
		Public Property CellContentType() As TRPTCellEnum.CellType 
			Get
				Return m_ContentType 
			End Get
			
			Set
				Try 
					' The enum's type converter rejects values that are not defined members, such
					' as an integer cast to the enum with no matching name. The ArgumentException
					' thrown then is caught below.
					If Not System.ComponentModel.TypeDescriptor.GetConverter( _
						GetType(TRPTCellEnum.CellType)).IsValid(Value) Then 
						Throw New System.ArgumentException 
					Else 
						m_ContentType = Value 
					End If 
				Catch exError As Exception
					' Reported only while no earlier exception is stored, so after the first error
					' any later invalid value is dropped silently.
					If m_ExObj Is Nothing Then 
						ClassErrorHandle(exError, "Property - GetContentType") 
					End If 
				End Try 
				
			End Set
		End Property 

		Public Property CellContent() As String 
			Get
				Return m_ContentValue 
			End Get
			Set
				' Stored trimmed; Nothing keeps the current content.
				If Value IsNot Nothing Then m_ContentValue = Value.Trim() 
			End Set
		End Property 

		Public Property CellContentJustify() As TRPTCellEnum.CellJustify 
			Get
				Return m_ContentJustify 
			End Get
			Set
				Try
				
					' Same check as CellContentType: an undefined justification is rejected, and
					' the old value is kept.
					If Not System.ComponentModel.TypeDescriptor.GetConverter( _
						GetType(TRPTCellEnum.CellJustify)).IsValid(Value) Then 
						Throw New System.ArgumentException 
					Else 
						m_ContentJustify = Value 
					End If 
				
				Catch exError As Exception
					If m_ExObj Is Nothing Then 
						ClassErrorHandle(exError, "Property - GetContentJustify") 
					End If 
				End Try 
			End Set
		End Property 

		Public Property CellContentFormat() As String 
			Get
				Return m_ContentFormat 
			End Get
			Set
				' Unlike most text properties here, the format is stored exactly as given,
				' including Nothing, with no trimming.
				m_ContentFormat = Value 
			End Set
		End Property 

		Public Property CellContentFont() As System.Drawing.Font 
			Get
				Return m_ContentFont 
			End Get
			Set
				m_ContentFont = Value 
			End Set
		End Property 

		Public Property CellContentPattern() As String 
			Get
				Return m_ContentPattern 
			End Get
			Set
				If Value IsNot Nothing Then m_ContentPattern = Value.Trim() 
			End Set
		End Property 

		Public Property CellForegroundColor() As String 
			Get
				Return m_fgColor 
			End Get
			Set
				' The name is stored trimmed only when ColorNameExist returns True. Any other
				' value clears the color to an empty string instead of keeping the previous one.
				If ColorNameExist(Value) Then 
					m_fgColor = Value.Trim() 
				Else 
					m_fgColor = "" 
				End If 
			End Set
		End Property 

		Public Property CellLineColor() As String 
			Get
				Return m_LineColor 
			End Get
			Set
				' Same rule as CellForegroundColor: an unknown name empties the line color.
				If ColorNameExist(Value) Then 
					m_LineColor = Value.Trim() 
				Else 
					m_LineColor = "" 
				End If 
			End Set
		End Property 

		Public Property CellBackgroundColor() As String 
			Get
				Return m_bgColor 
			End Get
			Set
				' Same rule as CellForegroundColor: an unknown name empties the background color.
				If ColorNameExist(Value) Then 
					m_bgColor = Value.Trim() 
				Else 
					m_bgColor = "" 
				End If 
			End Set
		End Property 

		
		Public Property CellShowOnBreak() As String 
			Get
				Return m_ShowOnBreak 
			End Get
			Set
				' Stored trimmed; Nothing keeps the current value.
				If Value IsNot Nothing Then m_ShowOnBreak = Value.Trim() 
			End Set
		End Property 

		Public Property CellLineWidth() As Single 
			Get
				Return m_LineWidth 
			End Get
			Set
				m_LineWidth = Value 
			End Set
		End Property 

		Public Property LineBefore() As String 
			Get
				Return m_LineBefore 
			End Get
			Set
				If Value IsNot Nothing Then m_LineBefore = Value.Trim() 
			End Set
		End Property 

		Public Property LineAfter() As String 
			Get
				Return m_LineAfter 
			End Get
			Set
				If Value IsNot Nothing Then m_LineAfter = Value.Trim() 
			End Set
		End Property 

		Public Property TotalFieldType() As String 
			Get
				Return m_TotalFieldType 
			End Get
			Set
				If Value IsNot Nothing Then 
					m_TotalFieldType = Value.Trim() 
				End If 
			End Set
		End Property 


		Public Property ShowErrorOnScreen() As Boolean 
			Get
				Return m_blnShowErrOnScreen 
			End Get
			Set
				m_blnShowErrOnScreen = Value 
			End Set
		End Property 


		Public Property ErrorLogFile() As String 
			Get
				Return m_ErrLogFile 
			End Get
			Set
				m_ErrLogFile = Value.Trim() 
			End Set
		End Property 


		''' <summary>
		''' Read-only view of the stored exception; it is Nothing until an error has been handled or
		''' copied in.
		''' </summary>
		Public ReadOnly Property ErrorException() As System.Exception 
			Get
				Return m_ExObj 
			End Get
		End Property 

		Public Property PrintSubTotal() As String 
			Get
				Return m_PrintSubTotal 
			End Get
			Set
				' Starts as "yes"; Nothing is ignored and other values are trimmed, and PrintTotal
				' follows the same rule.
				If value IsNot Nothing then
					m_PrintSubTotal = value.Trim()
				End If
			End Set
		End Property 

		Public Property PrintTotal() As String 
			Get
				Return m_PrintTotal 
			End Get
			Set
				If value IsNot nothing then
					m_PrintTotal = value.Trim()
				End If
			End Set
		End Property 

		
	#End Region

	#Region "Define Constructor"
		Public Sub New() 
			MyBase.New() 
			
			InitialPropertyValue() 
		End Sub 


		Public Sub New(ByVal ShowErrorOnScreen As Boolean, _
						ByVal ErrorLogFile As String) 
			' The default constructor resets all fields first; only then are the error options
			' set, with the log path trimmed.
			Me.New() 
			m_blnShowErrOnScreen = ShowErrorOnScreen 
			m_ErrLogFile = ErrorLogFile.Trim() 
		End Sub 
	#End Region

	#Region "Define Procedure to Set Cell Range Or Cell Width Height"
		''' <summary>
		''' Sets both corners and leaves width and height as they were.
		''' </summary>
		Public Sub CellRange(ByVal Col1 As Single, ByVal Row1 As Single, _
							ByVal Col2 As Single, ByVal Row2 As Single) 
			m_Col1 = Col1 
			m_Col2 = Col2 
			m_Row1 = Row1 
			m_Row2 = Row2 
		End Sub 
		
		''' <summary>
		''' Sets the first corner and a size; CellColumn2 and CellRow2 keep their previous values,
		''' which are -999 on a fresh cell.
		''' </summary>
		Public Sub CellWidthHeight(ByVal Col1 As Single, ByVal Row1 As Single, _
					ByVal sngWidth As Single, ByVal sngHeight As Single) 
			m_Col1 = Col1 
			m_Row1 = Row1 
			m_CellWidth = sngWidth 
			m_CellHeight = sngHeight 
		End Sub 

		''' <summary>
		''' Copies every field of CellStruct, reading them through its public properties and writing
		''' them straight into this cell's fields, so this cell's trimming and validation are not
		''' applied again. The font is shared by reference, while the image is cloned. A Nothing
		''' source resets this cell to its defaults instead.
		''' </summary>
		Public Sub CopyFrom(ByVal CellStruct As TRPTCellStruct) 
			Dim objCellStruct As TRPTCellStruct 
			' Captured before any field changes. When InitialPropertyValue clears the image field
			' for a Nothing source, this reference is the only one left for disposing the old
			' image.
			Dim objOldImage As System.Drawing.Image = m_ContentImage 
			Try
				If CellStruct IsNot Nothing Then
					objCellStruct = CellStruct 
					m_CellID = objCellStruct.CellID 
					m_Col1 = objCellStruct.CellColumn1 
					m_Col2 = objCellStruct.CellColumn2 
					m_Row1 = objCellStruct.CellRow1 
					m_Row2 = objCellStruct.CellRow2 
					m_CellWidth = objCellStruct.CellWidth 
					m_CellHeight = objCellStruct.CellHeight 
					m_ContentType = objCellStruct.CellContentType 
					m_ContentJustify = objCellStruct.CellContentJustify 
					m_ContentFormat = objCellStruct.CellContentFormat 
					m_ContentPattern = objCellStruct.CellContentPattern 
					m_ContentFont = objCellStruct.CellContentFont 
					m_ContentValue = objCellStruct.CellContent 
					m_LineWidth = objCellStruct.CellLineWidth 
					m_fgColor = objCellStruct.CellForegroundColor 
					m_bgColor = objCellStruct.CellBackgroundColor 
					m_LineColor = objCellStruct.CellLineColor 
					m_LineBefore = objCellStruct.LineBefore 
					m_LineAfter = objCellStruct.LineAfter 
					m_TotalFieldType = objCellStruct.TotalFieldType 
					m_ShowOnBreak = objCellStruct.CellShowOnBreak 
					m_blnShowErrOnScreen = objCellStruct.ShowErrorOnScreen 
					m_ErrLogFile = objCellStruct.ErrorLogFile 
					' The source's stored exception is copied as well, so if it holds one, later
					' errors in this cell go unreported.
					m_ExObj = objCellStruct.ErrorException 
					m_PrintSubTotal = objCellStruct.PrintSubTotal 
					m_PrintTotal = objCellStruct.PrintTotal 
					m_FormulaExpress = objCellStruct.FormulaExpression 
					If objCellStruct.ContentImage IsNot Nothing Then
						' The clone is a separate image, so disposing either cell leaves the other
						' cell's image usable.
						m_ContentImage = DirectCast( objCellStruct.ContentImage.Clone() , System.Drawing.Image )
					Else
						m_ContentImage = Nothing
					End If
					m_IncrementLine = objCellStruct.IncrementLine 
					m_blnIncrementLine = objCellStruct.NeedIncrementLine 
					m_blnShowBreak = objCellStruct.ShowBreakValue 
					
					objCellStruct = Nothing 
				Else 
					InitialPropertyValue() 
				End If 
				' The image held before is this cell's own copy, so it is released once replaced.
				If objOldImage IsNot Nothing AndAlso objOldImage IsNot m_ContentImage Then objOldImage.Dispose() 
			Catch exError As Exception
				If m_ExObj Is nothing then
					' Reported under the name "Clone", but only when no exception is already
					' stored.
					ClassErrorHandle(exError, "Clone")
				End If
			End Try 
		End Sub 
		
		Public Sub Dispose() Implements IDisposable.Dispose
			Try
				' Only the image is released. All other fields keep their values.
				If m_ContentImage IsNot Nothing then
					m_ContentImage.Dispose()
					m_ContentImage = Nothing
				End If
			Catch
			End Try
		End Sub

	#End Region
End Class
