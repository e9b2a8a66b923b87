Imports GenCompAuthorizeKey.CheckAccessKey
''' <summary>
''' Every conversion method runs only if the constructor's key check succeeded; otherwise, as on any
''' other failure, it records the exception and returns a sentinel ("" for strings, a large negative
''' number for integers) instead of throwing.
''' </summary>
Public Class Base43Code

#Region " Class Variables / Properties / Constant variables"
	''' <summary>
	''' Radix for all conversions, so digit values run from 0 to 42.
	''' </summary>
	Private Const gcintBase43 As Integer = 43
	Private Const cstrClassName As String = "Base43Code_Class"
	Private Const cstrKeyPattern As String = "&&&&&&&&&&&&"        'Pattern for the Key
	Private Const cstrKeyCodePattern As String = "!ZXCVBNM0123QWERTYUIP4567ASDFG890HJK@#L%" 'Pattern for the Key Code

	''' <summary>
	''' Holds only the first exception caught by any method, and later failures leave it unchanged;
	''' only the constructor clears it, so callers should read it after a call returns a sentinel.
	''' </summary>
	Private m_ExObj As Exception
	Public ReadOnly Property ErrorException() As Exception
		Get
			Return m_ExObj
		End Get
	End Property

	''' <summary>
	''' Gates every conversion method; only the constructor sets it.
	''' </summary>
	Dim m_AllowProceeded As Boolean = False
#End Region

	''' <summary>
	''' Resets state first, then stores the key check result, which decides whether any conversion
	''' will run.
	''' </summary>
	Public Sub New(ByVal strAuthorizeCode As String, ByVal strKeyValue As String)
		InitializeLocalVar()
		CheckAllowProceed(strAuthorizeCode, strKeyValue)
	End Sub

	Private Sub InitializeLocalVar()
		m_AllowProceeded = False
		m_ExObj = Nothing
	End Sub

	Private Sub CheckAllowProceed(ByVal strACode As String, ByVal strKey As String)
		m_AllowProceeded = IsValidKey(cstrClassName, strACode, strKey, cstrKeyPattern, cstrKeyCodePattern)
	End Sub

	''' <summary>
	''' True only when the trimmed length is a nonzero multiple of intCodeLength: with 3, lengths 3
	''' and 6 pass, 4 fails, and 0 fails because it is below intCodeLength.
	''' </summary>
	Private Function ValidCodeLen(ByVal strCode As String, ByVal intCodeLen As Integer) As Boolean
		Try
			Dim strVal As String = strCode.Trim
			If strVal.Length >= intCodeLen Then
				Return ((strVal.Length Mod intCodeLen) = 0)
			Else
				Return False
			End If
		Catch ex As Exception
			If m_ExObj Is Nothing Then m_ExObj = ex
			Return False
		End Try
	End Function

	'Simple encoding for string value to Base 43
	Public Function Base43Encode(ByVal strIn As String, Optional ByVal intCodeLength As Integer = 3, Optional ByVal blnDisplayErrMsg As Boolean = True) As String
		Try
			If m_AllowProceeded Then 'Allow to proceed to encode
				Dim intIdx As Integer
				Dim strRtn As String = ""
				' Input is trimmed, so leading and trailing spaces are not encoded.
				Dim strStr As String = strIn.Trim
				If intCodeLength < 2 Then
					Throw New Exception("Code length for Base 43  can't be < 2 !")
				End If
				' Each character becomes one fixed-width group; for example, "A" (code 65) yields
				' "01M" with the default width 3.
				If strStr.Length > 0 Then
					For intIdx = 0 To strStr.Length - 1
						strRtn &= DecToBase43(Microsoft.VisualBasic.AscW(strStr.Substring(intIdx, 1)), intCodeLength, blnDisplayErrMsg)
					Next
				End If
				' Blank input leaves strRtn empty, which fails this check, so "" comes back with
				' an exception recorded. With width 2, codes of 1849 (43^2) and above give three
				' digits and can break the multiple; width 3 covers every UTF-16 code, since 43^3
				' = 79507.
				If Not ValidCodeLen(strRtn, intCodeLength) Then
					Throw New Exception("Invalid Base43 encoded length - " & strRtn)
				End If
				Return strRtn
			Else
				Throw New Exception("Invalid Access Key to invoke the method !")
			End If
		Catch ex As Exception
			If m_ExObj Is Nothing Then m_ExObj = ex
			Return ""
		End Try
	End Function

	Public Function DecToBase43(ByVal intASCII As Integer, Optional ByVal intCodeLength As Integer = 3, Optional ByVal blnDisplayErrMsg As Boolean = True) As String
		Try
			If m_AllowProceeded Then 'Allow to proceed to encode
				Dim strRtn As String = ""
				Dim intVal As Integer = intASCII
				Dim intRemdr As Integer

				' Values below 43 are a single digit and skip the loop.
				If intVal < gcintBase43 Then
					strRtn = Trim(Base43EncodeValue(intVal))
				Else
					' Repeated division yields digits least significant first, so each one is
					' prepended; for 65 the remainder is 22 ('M') and the quotient is 1, the loop
					' stops, and '1' is prepended to give "1M".
					Do While intVal >= gcintBase43
						intRemdr = intVal Mod gcintBase43   ' Compute 43's remainder.
						If intVal >= 0 Then
							intVal = Int(intVal / gcintBase43)   ' Get 43's quotient for positive value.
						Else
							intVal = Fix(intVal / gcintBase43)   ' Get 43's quotient for negative value.
						End If
						strRtn = Trim(Base43EncodeValue(intRemdr)) & strRtn    ' Prepend 43's remainder to output.
					Loop
					strRtn = Trim(Base43EncodeValue(intVal)) & strRtn        ' Prepend last quotient to output.
				End If

				' Short results are left-padded with the digit zero so all groups share a width;
				' longer results are returned whole, never truncated.
				If strRtn.Length < intCodeLength Then
					strRtn = strRtn.PadLeft(intCodeLength, "0")
				End If
				Return strRtn
			Else
				Throw New Exception("Invalid Access Key to invoke the method !")
			End If
		Catch ex As Exception
			If m_ExObj Is Nothing Then m_ExObj = ex
			Return ""
		End Try
	End Function

	Public Function Base43EncodeValue(ByVal intVal As Integer) As String
		Dim lastVal As String = ""
		Try
			If m_AllowProceeded Then 'Allow to proceed to encode
				' Digit value to symbol: 0-9 map to '0'-'9', 10-35 to 'A'-'Z', and 36-42 to '#',
				' '$', '%', ',', '.', ':', ';' in that order; Base43DecodeValue must keep the same
				' table.
				Select Case intVal
					Case Is < 10
						lastVal = Microsoft.VisualBasic.ChrW(48 + intVal)
					Case 10 To 35
						lastVal = Microsoft.VisualBasic.ChrW(65 + intVal - 10)
					Case Is > 35
						Select Case intVal
							Case 36
								lastVal = Microsoft.VisualBasic.Chr(35)
							Case 37
								lastVal = Microsoft.VisualBasic.Chr(36)
							Case 38
								lastVal = Microsoft.VisualBasic.Chr(37)
							Case 39
								lastVal = Microsoft.VisualBasic.Chr(44)
							Case 40
								lastVal = Microsoft.VisualBasic.Chr(46)
							Case 41
								lastVal = Microsoft.VisualBasic.Chr(58)
							Case 42
								lastVal = Microsoft.VisualBasic.Chr(59)
							' Values above 42 land here, so the call returns "" and records the
							' exception.
							Case Else
								Throw New Exception("Over the base value of Base43")
						End Select
					Case Else
						Throw New Exception("Unknown integer value for base43 encoding " & Trim(intVal))
				End Select
			Else
				Throw New Exception("Invalid Access Key to invoke the method !")
			End If
		Catch ex As Exception
			If m_ExObj Is Nothing Then m_ExObj = ex
			Return ""
		End Try
		Return lastVal
	End Function

	Public Function Base43Decode(ByVal strIn As String, Optional ByVal intCodeLength As Integer = 3, Optional ByVal blnDisplayErrMsg As Boolean = True) As String
		Try
			If m_AllowProceeded Then 'Allow to proceed to encode
				Dim strRtn As String = ""
				Dim strStr As String = strIn.Trim
				' Blank input returns "" without recording an exception, unlike Base43Encode.
				If strStr.Length > 0 Then
					If intCodeLength < 2 Then
						Throw New Exception("Code length for Base 43  can't be < 2 !")
					End If
					' The length must be a whole number of groups: "01M" with width 3 is one
					' group, while "01M0" is rejected.
					If ValidCodeLen(strStr, intCodeLength) Then
						' The width must match the one Base43Encode used, or groups are cut at the
						' wrong places.
						For intIdx As Integer = 0 To strStr.Length - 1 Step intCodeLength
							strRtn &= Microsoft.VisualBasic.ChrW(Base43ToASC(strStr.Substring(intIdx, intCodeLength), blnDisplayErrMsg))
						Next
					Else
						Throw New Exception("Invalid Base43 Encode String Length - " & strStr)
					End If
				End If
				Return strRtn
			Else
				Throw New Exception("Invalid Access Key to invoke the method !")
			End If
		Catch ex As Exception
			If m_ExObj Is Nothing Then m_ExObj = ex
			Return ""
		End Try
	End Function

	Public Function Base43ToASC(ByVal str43Code As String, Optional ByVal blnDisplayErrMsg As Boolean = True) As Integer
		Try
			If m_AllowProceeded Then 'Allow to proceed to encode
				' Digits are read most significant first: intTempLen starts at length minus one
				' and drops each step, so "01M" = 0*43^2 + 1*43 + 22 = 65.
				Dim strStr As String = str43Code.Trim
				Dim intRtn As Integer = 0
				Dim intTemp, intLen, intIdx As Integer
				intLen = strStr.Length
				Dim intTempLen As Integer = intLen - 1
				If intLen > 0 Then
					For intIdx = 1 To intLen
						intTemp = Base43DecodeValue(strStr.Substring(intIdx - 1, 1), blnDisplayErrMsg)
						' Base43DecodeValue reports an unknown symbol with a negative sentinel,
						' which becomes an exception here, so the whole group fails.
						If intTemp < 0 Then
							Throw New Exception("Incorrect Decode Base43 value")
						Else
							' 43 ^ n is a Double, so CInt rounds each term back to an Integer.
							intRtn += CInt(intTemp * 43 ^ intTempLen)
						End If
						intTempLen -= 1
					Next
				End If
				Return intRtn
			Else
				Throw New Exception("Invalid Access Key to invoke the method !")
			End If
		Catch ex As Exception
			If m_ExObj Is Nothing Then m_ExObj = ex
			' Valid results are never negative, so this sentinel separates failure from any
			' decoded value.
			Return -9999999
		End Try
	End Function

	Public Function Base43DecodeValue(ByVal strCodeValue As String, Optional ByVal blnDisplayErrMsg As Boolean = True) As Integer
		Dim intRtn As Integer = -99999999
		Try
			If m_AllowProceeded Then 'Allow to proceed to encode
				' AscW reads only the first character; lowercase letters and symbols outside the
				' table reach Case Else.
				Dim intEncodeASCW As Integer = Microsoft.VisualBasic.AscW(strCodeValue)
				'------------------------------------------------------------
				'  "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"
				'   Used these symbols for encode : #$%,.:;

				Select Case intEncodeASCW
					' Inverse of the Base43EncodeValue table: '0'-'9' give 0-9, 'A'-'Z' give
					' 10-35, and the seven symbols give 36-42.
					Case 48 To 57   ' From 0 to 9
						intRtn = intEncodeASCW - 48
					Case 65 To 90   ' From A to Z
						intRtn = intEncodeASCW - 65 + 10
					Case 35    '#
						intRtn = 36
					Case 36    '$
						intRtn = 37
					Case 37    '%
						intRtn = 38
					Case 44    ',
						intRtn = 39
					Case 46    '.
						intRtn = 40
					Case 58    ':
						intRtn = 41
					Case 59    ';
						intRtn = 42
					Case Else
						Throw New Exception("Over the base value of Base43")
				End Select
				If intRtn < 0 Then
					Throw New Exception("Unknown ASCW value for Base 43 decoding " & Trim(intEncodeASCW))
				End If
			Else
				Throw New Exception("Invalid Access Key to invoke the method !")
			End If
		Catch ex As Exception
			If m_ExObj Is Nothing Then m_ExObj = ex
			' Any failure, including a missing access key, returns this sentinel, which
			' Base43ToASC rejects as an invalid digit.
			intRtn = -99999999
		End Try
		Return intRtn
	End Function

End Class
