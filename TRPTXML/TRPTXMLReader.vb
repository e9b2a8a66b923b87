Option Explicit On 
Option Strict On

Imports System
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms

Imports SolvoRio
Imports SolvoRio.CListEnum

Public Class TRPTXMLReader
    Implements IDisposable

    ''' <summary>
    ''' Used in the module name written to the log and the message box.
    ''' </summary>
    Private Const cstrClassName As String = "TRPTXMLReader"
    ''' <summary>
    ''' Compared after the attribute name is lowercased and trimmed.
    ''' </summary>
    Private Const cstrSpecialAttribute_ID As String = "id"

    Private m_strXMLFile As String 'XML File
    Private m_intErrCode As Integer
    Private m_ExceptObj As Exception
    Private m_blnShowErrOnScreen As Boolean
    Private m_strErrLogFile As String
    Private m_xmlReader As XmlTextReader
    Private m_XMLList As CList
    Private m_strXMLURL As String


    ''' <summary>
    ''' Only the reader is closed. The parsed list stays available through XMLLinkedList.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        If m_xmlReader IsNot Nothing Then
            If m_xmlReader.ReadState <> ReadState.Closed Then
                m_xmlReader.Close()
            End If
        End If

        m_xmlReader = Nothing

    End Sub

    '<summary>
    'Exception Object on Error Handle
    '</summary>
    Public ReadOnly Property ErrorException() As Exception


        Get

            Return m_ExceptObj

        End Get

    End Property

    '<summary>
    'XML Reader List which is used to store all xml tag with attribute and its data
    '</summary>
    Public ReadOnly Property XMLLinkedList() As CList


        Get

            Return m_XMLList

        End Get

    End Property

    '<summary>
    'Set the XML source file path, it will read xml from local directory
    '</summary>
    Public WriteOnly Property XMLSourceFile() As String


        Set(ByVal Value As String)

            ' A Nothing value throws at Trim and is only logged. A missing file gives code -1 and
            ' leaves the previous reader in place.
            Try

                If Value.Trim <> "" Then

                    m_strXMLFile = Value.Trim
                    If CheckXMLSourceFile(m_strXMLFile) Then

                        LoadXMLReader()

                    Else

                        m_intErrCode = -1

                    End If

                Else

                    m_intErrCode = -1
                    Throw New Exception("No any XML file is specified!")

                End If

            Catch ex As Exception

                ' An error already recorded by an inner handler is not logged a second time.
                If m_ExceptObj Is Nothing Then

                    ClassErrorHandle(ex, "Property - XMLSourceFile")

                End If

            End Try

        End Set

    End Property

    '<summary>
    'Set the XML source File Url
    '</summary>
    Public WriteOnly Property XMLSourceURL() As String

        Set(ByVal Value As String)

            ' Cleared so that a failure in this call is always logged, even after an earlier
            ' error.
            m_ExceptObj = Nothing
            Try

                If Value.Trim <> "" Then

                    m_strXMLURL = Value.Trim
                    LoadXMLURLReader()

                Else

                    m_intErrCode = -2

                End If

            Catch ex As Exception

                If m_ExceptObj Is Nothing Then

                    ClassErrorHandle(ex, "Property - XMLSourceURL")

                End If

            End Try

        End Set

    End Property

    '<summary>
    'Set whether the error will be shown on screen
    '</summary>
    Public WriteOnly Property ShowErrorOnScreen() As Boolean


        Set(ByVal Value As Boolean)

            m_blnShowErrOnScreen = Value

        End Set

    End Property

    '<summary>
    'Set Error Log file path for writing any error or exception 
    'encountered in this class
    '</summary>
    Public WriteOnly Property ErrorLogFile() As String


        Set(ByVal Value As String)

            ' A Nothing value throws here, and this setter does not catch it.
            m_strErrLogFile = Value.Trim

        End Set

    End Property

    '<summary>
    'Get the last error raised in this class
    '</summary>
    Public ReadOnly Property LastError() As Integer


        Get

            Return m_intErrCode

        End Get

    End Property

    '<summary>
    'Constructor for instantiate new object
    '</summary>
    Public Sub New()

        MyBase.New()

        'initialise property
        Call InitialPropertyValue()

    End Sub


    '<summary>
    'Constructor for instantiate new object
    '</summary>
    Public Sub New(ByVal strXMLSource As String)

        ' The source is passed to XmlTextReader, which accepts either a file path or a URL.
        Me.New()

        Try

            If strXMLSource.Trim <> "" Then

                m_strXMLURL = strXMLSource.Trim

                LoadXMLURLReader() 'load xml document

            Else

                m_intErrCode = -1
                Throw New Exception("No any XML Source is specified!")

            End If

        Catch ex As Exception

            If m_ExceptObj Is Nothing Then

                'not raise exception yet
                ClassErrorHandle(ex, "New")

            End If

        End Try

    End Sub

    '<summary>
    'Constructor for instantiate new object
    '</summary>
    Public Sub New(ByVal strXMLSource As String, ByVal blnShowError As Boolean, ByVal strErrorLog As String)

        Me.New()

        Try
            ' These are set before loading so that a load failure is already logged and shown
            ' according to them.
            m_blnShowErrOnScreen = blnShowError
            m_strErrLogFile = strErrorLog

            If strXMLSource.Trim <> "" Then

                m_strXMLURL = strXMLSource.Trim

                LoadXMLURLReader() 'load xml document

            Else

                m_intErrCode = -1
                Throw New Exception("No any XML Source is specified!")

            End If

        Catch ex As Exception

            If m_ExceptObj Is Nothing Then

                'not raise exception yet
                ClassErrorHandle(ex, "New")

            End If

        End Try

    End Sub

    '<summary>
    'Initialise a list object which store all the report tag into linked list
    'and its data, the searching of xml tag will not case-sensitive
    '</summary>
    Public Function GetXMLContent() As CList

        Dim ChildXMLList As CList 'used to store the current list to be searched which starts for next searching
        Dim SearchList As CSearchList
        Dim CurNode As CListNode 'used to hold the object of the current inserted node
        Dim ParentNode As CListNode 'used to hold the object of the parent node
        Dim LevelNode As CListNode 'used to walk the nodes of one level in searching
        Dim SearchNode As CSearchNode 'used to walk the search list
        Dim xmlAttributes As Hashtable 'to store the attribute
        Dim elementCount As Integer 'used to count the number of element level
        Dim prevElementCount As Integer 'used to copy the last element count
        Dim strKey As String
        Dim strNodeKey As String 'element name with its id value
        Dim strElementSearchKey As String
        Dim ReservedXMLChk As TRPTReservedXMLElement 'object used to check whether element is report tag

        ReservedXMLChk = New TRPTReservedXMLElement

        elementCount = 0
        prevElementCount = 0
        strElementSearchKey = ""
        SearchList = Nothing
        CurNode = Nothing
        ParentNode = Nothing
        ChildXMLList = Nothing
        xmlAttributes = Nothing

        m_ExceptObj = Nothing

        Try

            'reset all previous information
            ClearXMLLinkedListContent()

            'declare new linked list variable
            m_XMLList = New CList
            ' If no source was ever loaded, m_xmlReader is Nothing and the next statement throws.
            ' That ends in code -3.
            SearchList = New CSearchList

            ChildXMLList = New CList

            'handle all whitespace
            m_xmlReader.WhitespaceHandling = WhitespaceHandling.All

            'start parsing xml
            SyncLock Me

                ' The reader is read to its end and never rewound. A second call returns an empty
                ' list unless a source property or LoadXMLReader(True, ...) has loaded a new
                ' reader first.
                Do While m_xmlReader.Read 'read the whole xml

                    With m_xmlReader

                        'process reading
                        Select Case .NodeType

                            ' With WhitespaceHandling.All, whitespace-only runs arrive as
                            ' Whitespace or SignificantWhitespace nodes. This Select ignores them,
                            ' so they never overwrite DataValue. prevElementCount is still updated
                            ' after them.
                            Case XmlNodeType.Element
                                'if element is begin

                                'reset node
                                CurNode = Nothing
                                ' ChildXMLList owns no nodes. Its HeaderNode is pointed at the
                                ' parent's child chain only while one child is inserted, and it is
                                ' cleared before each new element.
                                ChildXMLList.HeaderNode = Nothing
                                ParentNode = Nothing

                                If xmlAttributes IsNot Nothing Then

                                    'release xml attribute object
                                    xmlAttributes = Nothing

                                End If

                                'read the element name
                                strKey = .Name.ToLower.Trim

                                'set the node key as element name
                                strNodeKey = strKey

                                ' The node key is the lowercased element name, plus the trimmed id
                                ' value when there is one: <Cell id="A1"> gives "cell(A1)".
                                ' Attribute names are lowercased before being added to the
                                ' Hashtable, so "Name" and "name" on one element throw on Add and
                                ' the whole parse fails.
                                If .HasAttributes Then 'if any attribute

                                    'create new hash table which store all occurred
                                    'attribute with its value
                                    xmlAttributes = New Hashtable

                                    'loop to get all attribute
                                    Do While .MoveToNextAttribute

                                        'if attribute have id tag
                                        'which is need to have unique string  
                                        If .Name.ToLower.Trim.CompareTo(cstrSpecialAttribute_ID) = 0 Then

                                            'append its value to element name for
                                            'allowing searching with id value
                                            strNodeKey += "(" & .Value.Trim & ")"

                                        End If

                                        'add the attribute to hash table
                                        'get attribute name
                                        xmlAttributes.Add(.Name.ToLower.Trim, .Value.Trim)

                                    Loop

                                    'return to the element
                                    .MoveToElement()

                                End If

                                'increment element count
                                elementCount += 1

                                ' elementCount is the depth of the element just opened. An empty
                                ' element gets no EndElement, so its depth is undone at once. It
                                ' also gets no node, and CurNode stays Nothing.
                                If .IsEmptyElement Then
                                    'empty element has no end element

                                    elementCount = elementCount - 1

                                Else

                                    'if search value is initial
                                    If strElementSearchKey <> "" Then

                                        'if the element count is increased
                                        If elementCount > prevElementCount Then

                                            'add new search node
                                            AddSearchListNode(strElementSearchKey, SearchByWhichItem.KeySearch, _
                                                                SearchResultOption.Equal, SearchList)

                                            'replace current searchkey with latest occurrence
                                            'make sure that always exact search node
                                            strElementSearchKey = strNodeKey

                                        End If

                                    Else

                                        ' strElementSearchKey holds the key of the last opened
                                        ' non-empty element. When the depth grows, the previous
                                        ' key is pushed onto SearchList first, so SearchList
                                        ' always holds the key path from the root down to the
                                        ' current parent.
                                        strElementSearchKey = strNodeKey

                                    End If

                                    'insert xml tag data into list
                                    If elementCount = 1 Then

                                        'if at root element
                                        'create first node in list
                                        CurNode = m_XMLList.InsertNode(NodeInsertAction.AfterCurrentNode, _
                                                                      m_XMLList.LastNode)

                                    Else


                                        'search node as latest node in list from list
                                        'take the last node with the key at each level, which is the
                                        'open element, so a repeated key does not lead to an earlier sibling
                                        LevelNode = m_XMLList.HeaderNode
                                        SearchNode = SearchList.HeaderNode
                                        Do While SearchNode IsNot Nothing
                                            ParentNode = Nothing
                                            Do While LevelNode IsNot Nothing
                                                If SearchNode.SearchValue.CompareTo(LevelNode.KeyValue) = 0 Then ParentNode = LevelNode
                                                LevelNode = LevelNode.NextNode
                                            Loop
                                            If ParentNode Is Nothing Then Exit Do
                                            LevelNode = ParentNode.FirstChildNode
                                            SearchNode = SearchNode.NextNode
                                        Loop

                                        If m_XMLList.ErrorException Is Nothing Then

                                            If ParentNode IsNot Nothing Then

                                                ' AfterCurrentNode at LastNode appends after the parent's last child.
                                                ' The header is written back to FirstChildNode
                                                ' because inserting into an empty chain creates that
                                                ' header.
                                                If ParentNode.FirstChildNode IsNot Nothing Then

                                                    'add parent head node
                                                    ChildXMLList.HeaderNode = ParentNode.FirstChildNode

                                                End If

                                                'insert node into list
                                                CurNode = ChildXMLList.InsertNode(NodeInsertAction.AfterCurrentNode, _
                                                                                           ChildXMLList.LastNode)

                                                If ChildXMLList.ErrorException Is Nothing Then

                                                    If CurNode IsNot Nothing Then

                                                        'set child node item
                                                        ParentNode.FirstChildNode = ChildXMLList.HeaderNode

                                                    Else

                                                        Throw New Exception("Error in inserting new node! in XML linked list")

                                                    End If

                                                Else

                                                    Throw ChildXMLList.ErrorException

                                                End If

                                            Else

                                                Throw New Exception("Error in searching child node in XML linked list!")

                                            End If

                                        Else

                                            Throw m_XMLList.ErrorException

                                        End If

                                    End If

                                    'assign value into node
                                    CurNode.KeyValue = strNodeKey
                                    CurNode.AttributeValue = xmlAttributes

                                End If

                            Case XmlNodeType.Text, XmlNodeType.CDATA
                                'reading text or data of element

                                If CurNode IsNot Nothing Then

                                    ' Text goes to the most recently inserted node. It is trimmed,
                                    ' and a later text run replaces an earlier one.
                                    CurNode.DataValue = .Value.Trim

                                End If

                            Case XmlNodeType.EndElement
                                'detect whether the element is end 

                                'decrease element count
                                elementCount = elementCount - 1

                                ' When the depth falls below the previous node's depth, the last
                                ' pushed key is popped and becomes the search key again. This
                                ' keeps the path in step with the parent of the next sibling.
                                If elementCount < prevElementCount Then

                                    If Not SearchList.IsNull Then

                                        'retrieve last accessed node info
                                        strElementSearchKey = CStr(SearchList.LastNode.SearchValue)

                                        'remove node
                                        SearchList.RemoveSpecificNode(SearchList.LastNode)

                                    End If

                                End If

                                ' An unmatched end element would otherwise drive the depth
                                ' negative. Clamping keeps the next element treated as a root.
                                If elementCount < 0 Then

                                    elementCount = 0

                                End If


                        End Select

                    End With

                    'copy last element count
                    prevElementCount = elementCount

                Loop

            End SyncLock

        Catch ex As Exception

            ' Code -3 means parsing failed. Only the first exception recorded is logged.
            m_intErrCode = -3

            If m_ExceptObj Is Nothing Then


                Call ClassErrorHandle(ex, "GetXMLContent")

            End If

            ' A partly built list is discarded, so on failure the function returns Nothing and
            ' XMLLinkedList is Nothing.
            Try

                'remove all node in list
                If Not m_XMLList.IsNull Then

                    m_XMLList.Dispose()

                End If

                'release current linked list
                m_XMLList = Nothing

            Catch

                'ignore exception

            End Try

        Finally

            'dispose search linked list
            If SearchList IsNot Nothing Then

                SearchList.Dispose()

            End If
            SearchList = Nothing

            'dispose child xml list
            If ChildXMLList IsNot Nothing Then

                'reset child list header as nothing
                'to prevent unwanted node removed from list
                ChildXMLList.HeaderNode = Nothing

            End If
            ChildXMLList = Nothing

        End Try


        Return m_XMLList

    End Function

    '<summary>
    'Load the Xml reader for start reading the xml source
    '</summary>
    Public Sub LoadXMLReader(ByVal ForceReload As Boolean, ByVal strSource As String)

        ' With ForceReload False, an existing reader is kept at its current position and strSource
        ' is ignored.
        Try
            'if is force reload or xml reader was never created before
            If ForceReload OrElse m_xmlReader Is Nothing Then

                'if the xmlreader not released yet
                If m_xmlReader IsNot Nothing Then

                    'if the xmlreader is not closed
                    If m_xmlReader.ReadState <> ReadState.Closed Then

                        'close the xmlreader
                        m_xmlReader.Close()

                    End If

                    'release the xmlreader instance
                    m_xmlReader = Nothing
                End If

                'reload reader
                m_xmlReader = New XmlTextReader(strSource)

                'do not resolve external entities
                m_xmlReader.XmlResolver = Nothing

            End If

        Catch ex As Exception

            If m_ExceptObj Is Nothing Then

                'not raise exception yet
                ClassErrorHandle(ex, "LoadXMLReader(Boolean, XMLSource)")

            End If

        End Try

    End Sub

    '<summary>
    'Check the XML source value given is exist
    '</summary>
    Private Function CheckXMLSourceFile(ByVal strXMLFile As String) As Boolean

        Dim blnChk As Boolean

        ' Returns False and logs when the file does not exist. A blank or invalid path also
        ' returns False.
        blnChk = True

        Try

            If Not File.Exists(strXMLFile) Then

                Throw New Exception("The specified XML file is not found!")

            End If

        Catch ex As Exception

            blnChk = False
            ClassErrorHandle(ex, "CheckXMLSourceFile")

        End Try

        Return blnChk

    End Function

    '<summary>
    'Class Level Error Handling Routine
    '</summary>
    Private Sub ClassErrorHandle(ByVal ex As Exception, ByVal strProcName As String)

        Dim strErrModuleName As String 'store the methods/procedures name
        Dim ErrLogFile As ErrorLogFile.ErrorLogFile = Nothing
        Dim strErrMsg As String

        strErrModuleName = strProcName.Trim & " in " & cstrClassName
        strErrMsg = ""

        Try

            'retrieve exeption object
            m_ExceptObj = ex

            'write error to error log file
            If m_strErrLogFile <> "" Then

                ErrLogFile = New ErrorLogFile.ErrorLogFile(m_strErrLogFile)

                With ErrLogFile

                    .ErrModuleName = strErrModuleName
                    .ExceptionObject = ex
                    .WriteToErrorLog()

                End With

            End If

            ' MessageBox.Show is modal. The calling method waits until the user closes it.
            If m_blnShowErrOnScreen Then


                strErrMsg = strErrModuleName & vbCrLf & ex.Message
                'show error message on screen
                MessageBox.Show(strErrMsg, "Critical Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End If

        Catch exErr As Exception
            'ignore all internal exception

        Finally

            ErrLogFile = Nothing

        End Try

    End Sub

    '<summary>
    'Add new node to the search linked list
    '</summary>
    Private Sub AddSearchListNode(ByVal strSearchKey As String, ByVal SearchItem As SearchByWhichItem, _
                                    ByVal CompareOption As SearchResultOption, ByRef SearchList As CSearchList)

        SearchList.InsertAtBack(strSearchKey, SearchItem, CompareOption)

    End Sub

    '<summary>
    'Initialise the internal value 
    '</summary>
    Private Sub InitialPropertyValue()

        m_ExceptObj = Nothing
        m_XMLList = Nothing
        m_strXMLFile = "" 'XML File
        m_intErrCode = 0
        m_blnShowErrOnScreen = False
        m_strErrLogFile = ""
        m_xmlReader = Nothing
        m_strXMLURL = ""

    End Sub

    '<summary>
    'Load the Xml reader for start reading the xml source
    '</summary>
    Private Sub LoadXMLReader()

        LoadXMLReader(True, m_strXMLFile)

    End Sub


    Private Sub LoadXMLURLReader()

        LoadXMLReader(True, m_strXMLURL)

    End Sub

    ''' <summary>
    ''' Failures while disposing the old list are ignored, so a new parse always starts from an
    ''' empty list.
    ''' </summary>
    Private Sub ClearXMLLinkedListContent()

        Try

            If m_XMLList IsNot Nothing Then

                m_XMLList.Dispose()

            End If

            m_XMLList = Nothing

        Catch

            'ignore exception

        End Try

    End Sub

End Class
