Option Strict On
Option Explicit On 
Public Class GenAccessKey
    Private cstrPatVal As String = "&"
    Private Const cstrDefaultPattern As String = "&&&&&-&&&&&-&&&&&-&&&&&"
    Private Const VALID_CHARACTERS As String = "9876543210ABCDEFGHJKLMNPQRSTUVWXYZ!@#?$%"
    Private m_strPattern As String
    Private m_strValidChars As String
    ' Callable Properties
    WriteOnly Property KeyPattern() As String
        Set(ByVal Value As String)
            If Value.Trim <> "" Then
                If CheckValidPattern(Value) = True Then
                    m_strPattern = Value
                Else
                    m_strPattern = cstrDefaultPattern
                End If
            Else
                m_strPattern = cstrDefaultPattern
            End If
        End Set
    End Property
    ' Callable Properties
    WriteOnly Property KeyContainCharacters() As String
        Set(ByVal Value As String)
            If Value.Trim <> "" Then
                m_strValidChars = Value
            Else
                m_strValidChars = VALID_CHARACTERS
            End If
        End Set
    End Property
    '---------------------- Method ----------------------------------
    Public Sub New()
        MyBase.New()
        InitialValue()
    End Sub
    '---------------------- Method --------------------------------------
    Public Sub New(ByVal strPattern As String)
        MyClass.New()
        If strPattern.Trim <> "" Then
            If CheckValidPattern(strPattern) = True Then
                m_strPattern = strPattern
            End If
        End If
    End Sub
    '------------------- Method --------------------------
    Public Sub New(ByVal strPattern As String, _
                            ByVal strValidChars As String)
        MyClass.New()
        If strPattern.Trim <> "" Then
            If CheckValidPattern(strPattern) = True Then
                m_strPattern = strPattern.Trim
            End If
        End If


        If strValidChars.Trim <> "" Then
            m_strValidChars = strValidChars.Trim
        End If
    End Sub
    '------------------------ Method ------------------------------
    Public Function GenKey(ByVal strAppKey As String, _
                            ByVal strUserKeyVal As String) As String
        Dim KeyString As String = ""
        Try
            Dim strUserKey As String
            Dim strAppKeyVal As String
            Dim strKeyChar As String
            Dim lngValue As Integer
            Dim i As Integer
            Dim intAmps As Integer
            Dim intOffset As Integer

            strUserKey = strUserKeyVal.ToLower.Trim
            If strUserKey.Length = 0 Then
                Throw New System.Exception("Invalid User Key Value !")
            End If
            intAmps = CountAmpersands(m_strPattern)
            ' The loop shows mapping from both appkey and userkey to user key value
            ' strAppKeyVal is key value of component
            ' strUserKey and strAppKey are key value from user computer
            ' lngValue is key value result and compare result for each ampersand
            ' if any user key that is not access key in program (strAppKeyVal)
            ' will not give a correct key map and verify correctly
            ' if component is general component use AppKey to generate 
            ' to shorten UserKey Value and makes easy for user and in side
            ' component, you don't need to pass AppKey Value.
            If intAmps > 0 Then
                For i = 1 To intAmps
                    strKeyChar = strUserKey.Substring(i Mod strUserKey.Length, 1)
                    strAppKeyVal = strAppKey.Substring(i Mod strAppKey.Length, 1)
                    intOffset = (AscW(strAppKeyVal) * i * strAppKey.Length) Mod m_strValidChars.Length
                    strKeyChar = ChrW(AscW(strKeyChar) Xor intOffset)
                    intOffset = (AscW(strAppKeyVal) * i * strUserKeyVal.Length) Mod m_strValidChars.Length
                    strKeyChar = ChrW(AscW(strKeyChar) Xor intOffset)
                    lngValue = (AscW(strKeyChar) Xor AscW(strAppKeyVal)) Mod m_strValidChars.Length
                    KeyString += m_strValidChars.Substring(lngValue, 1)

                Next

            End If
        Catch oEx As System.Exception
            KeyString = ""
        End Try

        ' Return format of key
        If KeyString.Trim <> "" Then
            Return BuildKeyPattern(KeyString.Trim)
        End If
        Return KeyString
    End Function
    '-------------------------- Method -------------------------------
    Private Function BuildKeyPattern(ByVal strKey As String) As String
        Dim i As Integer
        ' Has key length not same as number of ampersand (&) return blank
        ' Other build a key similar to pattern Key
        Dim intAmps As Integer
        Dim intKeyPos As Integer = 0
        Dim strReturn As String = ""
        Try
            intAmps = CountAmpersands(m_strPattern)
            If intAmps = strKey.Length Then
                For i = 0 To m_strPattern.Length - 1
                    If m_strPattern.Substring(i, 1) = "&" Then
                        strReturn += strKey.Substring(intKeyPos, 1)
                        intKeyPos += 1
                        If intKeyPos > intAmps Then Exit For
                    Else
                        strReturn += m_strPattern.Substring(i, 1)
                    End If
                Next
            End If
        Catch
            'nothing
        End Try
        Return strReturn
    End Function
    '----------------------- Method ------------------------
    Private Function CountAmpersands(ByVal strFormat As String) As Integer
        Dim i As Integer
        Dim cCount As Integer = 0
        Try
            For i = 0 To strFormat.Length - 1
                If strFormat.Substring(i, 1) = cstrPatVal Then
                    cCount += 1
                End If
            Next i
        Catch ex As System.Exception
            cCount = 0
        End Try
        Return cCount
    End Function
    '-------------------------- Method -------------------------------------
    Private Sub InitialValue()
        m_strPattern = cstrDefaultPattern
        m_strValidChars = VALID_CHARACTERS
    End Sub
    '--------------------------- Method --------------------------
    Private Function CheckValidPattern(ByVal strPat As String) As Boolean
        Dim nIdx As Integer
        Dim cCount As Integer = 0
        Dim strPattern As String
        strPattern = strPat.Trim
        CheckValidPattern = False
        Try
            For nIdx = 0 To strPattern.Length - 1
                If strPattern.Substring(nIdx, 1) = cstrPatVal Then
                    CheckValidPattern = True
                    Exit For
                End If
            Next
        Catch ex As System.Exception
            CheckValidPattern = False
        End Try
    End Function
End Class
