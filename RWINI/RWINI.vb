' Reads an INI-style text file into two lookup tables and answers key queries from them, ignoring
' case in section and key names. GetINIContent rebuilds both tables and passes each line to
' SetupHashTableContent, which tracks the current section across lines through a ByRef variable.
' Section headers go into m_htbSection, and "key = value" lines go into m_htbSectKey under the
' composite key "SECTION|KEY". GetINIKeyValue builds the same composite form to read m_htbSectKey.
' The parsing and lookup methods catch their own errors: they overwrite m_intErrCode with a
' negative code and keep only the first exception in m_ExObj.
Imports System.IO
Public Class RWINI
    Implements IDisposable

    Private m_htbSectKey As Hashtable
    Private m_htbSection As Hashtable
    Private m_strINIFile As String
    Private m_intErrCode As Integer
    Private m_ExObj As Exception

    Private Const cstrKeySplitter As String = "|"
    Private Const cstrBeginSect As String = "["
    Private Const cstrEndSect As String = "]"
    Private Const cstrRemarkLineSymbol As String = ";"
    Private Const cstrEqualSymbol As String = "="

    ''' <summary>
    ''' Only the table references are dropped here, because GetINIContent closes its reader before
    ''' returning.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.m_htbSectKey = Nothing
        Me.m_htbSection = Nothing
    End Sub

    Public Sub New()
        MyBase.New()
        Call InitialPropertyValue()
    End Sub

    Public Sub New(ByVal strINIFile As String)
        Me.New()

        strINIFile = strINIFile.Trim

        ' For an empty or blank name the tables stay Nothing, so a later lookup fails inside
        ' GetHashTBKeyValue, sets code -5 and returns "".
        If Not strINIFile = "" Then
            m_strINIFile = strINIFile
            Call GetINIContent()
        End If
    End Sub

    Public WriteOnly Property INIFileName() As String
        Set(ByVal Value As String)
            ' Unlike the constructor, this loads even an empty name. File.Exists then fails and
            ' the existing tables are left untouched.
            Value = Value.Trim()
            m_strINIFile = Value
            Call GetINIContent()
        End Set
    End Property

    Public ReadOnly Property LastErrCode() As Integer
        Get
            Return (m_intErrCode)
        End Get
    End Property

    Public ReadOnly Property ErrorException() As Exception
        Get
            Return (m_ExObj)
        End Get
    End Property

    ''' <summary>
    ''' The Finally block always leaves two new empty tables, so every successful load starts from
    ''' scratch.
    ''' </summary>
    Private Sub CheckInitialHashTableProperty()
        Try
            If Not (m_htbSectKey Is Nothing) Then
                m_htbSectKey = Nothing
            End If

            If Not (m_htbSection Is Nothing) Then
                m_htbSection = Nothing
            End If
        Catch
        Finally
            m_htbSectKey = New Hashtable
            m_htbSection = New Hashtable
        End Try
    End Sub

    Private Sub InitialPropertyValue()
        m_htbSectKey = Nothing
        m_htbSection = Nothing
        m_strINIFile = ""
        m_intErrCode = 0
        m_ExObj = Nothing
    End Sub

    Public Sub GetINIContent()
        Dim sr As StreamReader = Nothing
        Dim strOneLine As String
        ' The section starts empty, so key lines that come before the first header are ignored by
        ' CheckAndAddSectKeyTB.
        Dim strSectName As String = ""
        Try
            ' For a missing file, the previous tables and error state remain and no error code is
            ' set.
            If File.Exists(m_strINIFile) Then
                Call CheckInitialHashTableProperty()

                sr = New StreamReader(m_strINIFile, System.Text.Encoding.Default, False)
                strOneLine = sr.ReadLine()

                While Not (strOneLine Is Nothing)
                    Call SetupHashTableContent(strOneLine, strSectName)
                    strOneLine = sr.ReadLine()
                End While
            End If
        Catch exi As Exception
            If (m_ExObj Is Nothing) Then m_ExObj = exi
            m_intErrCode = -1
        Finally
            If Not (sr Is Nothing) Then sr.Close()
        End Try
    End Sub

    Private Function BuildSectName(ByVal strVal As String) As String
        Dim strSectName As String = ""

        Try
            ' Strips the leading "[" and requires a closing "]". For example, "[Main]" becomes
            ' "MAIN", while "[Main" or "[Main] ;x" become "".
            strSectName = Right(strVal, strVal.Length - 1)
            If (Right(strSectName, 1) = cstrEndSect) Then
                strSectName = UCase(Left(strSectName, strSectName.Length - 1))
            Else
                strSectName = ""
            End If
        Catch exi As Exception
            If (m_ExObj Is Nothing) Then m_ExObj = exi
            strSectName = ""
        End Try

        Return (strSectName)
    End Function

    Private Sub CheckAndAddTB(ByVal strKey As String, _
    ByVal strValue As String, _
    ByRef tbObj As Hashtable)
        Try
            ' The first occurrence wins, and later duplicate sections or keys are skipped without
            ' any error.
            If (tbObj.Count > 0) Then
                If Not (tbObj.Contains(strKey)) Then
                    Call tbObj.Add(strKey, strValue)
                End If
            Else
                Call tbObj.Add(strKey, strValue)
            End If
        Catch exi As Exception
            m_intErrCode = -2
            If (m_ExObj Is Nothing) Then m_ExObj = exi
        End Try
    End Sub

    Private Sub CheckAndAddSectKeyTB(ByVal strSect As String, _
    ByVal strLine As String)
        Dim intEqualPos As Integer = 0
        Dim strKeyName As String = ""
        Dim strValue As String = ""
        Dim strTBKey As String = ""

        Try
            ' InStr is 1-based and finds the first "=", so later "=" characters stay in the value.
            intEqualPos = InStr(strLine, cstrEqualSymbol)

            If (intEqualPos > 0) AndAlso Not (strSect = "") Then
                ' For "Path = C:\a=b", the "=" is at position 6. The key becomes "PATH" and the
                ' value becomes "C:\a=b", with the value's case preserved.
                strKeyName = UCase(Trim(Left(strLine, intEqualPos - 1)))
                strValue = Trim(Right(strLine, strLine.Length - intEqualPos))
                strTBKey = strSect & cstrKeySplitter & strKeyName
                Call CheckAndAddTB(strTBKey, strValue, m_htbSectKey)
            End If
        Catch exi As Exception
            m_intErrCode = -3
            If (m_ExObj Is Nothing) Then m_ExObj = exi
        End Try
    End Sub

    Private Sub SetupHashTableContent(ByVal strLine As String, ByRef strSect As String)

        Try
            strLine = strLine.Trim()

            ' The line is already trimmed, so indented headers and comments are recognised. A
            ' blank line reaches CheckAndAddSectKeyTB, finds no "=", and is ignored.
            If (Left(strLine, 1) = cstrBeginSect) Then
                ' A malformed header sets the section to "", so its keys are dropped until the
                ' next valid header.
                strSect = BuildSectName(strLine)
                If (Trim(strSect) <> "") Then Call CheckAndAddTB(strSect, strSect, m_htbSection)
            ElseIf (Left(strLine, 1) <> cstrRemarkLineSymbol) Then
                Call CheckAndAddSectKeyTB(strSect, strLine)
            End If
        Catch exi As Exception
            m_intErrCode = -4
            If (m_ExObj Is Nothing) Then m_ExObj = exi
        End Try
    End Sub

    Public Function GetINIKeyValue(ByVal strSectName As String, _
    ByVal strKeyName As String) As String
        Dim strTBKeyValue As String = ""
        Dim strFindKey As String = ""

        Try
            strTBKeyValue = ""
            strFindKey = ""
            strSectName = strSectName.Trim()
            strKeyName = strKeyName.Trim()
            ' Builds the key in the same form used when storing it. For example, section "Main"
            ' and key " path " give "MAIN|PATH".
            strFindKey = UCase(Trim(strSectName)) & cstrKeySplitter & _
                UCase(Trim(strKeyName))

            strTBKeyValue = GetHashTBKeyValue(strFindKey, m_htbSectKey)
        Catch exi As Exception
            strTBKeyValue = ""
            m_intErrCode = -99
            If (m_ExObj Is Nothing) Then m_ExObj = exi
        End Try

        Return (strTBKeyValue)
    End Function

    Private Function GetHashTBKeyValue(ByVal strFindKey As String, ByVal htbObj As Hashtable) As String
        Dim strTBKeyValue As String = ""

        Try
            ' A missing key returns "" without setting an error code, so callers cannot tell it
            ' apart from a key with an empty value.
            If (htbObj.Contains(strFindKey)) Then
                strTBKeyValue = CStr(htbObj.Item(strFindKey))
            End If
        Catch exi As Exception
            m_intErrCode = -5
            strTBKeyValue = ""
            If (m_ExObj Is Nothing) Then m_ExObj = exi
        End Try


        Return (strTBKeyValue)
    End Function
End Class
