' Builds a list of control-break fields for a report from the ORDER BY clause of its main SQL
' statement. DetermineWhetherNeedControlBreak follows the key path report key,
' database_connection, mainsql, sql_statement through the XML list to get the SQL text.
' CheckWhetherNeedControlBreak cuts out the text after "order by", BuildupControlBreakList splits
' it on commas, and AddControlBreakList stores each field as a node keyed "mainsql.<field>" with
' its own attribute table. The XML list and report key must be set, through a constructor or the
' write-only properties, before DetermineWhetherNeedControlBreak runs, and the result is read from
' ControlBreakList. Each handler records an error only while m_ExObj is still empty, so the first
' error is the one kept.
Option Strict On
Option Explicit On

Imports System.Windows.Forms

Public Class BuildControlBreakList

    ''' <summary>
    ''' Forms the "&lt;procedure&gt; in &lt;class&gt;" text that ClassErrorHandle writes to the log
    ''' and the message box.
    ''' </summary>
    Private Const cstrClassName As String = "BuildControlBreakList"
    ''' <summary>
    ''' Used twice: as a segment of the XML search path and as the prefix of every control-break
    ''' key.
    ''' </summary>
    Private Const cstrMainSQLSect As String = "mainsql"

    Private m_blnShowErrOnScreen As Boolean
    Private m_ErrLogFile As String
    Private m_ExObj As Exception

    ''' <summary>
    ''' Searched by key path to find the SQL; the caller's list is stored as given.
    ''' </summary>
    Private m_XMLList As SolvoRio.CList

    ''' <summary>
    ''' First segment of the search path, so it must name a top-level key in the XML list.
    ''' </summary>
    Private m_CurrRptKey As String

    ''' <summary>
    ''' Created on the first added field, so it stays Nothing when the SQL has no usable ORDER BY.
    ''' </summary>
    Private m_ControlBreak As SolvoRio.CList


    ''' <summary>
    ''' Stores the exception, writes it to the log file when a path is set and shows it when screen
    ''' display is on. Any failure inside is swallowed so that error handling never throws back into
    ''' the caller.
    ''' </summary>
    Private Sub ClassErrorHandle(ByVal ex As Exception, ByVal strProcName As String)

        Dim ErrorLog As ErrorLogFile.ErrorLogFile = Nothing
        Dim strErrorModule As String = strProcName.Trim & " in " & cstrClassName
        Dim strMsg As String = ""

        Try
            m_ExObj = ex
            ' An empty log path turns file logging off.
            If m_ErrLogFile <> "" Then
                ErrorLog = New ErrorLogFile.ErrorLogFile(m_ErrLogFile)
                With (ErrorLog)
                    .ErrModuleName = strErrorModule
                    .ExceptionObject = ex
                    .WriteToErrorLog()
                End With
            End If

            If m_blnShowErrOnScreen Then
                strMsg = strErrorModule & ControlChars.NewLine & ex.Message
                MessageBox.Show(strMsg, "Critical Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch
            ' Intentionally eat up the exception.
        Finally
            ErrorLog = Nothing
        End Try

    End Sub

    Private Sub InitialPropertyValue()
        m_blnShowErrOnScreen = False
        m_ErrLogFile = ""
        m_ExObj = Nothing
        m_XMLList = Nothing
        m_CurrRptKey = ""
        m_ControlBreak = Nothing
    End Sub

    ''' <summary>
    ''' Builds a one-step search list holding the key and looks for an exact key match in
    ''' m_ControlBreak. Returns the node, or Nothing when there is no match or the search reports
    ''' its own error.
    ''' </summary>
    Private Function CheckControlBreakWhetherExist(ByVal strKey As String) As SolvoRio.CListNode

        Dim csl As New SolvoRio.CSearchList
        Dim csn As SolvoRio.CSearchNode = Nothing
        Dim cln As SolvoRio.CListNode = Nothing
        Dim strProcName As String = ""
        Dim intIdx As Integer = 0

        CheckControlBreakWhetherExist = Nothing

        Try

            With (csl)
                csn = .InsertAtBack(strKey, SolvoRio.CListEnum.SearchByWhichItem.KeySearch, SolvoRio.CListEnum.SearchResultOption.Equal)
                If .ErrorException Is Nothing Then
                    CheckControlBreakWhetherExist = m_ControlBreak.SearchNodeBySearchedList(csl)

                    If Not (m_ControlBreak.ErrorException Is Nothing) Then
                        CheckControlBreakWhetherExist = Nothing
                    End If
                End If
            End With

        Catch ex As Exception
            If m_ExObj Is Nothing Then
                ' If neither list flagged an error, the exception is unexpected and goes through
                ' ClassErrorHandle; otherwise the list's own exception is kept without logging.
                If csl.ErrorException Is Nothing And m_ControlBreak.ErrorException Is Nothing Then
                    Me.ClassErrorHandle(ex, "CheckControlBreakWhetherExist")
                Else
                    ' It is error from search list
                    If Not (csl.ErrorException Is Nothing) Then
                        m_ExObj = csl.ErrorException
                    ElseIf Not (m_ControlBreak.ErrorException Is Nothing) Then
                        m_ExObj = m_ControlBreak.ErrorException
                    End If
                End If
            End If
        Finally
            ' The search list is disposed whether the search succeeded or failed.
            If Not csl Is Nothing Then
                csl.Dispose()
            End If
            csl = Nothing
            csn = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Reuses the node when the key already exists, so a field repeated in ORDER BY gives one node.
    ''' For example, "a, b, a" leaves two nodes, mainsql.a and mainsql.b.
    ''' </summary>
    Private Sub AddControlBreakList(ByVal strField As String, Optional ByVal strBreak As String = "y")

        Dim cln As SolvoRio.CListNode = Nothing
        Dim strFieldKey As String = ""

        Try

            strFieldKey = cstrMainSQLSect & "." & strField.Trim
            If m_ControlBreak Is Nothing Then
                m_ControlBreak = New SolvoRio.CList()
            End If

            cln = CheckControlBreakWhetherExist(strFieldKey)
            If cln Is Nothing Then
                ' New nodes start empty and get their key, value and attributes filled in below.
                cln = m_ControlBreak.InsertAtFront(Nothing, Nothing, Nothing)
            End If

            With cln

                .KeyValue = strFieldKey
                .DataValue = ""
                ' A fresh Hashtable replaces any earlier attributes, so each Add branch below is
                ' the one taken and a re-added field goes back to the defaults.
                .AttributeValue = New Hashtable
                'all the attributes for control break
                If Not .AttributeValue.ContainsKey("pagebreak") Then .AttributeValue.Add("pagebreak", "y") Else .AttributeValue.Item("pagebreak") = "y"
                If Not .AttributeValue.ContainsKey("firstprint") Then .AttributeValue.Add("firstprint", "y") Else .AttributeValue.Item("firstprint") = "y"
                If Not .AttributeValue.ContainsKey("preprinted") Then .AttributeValue.Add("preprinted", "n") Else .AttributeValue.Item("preprinted") = "n"
                If Not .AttributeValue.ContainsKey("addcount") Then .AttributeValue.Add("addcount", "n") Else .AttributeValue.Item("addcount") = "n"
                ' Only isbreak comes from the caller; the default is "y".
                If Not .AttributeValue.ContainsKey("isbreak") Then .AttributeValue.Add("isbreak", strBreak) Else .AttributeValue.Item("isbreak") = strBreak
                If Not .AttributeValue.ContainsKey("needshow") Then .AttributeValue.Add("needshow", "n") Else .AttributeValue.Item("needshow") = "n"

                .FirstChildNode = Nothing  'we do not need this one.
            End With

        Catch ex As Exception
            If m_ExObj Is Nothing Then
                Me.ClassErrorHandle(ex, "AddControlBreakList")
            End If
        End Try

    End Sub

    Private Sub BuildupControlBreakList(ByVal strVal As String)

        Dim intIdx As Integer = -1
        Dim strField As String = ""

        Try

            ' Recursive. The text before the first comma is one field, and the rest is parsed
            ' again. Example: "a desc, b desc" adds "a", then "b desc" adds "b".
            intIdx = strVal.IndexOf(",")
            ' A comma at position 0 does not count here, so ",a" falls through and is added whole
            ' as the field ",a".
            If intIdx > 0 Then
                strField = strVal.Substring(0, intIdx).Trim
                ' As for the last item below, a trailing "asc" or "desc" is dropped.
                If strField.IndexOf(" ") > 0 Then strField = strField.Substring(0, strField.IndexOf(" "))
                AddControlBreakList(strField)
                ' When the comma is the last character, nothing is left and the recursion stops.
                If intIdx + 1 <= (strVal.Length - 1) Then
                    strVal = strVal.Substring(intIdx + 1).Trim
                Else
                    strVal = ""
                End If

                If strVal <> "" Then
                    BuildupControlBreakList(strVal)
                End If
            Else
                ' Last item. If it starts with a space, IndexOf returns 0, which matches neither
                ' branch, so nothing is added. "order by  a" with two spaces adds no field.
                intIdx = strVal.IndexOf(" ")
                If intIdx > 0 Then
                    strField = strVal.Substring(0, intIdx)
                    AddControlBreakList(strField)
                ElseIf intIdx < 0 AndAlso strVal.Trim <> "" Then
                    AddControlBreakList(strVal.Trim)
                End If
            End If

        Catch ex As Exception
            If m_ExObj Is Nothing Then
                Me.ClassErrorHandle(ex, "BuildupControlBreakList")
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Lowercases the whole statement, so every stored key is lowercase. Parsing starts one
    ''' character after the first "order by" to skip one space. For "SELECT * FROM t ORDER BY Name,
    ''' Id DESC", "name, id desc" gives the keys mainsql.name and mainsql.id. Any text after the
    ''' field list is passed on as part of the last item.
    ''' </summary>
    Private Sub CheckWhetherNeedControlBreak(ByVal strSQL As String)

        Dim strLowerSQL As String = ""
        Dim strOrderByFields As String = ""
        Dim intStartIdx As Integer = -1
        Dim intCharCnt As Integer = -1

        Try

            ''    here we parse whether there is "order by" phrase in SQL.

            If Not (strSQL Is Nothing) Then
                strLowerSQL = strSQL.Trim.ToLower

                ' A statement without "order by", or a Nothing statement, leaves the list
                ' untouched.
                If strLowerSQL.IndexOf("order by") >= 0 Then
                    intStartIdx = strLowerSQL.IndexOf("order by") + "order by".Length + 1
                    intCharCnt = strLowerSQL.Length - intStartIdx
                    strOrderByFields = strLowerSQL.Substring(intStartIdx, intCharCnt)

                    BuildupControlBreakList(strOrderByFields)
                End If
            End If

        Catch ex As Exception
            If m_ExObj Is Nothing Then
                Me.ClassErrorHandle(ex, "CheckWhetherNeedControlBreak")
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Each path segment is added only if the previous insert reported no error. The SQL is parsed
    ''' only when the full path is found.
    ''' </summary>
    Public Sub DetermineWhetherNeedControlBreak()
        '''this procedure will and only will be called after __XML.ini has been prepared.
        Dim csl As New SolvoRio.CSearchList
        Dim csn As SolvoRio.CSearchNode = Nothing
        Dim cln As SolvoRio.CListNode = Nothing
        Dim strProcName As String = "", strSQL As String = ""
        Dim intIdx As Integer = 0

        Try

            With (csl)
                ''     the following section will get /report/database_connection section in __xml.ini
                csn = .InsertAtBack(m_CurrRptKey, SolvoRio.CListEnum.SearchByWhichItem.KeySearch, SolvoRio.CListEnum.SearchResultOption.Equal)
                If .ErrorException Is Nothing Then
                    csn = .InsertAtBack("database_connection", SolvoRio.CListEnum.SearchByWhichItem.KeySearch, SolvoRio.CListEnum.SearchResultOption.Equal)
                End If
                If .ErrorException Is Nothing Then
                    csn = .InsertAtBack(cstrMainSQLSect, SolvoRio.CListEnum.SearchByWhichItem.KeySearch, SolvoRio.CListEnum.SearchResultOption.Equal)
                End If
                If .ErrorException Is Nothing Then
                    csn = .InsertAtBack("sql_statement", SolvoRio.CListEnum.SearchByWhichItem.KeySearch, SolvoRio.CListEnum.SearchResultOption.Equal)
                End If
                If .ErrorException Is Nothing Then
                    cln = m_XMLList.SearchNodeBySearchedList(csl)
                    If m_XMLList.ErrorException Is Nothing Then
                        If Not (cln Is Nothing) Then
                            ' The node's DataValue holds the statement text.
                            strSQL = CStr(cln.DataValue)

                            CheckWhetherNeedControlBreak(strSQL)
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            If m_ExObj Is Nothing Then
                ' Same split as in CheckControlBreakWhetherExist: unexpected exceptions are
                ' logged, while errors flagged by a search list are just stored.
                If csl.ErrorException Is Nothing And m_XMLList.ErrorException Is Nothing Then
                    Me.ClassErrorHandle(ex, "DetermineWhetherNeedControlBreak")
                Else
                    ' It is error from search list
                    If Not (csl.ErrorException Is Nothing) Then
                        m_ExObj = csl.ErrorException
                    ElseIf Not (m_XMLList.ErrorException Is Nothing) Then
                        m_ExObj = m_XMLList.ErrorException
                    End If
                End If
            End If
        Finally
            If Not csl Is Nothing Then
                csl.Dispose()
            End If
            csl = Nothing
            csn = Nothing
        End Try

    End Sub

#Region " Constructor "

    ''' <summary>
    ''' Every other constructor runs this first, so each field starts from its empty default.
    ''' </summary>
    Public Sub New()
        Me.InitialPropertyValue()
    End Sub

    Public Sub New(ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String)
        Me.New()
        m_blnShowErrOnScreen = ShowErrorOnScreen
        ' The log path is trimmed, so a path of only spaces counts as empty and turns logging off.
        m_ErrLogFile = ErrorLogFile.Trim
    End Sub

    Public Sub New(ByVal XMLLinkedList As SolvoRio.CList, ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String)
        Me.New()

        Try
            '''This is the major constructor
            m_blnShowErrOnScreen = ShowErrorOnScreen
            m_ErrLogFile = ErrorLogFile.Trim

            If Not XMLLinkedList Is Nothing Then
                ' The caller's list is kept as is and searched later by
                ' DetermineWhetherNeedControlBreak.
                m_XMLList = XMLLinkedList

            Else
                If Not (m_XMLList Is Nothing) Then
                    m_XMLList.HeaderNode = Nothing
                End If
            End If

        Catch ex As Exception
            If m_ExObj Is Nothing Then
                Me.ClassErrorHandle(ex, "New - XMLLinkedList")
            End If
        End Try

    End Sub

    Public Sub New(ByVal XMLLinkedList As SolvoRio.CList, ByVal ReportKey As String, ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String)
        Me.New()

        Try
            '''This is the major constructor
            m_blnShowErrOnScreen = ShowErrorOnScreen
            m_ErrLogFile = ErrorLogFile.Trim

            If Not XMLLinkedList Is Nothing Then
                m_XMLList = XMLLinkedList

            Else
                If Not (m_XMLList Is Nothing) Then
                    m_XMLList.HeaderNode = Nothing
                End If
            End If

            ' Unlike the CurrentReportKey setter, this keeps the key untrimmed.
            If Not (ReportKey Is Nothing) Then
                m_CurrRptKey = ReportKey
            End If

        Catch ex As Exception
            If m_ExObj Is Nothing Then
                Me.ClassErrorHandle(ex, "New - XMLLinkedList")
            End If
        End Try

    End Sub


#End Region

#Region " Properties "

    Public ReadOnly Property ErrorException() As Exception
        Get
            ' Holds the first recorded error; callers check it after
            ' DetermineWhetherNeedControlBreak because the methods do not throw.
            Return m_ExObj
        End Get
    End Property

    Public ReadOnly Property ControlBreakList() As SolvoRio.CList
        Get
            ' Nothing until at least one field has been added.
            Return m_ControlBreak
        End Get
    End Property

    Public WriteOnly Property ShowErrorOnScreen() As Boolean
        Set(ByVal Value As Boolean)
            m_blnShowErrOnScreen = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigning Nothing keeps the current list but sets its HeaderNode to Nothing, instead of
    ''' dropping the reference.
    ''' </summary>
    Public WriteOnly Property XMLLinkedList() As SolvoRio.CList
        Set(ByVal Value As SolvoRio.CList)
            If Not Value Is Nothing Then
                m_XMLList = Value
            Else
                If Not (m_XMLList Is Nothing) Then
                    m_XMLList.HeaderNode = Nothing
                End If
            End If
        End Set
    End Property

    Public WriteOnly Property ErrorLogFile() As String
        Set(ByVal value As String)
            m_ErrLogFile = value.Trim
        End Set
    End Property

    ''' <summary>
    ''' Nothing is stored as an empty string, which then matches no top-level key in the search.
    ''' </summary>
    Public WriteOnly Property CurrentReportKey() As String
        Set(ByVal value As String)
            If Not (value Is Nothing) Then
                m_CurrRptKey = value.Trim
            Else
                m_CurrRptKey = ""
            End If
        End Set
    End Property

#End Region

End Class
