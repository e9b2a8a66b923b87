Imports GenCompAuthorizeKey.CheckAccessKey
Public Class FourDigitStringEncrypt
	'=====================================================
	' Purpose :  To encrypt (exclude numeric and symbol) String convert
	'            2 digit (ASC value with xor random value) to base 43
	'            text and around with encoded random value (decimal)
	'            (mix with incremental random position)
	'            Max convertion up to 42 digit, which is as follow:
	'            @, &, $, !, %, ^+, ^-, `, ~, ?, *, |, [],
	'            {}, (), <>, =, +, _, -, ', ", /, SPACE
	' Expect input: String Value
	'            ASC value ^ with the encode random value
	'            Each of the value will be convert to base 43 (with
	'            3 digit length)
	' Expect output: String
	'=======================================================
	Private Const cintMinRnd As Integer = 1     'Encode random min. val
	Private Const cintMaxRnd As Integer = 42    'Encode random max.val
	Private Const cintEncryptLen As Integer = 4 'Encrypt code length
	Private Const cintBase43Len As Integer = 3  'Based 43 code length
	Private Const gcintBase43 As Integer = 43   'Base 43, as follow 0-9 A-Z (#$%,.:;)

	Private Const cstrInvokeBase43Code As String = "0UB0!!!T!69W"       'Key Code for invoking Base43Code
	Private Const cstrInvokeBase43Authorize As String = "FourDigitStringEncrypt"       'Access name for Base43Code
	'Pattern format for access control
	Private Const cstrKeyPattern As String = "&&&-&&&-&&&-&&&-&&&"
	Private Const cstrKeyCodePattern As String = "321!$456#@MNBXCVZ098ASD7HGFJKLPIURTYEWQ"
	Private Const cstrClassName As String = "FourDigitStringEncrypt_Class"

	'Local variable for control access rights
	Private m_CanProceeded As Boolean = False
	'Local object for random number generation
	Private m_objRandom As System.Random
	'Common error object's property
	Private m_ExObj As Exception
	Public ReadOnly Property ErrorException() As Exception
		Get
			Return m_ExObj
		End Get
	End Property

	Public Sub New(ByVal strAuthorizeCode As String, ByVal strKeyValue As String)
		InitializeLocalVar()
		CheckAllowProceed(strAuthorizeCode, strKeyValue)
	End Sub

	Private Sub InitializeLocalVar()
		m_CanProceeded = False
		m_objRandom = New System.Random((System.DateTime.Now.Ticks Mod 32767))
		m_ExObj = Nothing
	End Sub

	Private Sub CheckAllowProceed(ByVal strACode As String, ByVal strKey As String)
		m_CanProceeded = IsValidKey(cstrClassName, strACode, strKey, cstrKeyPattern, cstrKeyCodePattern)
	End Sub

	Public Function String4DigitEncrypt(ByVal strValue As String) As String
		Dim rtnStr As String = ""
		Try
			If m_CanProceeded Then 'Allow to proceed to encrypt
				strValue = strValue.Trim
				If strValue = "" Then Exit Try
				rtnStr = Encrypt4DigitProcess(strValue, cintEncryptLen, cintBase43Len, cintMinRnd, cintMaxRnd)
			Else
				Throw New Exception("Invalid Access Key to invoke the class !")
			End If
		Catch ex As Exception
			If m_ExObj Is Nothing Then m_ExObj = ex
			rtnStr = ""
		End Try
		Return rtnStr
	End Function

	Private Function Encrypt4DigitProcess(ByVal strValue As String, _
							ByVal intEncryptLen As Integer, _
							ByVal intBase43Len As Integer, _
							Optional ByVal intMinRnd As Integer = cintMinRnd, _
							Optional ByVal intMaxRnd As Integer = cintMaxRnd _
							) As String
		'Local object for Base 43 code generation
		Dim objBase43 As New Base43Code(cstrInvokeBase43Authorize, cstrInvokeBase43Code)
		Dim intIdx, intAscVal, intRnd As Integer
		Dim strTemp, strRtn, strXorVal As String
		Try
			strRtn = ""
			'Loop value from string
			If strValue.Length > 0 Then
				For intIdx = 0 To strValue.Length - 1
					'key random value
					intRnd = RndRange(intMinRnd, intMaxRnd)
					If intRnd > 0 AndAlso intRnd < gcintBase43 Then
						'Base43 Key random value
						strXorVal = objBase43.Base43EncodeValue(intRnd)
						'Get ASC value
						intAscVal = Microsoft.VisualBasic.AscW(strValue.Substring(intIdx, 1))
						'Exclusive 1-42
						intAscVal = intAscVal Xor intRnd
						'Base43 encode
						strTemp = objBase43.DecToBase43(intAscVal, intBase43Len)
						strTemp = strTemp.PadLeft(intBase43Len, "0")
						'Reocore the encoding pattern
						strTemp = BuildUpEncodePattern(strTemp, strXorVal, intRnd, intBase43Len)
						strRtn &= strTemp
					Else
						Throw New Exception("Invalid Base43 Value: " & strXorVal)
					End If
				Next
			End If

		Catch ex As Exception
			If m_ExObj Is Nothing Then m_ExObj = ex
			strRtn = ""
		Finally
			objBase43 = Nothing
		End Try
		Return strRtn
	End Function

	'To rearrange the code pattern
	Private Function BuildUpEncodePattern(ByVal strCode As String, _
										ByVal strXorVal As String, _
										ByVal intXorRnd As Integer, _
										Optional ByVal intBaseLen As Integer = cintBase43Len _
										) As String
		Try
			strCode = strCode.Trim
			If strCode.Length = intBaseLen Then
				If (intXorRnd Mod 5) = 0 Then    'faster clock cycle 1, 2, 3, 4 version
					Return strXorVal & strCode.Substring(2, 1) & strCode.Substring(1, 1) & strCode.Substring(0, 1)
				ElseIf (intXorRnd Mod 2) = 0 Then 'faster clock cycle 1, 2 version
					Return strXorVal & strCode.Substring(1, 1) & strCode.Substring(0, 1) & strCode.Substring(2, 1)
				Else
					Return strXorVal & strCode
				End If
			Else
				Throw New Exception("Invalid String Code Length for " & strCode)
			End If
		Catch ex As Exception
			If m_ExObj Is Nothing Then m_ExObj = ex
			Return ""
		End Try
	End Function

	Public Function String4DigitDecrypt(ByVal strValue As String) As String
		Dim rtnStr As String = ""
		Try
			If m_CanProceeded Then 'Allow to proceed to encrypt
				strValue = strValue.Trim
				If strValue = "" Then Exit Try
				rtnStr = Decrypt4DigitProcess(strValue, cintEncryptLen, cintBase43Len)
			Else
				Throw New Exception("Invalid Access Key to invoke the class !")
			End If
		Catch ex As Exception
			If m_ExObj Is Nothing Then m_ExObj = ex
			rtnStr = ""
		End Try
		Return rtnStr
	End Function

	Private Function Decrypt4DigitProcess(ByVal strValue As String, _
								ByVal intEncryptLen As Integer, _
								ByVal intBase43Len As Integer) As String
		'Local object for Base 43 code generation
		Dim objBase43 As New Base43Code(cstrInvokeBase43Authorize, cstrInvokeBase43Code)
		Dim intIdx, intAscVal, intRnd As Integer
		Dim strTemp, strRndCode, strRtn, strXorVal, strBase43, srtEncodeStr As String
		Try
			If m_CanProceeded Then 'Allow to proceed to encrypt
				strRtn = ""
				If strValue.Length <= 0 Then Exit Try

				For intIdx = 0 To strValue.Length - 1 Step intEncryptLen
					strRndCode = strValue.Substring(intIdx, intEncryptLen)
					If strRndCode.Length < intEncryptLen Then
						Throw New Exception("Invalid String Decryption Length : " & strRndCode)
					End If
					strXorVal = strRndCode.Substring(0, 1)
					strBase43 = Microsoft.VisualBasic.Right(strRndCode, intBase43Len)

					intRnd = objBase43.Base43ToASC(strXorVal, True)
					If intRnd > 0 And intRnd < gcintBase43 Then
						srtEncodeStr = BuildUpDecodePattern(strBase43, intRnd, strXorVal, intBase43Len)
						intAscVal = objBase43.Base43ToASC(srtEncodeStr, True)

						intAscVal = intAscVal Xor intRnd

						'Convert it to chr -> must use Microsoft.VisualBasic.ChrW, Else will Chr(code value) > 259 become ????
						strTemp = Microsoft.VisualBasic.ChrW(intAscVal)
						strRtn &= strTemp
					Else
						Throw New Exception("Invalid Base43 Value: " & strXorVal)
					End If
				Next
			Else
				Throw New Exception("Invalid Access Key to invoke the class !")
			End If
		Catch ex As Exception
			If m_ExObj Is Nothing Then m_ExObj = ex
			strRtn = ""
		Finally
			objBase43 = Nothing
		End Try
		Return strRtn
	End Function
	'To rearrange code pattern
	Private Function BuildUpDecodePattern(ByVal strCode As String, _
										ByVal intXorRnd As Integer, _
										ByVal strXorVal As String, _
										Optional ByVal intBaseLen As Integer = cintBase43Len _
										) As String
		Try
			strCode = strCode.Trim
			If strCode.Length = intBaseLen Then
				If (intXorRnd Mod 5) = 0 Then    'faster clock cycle 1, 2, 3, 4 version
					Return strCode.Substring(2, 1) & strCode.Substring(1, 1) & strCode.Substring(0, 1)
				ElseIf (intXorRnd Mod 2) = 0 Then 'faster clock cycle 1, 2, 3 version
					Return strCode.Substring(1, 1) & strCode.Substring(0, 1) & strCode.Substring(2, 1)
				Else
					Return strCode
				End If
			Else
				Throw New Exception("Invalid String Code Length for " & strCode)
			End If
		Catch ex As Exception
			If m_ExObj Is Nothing Then m_ExObj = ex
			Return ""
		End Try
	End Function

	'To serve variable1 is smaller variable 2
	Private Function RndRange(ByVal intMinVal As Integer, _
							ByVal intMaxVal As Integer) As Integer
		Dim rfloatTemp As Integer = -999999999
		Dim blnRepeat As Boolean = True
		Try
			Do While blnRepeat
				rfloatTemp = m_objRandom.Next(intMinVal, intMaxVal + 1)
				If (rfloatTemp >= intMinVal) AndAlso (rfloatTemp <= intMaxVal) Then
					blnRepeat = False
				End If
			Loop
		Catch
		End Try
		Return rfloatTemp
	End Function

End Class
