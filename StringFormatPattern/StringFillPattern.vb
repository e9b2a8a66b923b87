''' <summary>
''' Formats a string either with a .NET numeric or date format string or with a character template.
''' FillStringPattern trims the input and the pattern. A number or date whose pattern has none of
''' the markers x, &amp; or ! goes through Double or DateTime ToString; any other input goes to
''' PatternFill, which walks the template. The constructor that takes arguments stores its result
''' for PatternResult, and when an exception occurs the untrimmed input is returned.
''' </summary>
Public Class StringFillPatternEnum

    Public Enum FillStringDirection As Short
        FromLeft = 0
        FromRight = 1
    End Enum

End Class
Public Class StringFillPattern
    Private m_strResult As String


    Private Sub InitialProperty()
        m_strResult = ""
    End Sub

''' <summary>
''' An "x" copies one input character, "&amp;" copies it upper-cased and "!" lower-cased, while any
''' other template character is written literally and consumes no input. FromRight starts at both
''' ends and prepends. For example, "abc12" with "&amp;&amp;-xx" gives "AB-c1" from the left but
''' "BC-12" from the right.
''' </summary>
Private Function PatternFill(ByVal strIn As String, ByVal strPattern As String, ByVal FillDirect As StringFillPatternEnum.FillStringDirection) As String
Dim bInFor As Boolean
Dim bNextPlus As Boolean
Dim strTempPattern As String
Dim i, j As Integer
Dim iPatternLen, iInLen As Integer
Dim IsInChar As Boolean		'this position is register input
i = 0
j = 0
iPatternLen = 0
iInLen = 0
strTempPattern = ""
bInFor = True
bNextPlus = True

Try
iPatternLen = strPattern.Length
iInLen = strIn.Length
If iPatternLen > 0 And iInLen > 0 Then
	'length OK
	'setting for direction
	Select Case FillDirect
		Case StringFillPatternEnum.FillStringDirection.FromLeft
			i = 0
			j = 0
			bNextPlus = True
		Case StringFillPatternEnum.FillStringDirection.FromRight
			i = iPatternLen - 1
			j = iInLen - 1
			bNextPlus = False
	End Select
	While (bInFor)
		' The walk ends as soon as either index leaves its string, so leftover input or template
		' is dropped.
		If (i < 0 Or i >= iPatternLen Or j < 0 Or j >= iInLen) Then
			'not inside then stop
			bInFor = False
		End If
		If bInFor Then
			IsInChar = True
			Select Case strPattern.Substring(i, 1)
				Case "x"
					If bNextPlus Then
						strTempPattern = strTempPattern + strIn.Substring(j, 1)
					Else
						strTempPattern = strIn.Substring(j, 1) + strTempPattern
					End If
				Case "&"
					If bNextPlus Then
						strTempPattern = strTempPattern + strIn.Substring(j, 1).ToUpper
					Else
						strTempPattern = strIn.Substring(j, 1).ToUpper + strTempPattern
					End If
				Case "!"
					If bNextPlus Then
						strTempPattern = strTempPattern + strIn.Substring(j, 1).ToLower
					Else
						strTempPattern = strIn.Substring(j, 1).ToLower + strTempPattern
					End If
				Case Else
					If bNextPlus Then
						strTempPattern = strTempPattern + strPattern.Substring(i, 1)
					Else
						strTempPattern = strPattern.Substring(i, 1) + strTempPattern
					End If
					'auto complete with char
					IsInChar = False
			End Select
			If bNextPlus Then
				i = i + 1
				If IsInChar Then
					j = j + 1
				End If
			Else
				i = i - 1
				If IsInChar Then
					j = j - 1
				End If
			End If
		End If
	End While
Else
	'no pattern assign
	strTempPattern = strIn
End If
Catch ex As Exception
' Any failure returns the input unchanged.
strTempPattern = strIn
End Try
Return strTempPattern

End Function
    ''' <summary>
    ''' Returns True when the pattern holds any template marker, and False on an exception.
    ''' </summary>
    Private Function SpecialPattern(ByVal strPattern As String) As Boolean
        Dim bResult As Boolean
        bResult = False

        Try
If (strPattern.IndexOf("x") >= 0 Or strPattern.IndexOf("&") >= 0 Or strPattern.IndexOf("!") >= 0) Then
                bResult = True
End If
        Catch ex As Exception
            bResult = False
        End Try
        Return bResult

    End Function

    Public Sub New()
        MyBase.New()
        InitialProperty()

    End Sub
Public Sub New(ByVal InputString As String, Optional ByVal PatternFormat As String = "", Optional ByVal FillDirection As StringFillPatternEnum.FillStringDirection = StringFillPatternEnum.FillStringDirection.FromLeft)
Me.New()
' The result is computed once here, so PatternResult stays "" after the parameterless constructor.
m_strResult = FillStringPattern(InputString, PatternFormat, FillDirection)

End Sub

Public Function FillStringPattern(ByVal InputString As String, Optional ByVal PatternFormat As String = "", Optional ByVal FillDirection As StringFillPatternEnum.FillStringDirection = StringFillPatternEnum.FillStringDirection.FromLeft) As String
Dim InString, strFormat As String
Dim strResult As String
Dim bNoPattern As Boolean
'initial
strResult = ""
bNoPattern = True

Try
If InputString IsNot Nothing Then
	InString = InputString.Trim
End If
If PatternFormat IsNot Nothing Then
	strFormat = PatternFormat.Trim
End If
If strFormat <> "" Then
	'pattern assign

	'prepare data
	If IsNumeric(InputString) Then
		'pattern is format
		If Not SpecialPattern(strFormat) Then
			strResult = Convert.ToDouble(InString).ToString(strFormat)
			bNoPattern = False
		End If
	ElseIf IsDate(InputString) Then
		Dim dt As Date
		'pattern is format
		If Not SpecialPattern(strFormat) Then
			dt = Convert.ToDateTime(InString)
			strResult = dt.ToString(strFormat)

			bNoPattern = False
		End If

	End If
	' Reached by plain text, and also by numbers or dates whose pattern holds a template marker.
	If bNoPattern Then
		'else string
		strResult = PatternFill(InString, strFormat, FillDirection)
	End If
Else
	'no fill string
	strResult = InString
End If
Catch ex As Exception
' On a failed conversion the original, untrimmed input comes back.
strResult = InputString
End Try
Return strResult
End Function

Public ReadOnly Property PatternResult() As String
Get
Return m_strResult
End Get

End Property

End Class
