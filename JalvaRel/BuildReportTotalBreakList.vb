' Adds total placeholder nodes to each control-break group of one report in an XML tree held as a
' SolvoRio CList, then merges in the matching detail cell's attributes and child elements.
' SetupTotalBreakList looks up the report's report_control_break section by a key path and walks
' its groups in sibling order. For each group it first appends a total_value_figure node and one
' node per key of the control break list, all holding "0", and then copies in what the same-keyed
' node under report_detail holds. The XML list and report key must be set first, through a
' constructor or the properties, and the break list is optional. Errors are kept first-wins in one
' shared field that every step checks before logging.
Option Strict On
Option Explicit On

Imports System
Imports ErrorLogFile

Imports SolvoRio
Imports SolvoRio.CListEnum


Public Class BuildReportTotalBreakList

#Region "1.Declaration & Dimensioning of Constants and Variables"
    '///]==========================[Purpose of Class]==============================[
    '///this class supply function to setup the totalbreaklist.
    '///]========================================================================[

    Private Const cstrClassName As String = "BuildReportTotalBreakList"

    '///control break section of the xml format
    Private Const cstrControlBreakSection As String = "report_control_break"
    Private Const cstrReportDetailSection As String = "report_detail"
    ''' <summary>
    ''' Key of the first node that AddTotalListNode appends to every group, ahead of the control
    ''' break keys.
    ''' </summary>
    Private Const cstrTotalElementName As String = "total_value_figure"

    '///Media Low Properties
    Private m_blnShowErrOnScreen As Boolean
    Private m_ErrLogFile As String
    ''' <summary>
    ''' First exception recorded by any step; steps call ClassErrorHandle only while this is still
    ''' Nothing, and only the constructors clear it, through InitialPropertyValue.
    ''' </summary>
    Private m_ExObj As System.Exception
    '///for retriving xmlvalue
    Private m_XMLList As SolvoRio.CList
    ''' <summary>
    ''' First key of every search path into m_XMLList.
    ''' </summary>
    Private m_CurrRptKey As String
    ''' <summary>
    ''' Each node's trimmed KeyValue becomes the key of one extra total node per group; when this is
    ''' Nothing, groups get only the total_value_figure node.
    ''' </summary>
    Private m_TotalBreakList As SolvoRio.CList

#End Region
#Region "2.Class Event Handling"

#End Region
#Region "3.Class Property Procedures "

#End Region
#Region "4.Class Private Functions / Subroutines"
    Private Sub InitialPropertyValue()
        '///set default value to the property
        '///Media Low
        m_blnShowErrOnScreen = False
        m_ErrLogFile = ""
        m_ExObj = Nothing
        '///for retriving xmlvalue
        m_XMLList = Nothing
        m_CurrRptKey = ""
        m_TotalBreakList = Nothing
    End Sub
    ''' <summary>
    ''' Stores ex as the current error, writes it to the log file when one is set, and shows it in a
    ''' message box when on-screen display is on; any failure while reporting is swallowed, so this
    ''' never throws.
    ''' </summary>
    Private Sub ClassErrorHandle(ByVal ex As System.Exception, ByVal strProcName As String)
        Dim objErrLogFile As ErrorLogFile.ErrorLogFile = Nothing
        Dim strErrSource As String
        Dim strDisplayMsg As String = ""
        strErrSource = strProcName.Trim & " in " & cstrClassName
        Try
            m_ExObj = ex
            If m_ErrLogFile <> "" Then
                objErrLogFile = New ErrorLogFile.ErrorLogFile(m_ErrLogFile)
                With objErrLogFile
                    .ErrModuleName = strErrSource
                    .ExceptionObject = ex
                    .WriteToErrorLog()
                End With
            End If
            If m_blnShowErrOnScreen Then
                strDisplayMsg = strErrSource & vbNewLine & ex.Message
                System.Windows.Forms.MessageBox.Show(strDisplayMsg, "Critical Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End If

        Catch ex2 As System.Exception
            '///Do not do anything
        Finally
            '///do final checking of local reference

            objErrLogFile = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Reaches the group's child chain through a temporary CList whose HeaderNode points at it, so
    ''' InsertAtBack appends after the existing children. Example: children [A] and break keys ["
    ''' Region ", "Dept"] give [A, total_value_figure, Region, Dept], each new node holding "0".
    ''' </summary>
    Private Sub AddTotalListNode(ByRef refNode As CListNode)
        '///Purpose: Add a TOtalBreak Node in the specified Node

        Dim TotBreakCollection As CList
        Dim objBreakNode As CListNode
        Dim strKey As String = "" 'DF 210 13 FEB 2005 ADD A VARIABLE
        TotBreakCollection = New CList
        Try
            With TotBreakCollection
                '///get the top level total break section
                strKey = cstrTotalElementName 'DF 210 13 FEB 2005
                .HeaderNode = refNode
                ''DF 210 13 FEB 2005
                .InsertAtBack("0", strKey, Nothing)
                ' A group without children gets its first child here, so the new head goes back
                ' to the caller's FirstChildNode.
                refNode = .HeaderNode


                ' Only a failure is recorded, so a later group's success does not reset an
                ' earlier group's error.
                If m_ExObj Is Nothing Then m_ExObj = .ErrorException
                If .ErrorException Is Nothing Then
                    If Not m_TotalBreakList Is Nothing Then
                        '/// Loop through all the total break list and add in the total node
                        objBreakNode = m_TotalBreakList.HeaderNode
                        Do Until objBreakNode Is Nothing
                            strKey = CStr(objBreakNode.KeyValue).Trim


                            .InsertAtBack("0", strKey, Nothing)

                            If m_ExObj Is Nothing Then m_ExObj = .ErrorException
                            ' Stops at the first failed insert and leaves the nodes added so far
                            ' in place.
                            If Not .ErrorException Is Nothing Then Exit Do
                            objBreakNode = objBreakNode.NextNode
                        Loop
                    End If
                End If

            End With

        Catch ex As System.Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "AddTotalListNode")
        Finally
            Try

                ' Only the temporary list is released; the nodes it pointed at stay linked under
                ' the caller's group.
                If Not TotBreakCollection Is Nothing Then
                    TotBreakCollection.HeaderNode = Nothing
                    TotBreakCollection = Nothing
                End If
            Catch ex As System.Exception
                '///Dummy handler
            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Merges the detail cell's children into the total cell's children by key. A detail child
    ''' whose key is already present is skipped; otherwise a node with its data, key and attributes
    ''' is appended, and its FirstChildNode is pointed at the detail child's own first child.
    ''' Example: total children [total_value_figure, Dept] and detail children [Dept, Amount] leave
    ''' Dept as it was and append Amount.
    ''' </summary>
    Private Sub SetupTotalCellSubElement(ByVal clDetailCell As CListNode, ByRef clTotCell As CListNode)
        '///Purpose: Copy and build the total cell sub element

        Dim clDetailChild As CListNode = Nothing
        Dim TempCollection As CList
        Dim objFindNode As CSearchNode
        Dim objChildNode As CListNode
        Dim objSearchList As CSearchList
        '///scan through the detail cell sub element
        TempCollection = New CList
        objFindNode = Nothing
        objChildNode = Nothing
        objSearchList = New CSearchList
        Try
            '///scan the detail cell sub element
            TempCollection.HeaderNode = clTotCell.FirstChildNode
            clDetailChild = clDetailCell.FirstChildNode
            Do Until clDetailChild Is Nothing
                ' One-term search path that matches on key equality against the current detail
                ' child's key.
                objFindNode = objSearchList.InsertAtBack(clDetailChild.KeyValue, CListEnum.SearchByWhichItem.KeySearch, CListEnum.SearchResultOption.Equal)
                ' Only the first failure is kept, so a success here does not reset it.
                If m_ExObj Is Nothing Then m_ExObj = objSearchList.ErrorException
                If objSearchList.ErrorException Is Nothing Then
                    objChildNode = TempCollection.SearchNodeBySearchedList(objSearchList)
                    If m_ExObj Is Nothing Then m_ExObj = TempCollection.ErrorException
                    If TempCollection.ErrorException Is Nothing Then
                        If objChildNode Is Nothing Then
                            objChildNode = TempCollection.InsertAtBack(clDetailChild.DataValue, clDetailChild.KeyValue, clDetailChild.AttributeValue)
                            If m_ExObj Is Nothing Then m_ExObj = TempCollection.ErrorException
                            If Not TempCollection.ErrorException Is Nothing Then Throw TempCollection.ErrorException
                            objChildNode.FirstChildNode = clDetailChild.FirstChildNode
                        End If
                    Else
                        Throw TempCollection.ErrorException
                    End If
                End If
                objSearchList.Dispose()
                clDetailChild = clDetailChild.NextNode
            Loop

        Catch ex As System.Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "SetupTotalCellSubElement")
        Finally
            Try
                If Not objSearchList Is Nothing Then objSearchList.Dispose() : objSearchList = Nothing
                If Not TempCollection Is Nothing Then TempCollection.HeaderNode = Nothing : TempCollection = Nothing
            Catch ex As System.Exception
                '///Dummy handler
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Copies each attribute of the detail cell into the total cell without overwriting: keys the
    ''' total cell already has keep their value, and a Hashtable is created when the total cell has
    ''' none. Example: detail {width:10, align:right} into total {width:5} gives {width:5,
    ''' align:right}. A detail cell without attributes leaves the total cell unchanged.
    ''' </summary>
    Private Sub SetupTotalCellAttribute(ByVal clDetailCell As CListNode, ByRef clTotCell As CListNode)
        '///Purpose: Copy & Setup the total cell attribute
        Dim objAttrEnum As System.Collections.IDictionaryEnumerator
        Try
            '///setup attribute information
            If Not clDetailCell.AttributeValue Is Nothing Then
                objAttrEnum = clDetailCell.AttributeValue.GetEnumerator()
                Do _
                Until Not objAttrEnum.MoveNext()
                    With clTotCell
                        If Not .AttributeValue Is Nothing Then
                            If Not .AttributeValue.ContainsKey(objAttrEnum.Key) Then
                                .AttributeValue.Add(objAttrEnum.Key, objAttrEnum.Value)
                            End If
                        Else
                            .AttributeValue = New System.Collections.Hashtable
                            .AttributeValue.Add(objAttrEnum.Key, objAttrEnum.Value)
                        End If
                    End With
                Loop

            End If

        Catch ex As System.Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "SetupTotalCellAttribute")

        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Looks up the detail cell that shares the group's key through the path report key,
    ''' report_detail, group key, then copies that cell's attributes and children into the group
    ''' node. Each InsertAtBack runs only when the one before left no error, so a failed step
    ''' records the list's error and skips the search.
    ''' </summary>
    Private Sub RetrieveDetailCellInfoIntoTotalCell(ByRef cNode As CListNode)
        '///enhancement 121
        Dim FromList As CList = Nothing
        Dim SearchList As CSearchList
        Dim objSearchNode As CSearchNode
        Dim varFromList As CListNode = Nothing
        Dim strKey As String
        strKey = ""
        objSearchNode = Nothing
        varFromList = Nothing
        SearchList = New CSearchList
        Try
            With SearchList
                strKey = CStr(cNode.KeyValue)
                objSearchNode = .InsertAtBack(m_CurrRptKey, CListEnum.SearchByWhichItem.KeySearch, CListEnum.SearchResultOption.Equal)
                If .ErrorException Is Nothing Then
                    objSearchNode = .InsertAtBack(cstrReportDetailSection, CListEnum.SearchByWhichItem.KeySearch, CListEnum.SearchResultOption.Equal)
                Else
                    m_ExObj = .ErrorException
                End If

                If .ErrorException Is Nothing Then
                    objSearchNode = .InsertAtBack(strKey, CListEnum.SearchByWhichItem.KeySearch, CListEnum.SearchResultOption.Equal)
                Else
                    m_ExObj = .ErrorException
                End If

                If .ErrorException Is Nothing Then

                    varFromList = m_XMLList.SearchNodeBySearchedList(SearchList)
                    Call SetupTotalCellAttribute(varFromList, cNode)


                    Call SetupTotalCellSubElement(varFromList, cNode)

                Else
                    m_ExObj = .ErrorException
                End If
            End With

        Catch ex As System.Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "RetriveDetailCellInfoIntoTotalCell")
        Finally
            Try
                If Not FromList Is Nothing Then FromList.HeaderNode = Nothing
                If Not SearchList Is Nothing Then SearchList.Dispose() : SearchList = Nothing
            Catch ex As System.Exception
                '///dummy handler
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Totals are appended before detail children are merged, so a detail child whose key equals
    ''' total_value_figure or a control break key is found by SetupTotalCellSubElement and is not
    ''' copied.
    ''' </summary>
    Private Sub GatherNodeInformation(ByRef cNode As CListNode)
        '///Purpose: Gather necessary information between detail cell & total cell
        Try
            With Me
                ' Passing the FirstChildNode property ByRef makes VB write the value back after
                ' the call, which is how a group that had no children receives its new first node.
                .AddTotalListNode(cNode.FirstChildNode)
                .RetrieveDetailCellInfoIntoTotalCell(cNode)
            End With
        Catch ex As System.Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "GatherNodeInformation")
        End Try
    End Sub


    ''' <summary>
    ''' Treats refNode and each of its following siblings as one control-break group;
    ''' GatherNodeInformation catches its own errors, so a failure in one group is recorded and the
    ''' walk still moves on to the next.
    ''' </summary>
    Private Sub BuildUpTotalBreakList(ByRef refNode As CListNode)
        '///Purpose: Build Up the TotalBreakList
        Dim cNode As CListNode = Nothing
        Try
            cNode = refNode
            Do Until cNode Is Nothing
                Call GatherNodeInformation(cNode)
                cNode = cNode.NextNode
            Loop


        Catch ex As System.Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "BuildUpTotalBreakList")
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Searches m_XMLList with the path report key, report_control_break and hands that node's
    ''' first child to BuildUpTotalBreakList; if the search returns Nothing or a node without
    ''' children, no group is touched.
    ''' </summary>
    Private Sub FindReportControlBreakSection()
        '///Purpose: Find out the Report Control Break Section

        Dim SearchList As New CSearchList
        Dim objSearchNode As CSearchNode = Nothing
        Dim objCtrlBreakNode As CListNode = Nothing
        Try
            With SearchList
                objSearchNode = .InsertAtBack(m_CurrRptKey, CListEnum.SearchByWhichItem.KeySearch, CListEnum.SearchResultOption.Equal)
                If .ErrorException Is Nothing Then
                    objSearchNode = .InsertAtBack(cstrControlBreakSection, CListEnum.SearchByWhichItem.KeySearch, CListEnum.SearchResultOption.Equal)

                End If

                If .ErrorException Is Nothing Then
                    objCtrlBreakNode = m_XMLList.SearchNodeBySearchedList(SearchList)
                    If m_XMLList.ErrorException Is Nothing Then
                        If Not objCtrlBreakNode Is Nothing AndAlso Not objCtrlBreakNode.FirstChildNode Is Nothing Then
                            Call BuildUpTotalBreakList(objCtrlBreakNode.FirstChildNode)
                        End If
                    End If
                End If

            End With
        Catch ex As System.Exception
            ' An error already held by the search list or the XML list is stored as it is, without
            ' logging; only an exception with neither set goes through ClassErrorHandle.
            If m_ExObj Is Nothing Then
                If SearchList.ErrorException Is Nothing And m_XMLList.ErrorException Is Nothing Then
                    ClassErrorHandle(ex, "FindReportControlBeakSection")
                ElseIf Not SearchList.ErrorException Is Nothing Then
                    m_ExObj = SearchList.ErrorException
                ElseIf Not m_XMLList.ErrorException Is Nothing Then
                    m_ExObj = m_XMLList.ErrorException
                End If
            End If
        Finally
            If Not SearchList Is Nothing Then SearchList.Dispose()
            SearchList = Nothing : objSearchNode = Nothing
        End Try
    End Sub
    '///setup the total break list
#End Region
#Region "5.Class Public Functions / Subroutines"
    ''' <summary>
    ''' Returns the first exception recorded since construction.
    ''' </summary>
    Public ReadOnly Property ErrorException() As System.Exception
        Get
            ErrorException = m_ExObj
        End Get

    End Property

    Public WriteOnly Property ShowErrorOnScreen() As Boolean
        '///Purpose: It indicates whether to show error msg on screen or not

        Set(ByVal Value As Boolean)
            m_blnShowErrOnScreen = Value
        End Set
    End Property
    ''' <summary>
    ''' Passing Nothing does not drop the stored list. It sets that list's HeaderNode to Nothing,
    ''' which also empties the list object the caller gave earlier, and groups then get only the
    ''' total_value_figure node.
    ''' </summary>
    Public WriteOnly Property ControlBreakList() As CList
        '///enhancement 121
        '///Purpose: to retrieve asset lowest detail cell in the broken list
        Set(ByVal Value As CList)
            Try
                If Not Value Is Nothing Then
                    m_TotalBreakList = Value

                Else
                    If Not m_TotalBreakList Is Nothing Then
                        m_TotalBreakList.HeaderNode = Nothing
                    End If


                End If

            Catch ex As System.Exception
                If m_ExObj Is Nothing Then ClassErrorHandle(ex, "Property - ControlBreakList")
            End Try
        End Set
    End Property
    '///enhancement 121
    Public Property XMLLinkedList() As SolvoRio.CList
        Get
            XMLLinkedList = m_XMLList

        End Get
        Set(ByVal Value As SolvoRio.CList)
            ' Same rule as ControlBreakList: Nothing empties the held list's HeaderNode instead of
            ' replacing the reference, so later searches have no nodes to match.
            If Not Value Is Nothing Then
                m_XMLList = Value

            Else
                If Not m_XMLList Is Nothing Then
                    m_XMLList.HeaderNode = Nothing

                End If

            End If


        End Set

    End Property

    ''' <summary>
    ''' An empty or blank name turns off file logging, since ClassErrorHandle writes only when the
    ''' name is non-empty.
    ''' </summary>
    Public WriteOnly Property ErrorLogFile() As String
        '///Purpose: Assign Error Log File 
        Set(ByVal Value As String)
            m_ErrLogFile = Value.Trim
        End Set
    End Property
    ''' <summary>
    ''' Nothing is stored as an empty string; other values are trimmed.
    ''' </summary>
    Public WriteOnly Property CurrentReportKey() As String
        '///Purpose: setting the current operational report 

        Set(ByVal Value As String)
            'enhancement 121
            If Not Value Is Nothing Then
                m_CurrRptKey = Value.Trim
            Else
                m_CurrRptKey = ""
            End If

        End Set
    End Property

#End Region
#Region "6.Class Constructor & Destructor"
    Public Sub New()
        MyBase.New()
        '///Initialized property value
        InitialPropertyValue()
    End Sub
    ''' <summary>
    ''' ErrorLogFile must not be Nothing, because Trim is called on it.
    ''' </summary>
    Public Sub New(ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String)
        '///default constructor
        Me.New()
        m_blnShowErrOnScreen = ShowErrorOnScreen
        m_ErrLogFile = ErrorLogFile.Trim
    End Sub
    Public Sub New(ByVal XMLLinkedList As CList, ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String)
        ' Resets every field first, so only the arguments below decide the starting state.
        Me.New()
        '///default constructor
        Try
            m_blnShowErrOnScreen = ShowErrorOnScreen
            m_ErrLogFile = ErrorLogFile.Trim
            If Not XMLLinkedList Is Nothing Then
                m_XMLList = XMLLinkedList
            Else
                If Not m_XMLList Is Nothing Then
                    m_XMLList.HeaderNode = Nothing
                End If
            End If


        Catch ex As System.Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "New - XMLLinkedList")
        End Try
    End Sub


    '///enhancement 121

    Public Sub New(ByVal XMLLinkedList As CList, ByVal ReportKey As String, ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String)
        Me.New()
        '///default constructor
        Try
            m_blnShowErrOnScreen = ShowErrorOnScreen
            m_ErrLogFile = ErrorLogFile.Trim
            If Not XMLLinkedList Is Nothing Then
                m_XMLList = XMLLinkedList
            Else
                If Not m_XMLList Is Nothing Then
                    m_XMLList.HeaderNode = Nothing
                End If
            End If
            ' Stored untrimmed here, unlike through CurrentReportKey; a Nothing key leaves it as
            ' an empty string.
            If Not ReportKey Is Nothing Then
                m_CurrRptKey = ReportKey
            End If
        Catch ex As System.Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "New - XMLLinkedList")
        End Try
    End Sub
    Public Sub New(ByVal XMLLinkedList As CList, ByVal ReportKey As String, ByVal ControlBreakList As CList, ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String)
        '///enhancement 121

        Me.New()
        '///default constructor
        Try
            m_blnShowErrOnScreen = ShowErrorOnScreen
            m_ErrLogFile = ErrorLogFile.Trim
            If Not XMLLinkedList Is Nothing Then
                m_XMLList = XMLLinkedList
            Else
                If Not m_XMLList Is Nothing Then
                    m_XMLList.HeaderNode = Nothing
                End If
            End If
            If Not ReportKey Is Nothing Then
                m_CurrRptKey = ReportKey
            End If
            'enhancement 121
            If Not ControlBreakList Is Nothing Then
                ' A Nothing list leaves the break list unset, so groups get only the
                ' total_value_figure node.
                m_TotalBreakList = ControlBreakList
            End If
        Catch ex As System.Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "New - XMLLinkedList")
        End Try
    End Sub
    ''' <summary>
    ''' Set the XML list and report key before calling, and read ErrorException afterwards, since
    ''' failures are recorded and not thrown.
    ''' </summary>
    Public Sub SetupTotalBreakList()
        '///Purpose: Setup the total break list 
        Try
            FindReportControlBreakSection()
        Catch ex As System.Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "SetupTotalBreakList")
        End Try
    End Sub
#End Region

End Class
