' Loads a report definition from an XML source into a CList through TRPTXMLReader, then prints
' each report in it. Every constructor chains to the parameterless one, which resets the fields;
' constructors that take error options store them before loading, so load errors are logged or
' shown with them. TTSQLReport walks the top-level nodes of the list, looks up each node's output
' media with GetOutputMedia, and passes a list headed by that node to DeterminePrintRoutine, which
' hands "std" reports to TWinPrint. Most errors are caught rather than thrown: they are kept in
' m_ExObj for ErrorException, and ClassErrorHandle may also write them to a log file or show them
' in a message box.
Option Strict On
Option Explicit On

Imports SolvoRio
Imports TRPTXML
Imports System.Windows.Forms
Imports ErrorLogFile

Public Class JalvaRel
    Implements IDisposable

#Region " Class Name "
    Private Const cstrClassName As String = "JalvaRel"
#End Region

#Region " Class members "
    ''' <summary>
    ''' Trimmed source handed to TRPTXMLReader; it is set only when non-blank, so a blank value
    ''' keeps the earlier source and list.
    ''' </summary>
    Private m_XMLSource As String
    ''' <summary>
    ''' Error exposed by ErrorException. EstablishXMLReader clears it at the start of each load, and
    ''' most handlers set it only while it is Nothing, so it usually holds the earliest failure.
    ''' </summary>
    Private m_ExObj As Exception
    ''' <summary>
    ''' List returned by the reader; its top-level nodes are the reports TTSQLReport walks. This
    ''' class releases it on reload and in Dispose.
    ''' </summary>
    Private m_XMLList As CList
    Private m_blnShowErrOnScreen As Boolean
    ''' <summary>
    ''' Empty means errors are not written to a log file; setters and constructors store it trimmed.
    ''' </summary>
    Private m_ErrLogFile As String
    Private m_intErrCode As Integer
    ''' <summary>
    ''' Key of the report TTSQLReport is handling; after the loop it still holds the last key.
    ''' </summary>
    Private m_CurrentRptKey As String
    Private m_PrintPreView As Boolean
    Private m_pvd As PrintPreviewDialog
    ''' <summary>
    ''' Registration name and serial number are passed to the constructor of each TWinPrint.
    ''' </summary>
    Private m_RegName As String
    Private m_SerialNo As String

#End Region

    ' ----------------------------------------------------------------------
    ' Procedure Name: EstablishXMLReader
    ' Purpose: get XML source information from TRPTXMLReader class
    ' Procedure Kind: Private
    ' Side Effect: None
    ' ----------------------------------------------------------------------
    Private Sub EstablishXMLReader()
        Dim objRdr As TRPTXML.TRPTXMLReader = Nothing

        ' Clearing the held error first makes ErrorException reflect only this load, not a failure
        ' from an earlier source.
        m_ExObj = Nothing

        Try
            ' The list of an earlier load is released before the new load replaces it.
            If m_XMLList IsNot Nothing Then
                m_XMLList.Dispose()
                m_XMLList = Nothing
            End If
            ' The reader gets the same screen and log options, so it can report its own errors in
            ' the same way.
            objRdr = New TRPTXML.TRPTXMLReader(m_XMLSource, m_blnShowErrOnScreen, m_ErrLogFile)
            With objRdr
                m_XMLList = .GetXMLContent()
            End With

            If m_XMLList Is Nothing Then
                ' A Nothing result becomes an exception so it reaches the catch below, where the
                ' reader's recorded error, if it has one, is kept instead.
                Throw New Exception("No any XML source information being get !")
            End If
        Catch ex As Exception
            ' Prefer the reader's own recorded exception over the one caught here, so
            ' ErrorException holds the original cause. Without a reader, as when its
            ' constructor threw, the exception caught here is the cause.
            If objRdr Is Nothing OrElse objRdr.ErrorException Is Nothing Then
                ClassErrorHandle(ex, "EstablishXMLReader")
            Else
                If m_ExObj Is Nothing Then m_ExObj = objRdr.ErrorException
            End If
        Finally
            ' The reader is disposed whether or not loading worked; the list it returned stays in
            ' m_XMLList. Failures while disposing are ignored.
            Try
                If objRdr IsNot Nothing Then
                    objRdr.Dispose()
                End If
                objRdr = Nothing
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Finds the output media text of one report by searching m_XMLList along a three-key path.
    ''' Returns "" when no list is loaded, the node is absent, or the search recorded an error.
    ''' </summary>
    Private Function GetOutputMedia(ByVal strKey As String) As String
        Dim strResult As String = ""
        Dim objSL As CSearchList = Nothing
        Dim srchNode As CSearchNode = Nothing
        Dim objNode As CListNode = Nothing

        Try
            If Not (m_XMLList Is Nothing) Then
                objSL = New CSearchList
                With objSL
                    ' Keys are added outermost first, so for a report key rpt1 the search path is
                    ' rpt1, report_configuration, output_media.
                    srchNode = .InsertAtBack(strKey, CListEnum.SearchByWhichItem.KeySearch)
                    srchNode = .InsertAtBack("report_configuration", CListEnum.SearchByWhichItem.KeySearch)
                    srchNode = .InsertAtBack("output_media", CListEnum.SearchByWhichItem.KeySearch)
                    objNode = m_XMLList.SearchNodeBySearchedList(objSL)
                    ' When the list recorded a search error, the result stays "", which
                    ' matches no print routine, so that report is skipped and the error is
                    ' kept in ErrorException.
                    If Not (m_XMLList.ErrorException Is Nothing) Then
                        If m_ExObj Is Nothing Then m_ExObj = m_XMLList.ErrorException
                    Else
                        If Not objNode Is Nothing Then strResult = CStr(objNode.DataValue)
                    End If
                End With
            End If
        Catch ex As Exception
            ' This branch calls ClassErrorHandle without checking m_ExObj, so a caught exception
            ' here replaces any error already held.
            If m_XMLList.ErrorException Is Nothing Then
                ClassErrorHandle(ex, "GetOutputMedia")
            Else
                If m_ExObj Is Nothing Then m_ExObj = m_XMLList.ErrorException
            End If
        Finally
            ' Only the search list is disposed; objNode belongs to m_XMLList, so its local
            ' reference is merely cleared.
            Try
                If objSL IsNot Nothing Then
                    objSL.Dispose()
                End If
                objSL = Nothing
                srchNode = Nothing
                objNode = Nothing
            Catch
            End Try
        End Try

        Return strResult
    End Function

    ' ----------------------------------------------------------------------
    ' Procedure Name: DeterminePrintRoutine
    ' Purpose: check the media will print to 
    '           if the output media is standard printer, then call
    '       private method: TWindowPrinting
    ' Procedure Kind: Private Sub
    ' Procedure Access: Private
    ' Parameter:
    '           1. strOutMedia - media
    '           2. RptList -   report list
    ' Return: void
    '
    ' Revision: 
    '           0
    ' Side Effect: 
    ' End of the Function Documentation Block
    ' -------------------------------------------------------------------
    Private Sub DeterminePrintRoutine(ByVal strOutMedia As String, ByVal RptList As CList)
        Try
            ' Media text is compared after trimming and lowercasing, so " STD" and "std" both
            ' reach TWindowPrinting. Any other value, including the "" returned by a failed
            ' lookup, prints nothing.
            Dim strMedia As String = strOutMedia.Trim.ToLower

            Select Case strMedia
                Case "std"
                    Call TWindowPrinting(RptList)
                Case "xls"
                Case "txt"
                Case "xml"
                Case "htm"
            End Select

        Catch ex As Exception
            ' Once an error is held, later exceptions here are neither logged nor shown, so the
            ' earlier cause is kept.
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "DeterminePrintRoutine")
        End Try
    End Sub

    ' ----------------------------------------------------------------------
    ' Procedure Name: TWindowPrinting
    ' Purpose: set the information like show it on screen to class 
    '               TWinPrint 
    ' Procedure Kind: Private Sub
    ' Procedure Access: Private
    ' Parameter:
    '           RptList- report list
    ' Return: void
    '
    ' Revision: 
    '           0
    ' Side Effect: 
    ' End of the Function Documentation Block
    ' -------------------------------------------------------------------
    Private Sub TWindowPrinting(ByVal RptList As CList)
        ' Created outside the Try, so an exception from the TWinPrint constructor goes to the
        ' handler in DeterminePrintRoutine.
        Dim objWinPrt As New TWinPrint(RptList, m_blnShowErrOnScreen, m_ErrLogFile, m_RegName, m_SerialNo)
        Try
            With objWinPrt
                ' Preview settings are applied before WinPrintStart so that run uses them; the
                ' dialog is Nothing when none was supplied.
                .PrintingPreviewDialog = m_pvd
                .PrintingPreview = m_PrintPreView
                .WinPrintStart()
                ' The printer's recorded error is copied only if nothing is held yet, so once one
                ' report has failed, errors from later reports are not recorded.
                If m_ExObj Is Nothing Then m_ExObj = .ErrorException
            End With
        Catch ex As Exception
            ' As in EstablishXMLReader, the printer's own recorded error is preferred over the
            ' exception caught here.
            If m_ExObj Is Nothing Then
                If objWinPrt.ErrorException Is Nothing Then
                    ClassErrorHandle(ex, "TWindowPrinting")
                Else
                    If m_ExObj Is Nothing Then m_ExObj = objWinPrt.ErrorException
                End If
            End If
        End Try
    End Sub

    ' ----------------------------------------------------------------------
    ' Procedure Name: ClassErrorHandle
    ' Purpose: handle the error in the class
    ' Procedure Kind: Private
    ' Side Effect: None
    ' ----------------------------------------------------------------------
    Private Sub ClassErrorHandle(ByVal ex As Exception, ByVal strProcName As String)
        Dim objErrLog As ErrorLogFile.ErrorLogFile = Nothing
        ' The procedure name is trimmed and suffixed, e.g. "GetOutputMedia in JalvaRel".
        Dim strModuleName As String = strProcName.Trim + " in JalvaRel"
        Dim ErrMsg As String = ""

        ' m_ExObj is assigned first, so it holds ex even if logging or the message box then fails;
        ' such failures are swallowed by the empty Catch.
        Try
            ' Overwrites unconditionally; callers that want to keep an earlier error check m_ExObj
            ' before calling.
            m_ExObj = ex
            ' File logging needs a log path, and screen display depends only on its flag, so both,
            ' either or neither may happen.
            If m_ErrLogFile <> "" Then
                objErrLog = New ErrorLogFile.ErrorLogFile(m_ErrLogFile)
                With objErrLog
                    .ErrModuleName = strModuleName
                    .ExceptionObject = ex
                    .WriteToErrorLog()
                End With
            End If
            If m_blnShowErrOnScreen Then
                ErrMsg = strModuleName + vbCrLf + ex.Message
                MessageBox.Show(ErrMsg, "Critical Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch
        Finally
            objErrLog = Nothing
        End Try
    End Sub

#Region " IDisposable Support "
    ' ----------------------------------------------------------------------
    ' Procedure Name: Dispose
    ' Purpose:  release the resource
    ' Parameter:
    '       None
    ' Return: void
    ' Throws: none
    '
    ' Revision: 
    '           0
    ' Side Effect: 
    '
    ' End of the Function Documentation Block
    ' -------------------------------------------------------------------
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The field is cleared after disposal, so a second Dispose finds Nothing and does nothing;
        ' failures from the list's Dispose are ignored.
        Try
            If m_XMLList IsNot Nothing Then
                m_XMLList.Dispose()
                m_XMLList = Nothing
            End If
        Catch
        End Try
    End Sub
#End Region

    ' ----------------------------------------------------------------------
    ' Procedure Name: InitialPropertyValue
    ' Purpose: set the initial value to the class property value
    ' Procedure Kind: Private
    ' Side Effect: None
    ' ----------------------------------------------------------------------
    Private Sub InitialPropertyValue()
        ' Runs from the parameterless constructor, which every other constructor chains to, so
        ' each starts with no source, no log file, no on-screen errors and no preview.
        m_XMLSource = ""
        m_ExObj = Nothing
        m_XMLList = Nothing
        m_blnShowErrOnScreen = False
        m_ErrLogFile = ""
        m_intErrCode = 0
        m_CurrentRptKey = Nothing
        m_PrintPreView = False
        m_pvd = Nothing

        m_RegName = ""
        m_SerialNo = ""
    End Sub

#Region "Properties"
    Public WriteOnly Property ShowErrorOnScreen() As Boolean
        Set(ByVal Value As Boolean)
            m_blnShowErrOnScreen = Value
        End Set
    End Property

    Public WriteOnly Property PrintingPreviewDialog() As PrintPreviewDialog
        Set(ByVal Value As PrintPreviewDialog)
            ' A Nothing dialog is ignored, so this setter cannot clear a dialog already set.
            ' Unlike the dialog constructors, it does not turn preview on.
            If Not Value Is Nothing Then
                m_pvd = Value
            End If
        End Set
    End Property

    Public WriteOnly Property ErrorLogFile() As String
        Set(ByVal Value As String)
            ' No Try here, so a Nothing value raises to the caller from Trim.
            m_ErrLogFile = Value.Trim
        End Set
    End Property

    Public WriteOnly Property XMLSource() As String
        Set(ByVal Value As String)
            Try
                ' A blank value is ignored and the earlier list kept; a non-blank one reloads,
                ' replacing the list and clearing ErrorException. Set ShowErrorOnScreen and
                ' ErrorLogFile first if load errors should use them. A Nothing value raises in
                ' Trim and lands in the catch.
                If Value.Trim <> "" Then
                    m_XMLSource = Value.Trim

                    EstablishXMLReader()
                End If
            Catch ex As Exception
                If m_ExObj Is Nothing Then ClassErrorHandle(ex, "Property - XMLSource")
            End Try
        End Set
    End Property

    Public WriteOnly Property ShowPrintPreview As Boolean
        Set(ByVal Value As Boolean)
            m_PrintPreView = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the list held by this object, which Dispose or a new XMLSource releases.
    ''' </summary>
    Public ReadOnly Property XMLLinkedList() As CList
        Get
            XMLLinkedList = m_XMLList
        End Get
    End Property

    Public ReadOnly Property ErrorException() As Exception
        Get
            ErrorException = m_ExObj
        End Get
    End Property

    Public WriteOnly Property RegistrationName As String
        Set(ByVal value As String)
            ' Nothing is ignored, keeping the previous value.
            If Not value Is Nothing Then m_RegName = value.Trim
        End Set
    End Property

    Public WriteOnly Property SerialNo As String
        Set(ByVal value As String)
            If Not value Is Nothing Then m_SerialNo = value.Trim
        End Set
    End Property
#End Region

#Region " Constructors "
    Public Sub New()
        MyBase.New()

        InitialPropertyValue()
    End Sub
    Public Sub New(ByVal strXMLSource As String)
        ' Loads at once with the default error options, so load errors are only kept in
        ' ErrorException, neither logged nor shown.
        Me.New()

        Try
            If strXMLSource.Trim <> "" Then
                m_XMLSource = strXMLSource.Trim

                EstablishXMLReader()
            End If
        Catch ex As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "New - strXMLSource")
        End Try
    End Sub

    Public Sub New(ByVal strXMLSource As String, ByVal RegistrationName As String, ByVal SerialNo As String)
        Me.New()
        Try
            If strXMLSource.Trim <> "" Then
                m_XMLSource = strXMLSource.Trim

                EstablishXMLReader()
            End If

            ' Registration data is stored after loading; it is only read when printing, so the
            ' order does not affect the load.
            If RegistrationName IsNot Nothing Then m_RegName = RegistrationName.Trim
            If SerialNo IsNot Nothing Then m_SerialNo = SerialNo.Trim

        Catch ex As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "New - strXMLSource")
        End Try
    End Sub

    Public Sub New(ByVal strXMLSource As String, ByVal ShowPrintPreview As Boolean)
        Me.New()

        Try
            If strXMLSource.Trim <> "" Then
                m_XMLSource = strXMLSource.Trim

                EstablishXMLReader()
            End If
            ' The preview flag is only read by TWindowPrinting, so setting it after the load
            ' changes nothing about loading.
            m_PrintPreView = ShowPrintPreview

        Catch ex As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "New - strXMLsource, ShowPrintPreview")
        End Try
    End Sub

    Public Sub New(ByVal strXMLSource As String, ByVal ShowPrintPreview As Boolean, ByVal RegistrationName As String, ByVal SerialNo As String)
        Me.New()

        Try
            If strXMLSource.Trim <> "" Then
                m_XMLSource = strXMLSource.Trim

                EstablishXMLReader()
            End If
            m_PrintPreView = ShowPrintPreview

            ' These two values are stored as given, without trimming.
            If RegistrationName IsNot Nothing Then m_RegName = RegistrationName
            If SerialNo IsNot Nothing Then m_SerialNo = SerialNo

        Catch ex As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "New - strXMLsource, ShowPrintPreview")
        End Try
    End Sub

    Public Sub New(ByVal strXMLSource As String, ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String)
        Me.New()

        Try
            ' Error options are stored before loading so failures in EstablishXMLReader are logged
            ' or shown with them. If ErrorLogFile is Nothing, its Trim raises, the catch records
            ' that error, and no source is loaded.
            m_blnShowErrOnScreen = ShowErrorOnScreen
            m_ErrLogFile = ErrorLogFile.Trim

            If strXMLSource.Trim <> "" Then
                m_XMLSource = strXMLSource.Trim

                EstablishXMLReader()
            End If
        Catch ex As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "New - strXMLSource with error option")
        End Try
    End Sub

    Public Sub New(ByVal strXMLSource As String, ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String, ByVal RegistrationName As String, ByVal SerialNo As String)
        Me.New()

        Try
            m_blnShowErrOnScreen = ShowErrorOnScreen
            m_ErrLogFile = ErrorLogFile.Trim

            If strXMLSource.Trim <> "" Then
                m_XMLSource = strXMLSource.Trim

                EstablishXMLReader()
            End If

            If RegistrationName IsNot Nothing Then m_RegName = RegistrationName.Trim
            If SerialNo IsNot Nothing Then m_SerialNo = SerialNo.Trim

        Catch ex As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "New - strXMLSource, showErrorOnScreen, ErrorLogFile, RegistrationName, SerialNo with error option")
        End Try
    End Sub

    Public Sub New(ByVal strXMLSource As String, ByVal ShowPrintPreview As Boolean, ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String)
        Me.New()

        Try
            m_blnShowErrOnScreen = ShowErrorOnScreen
            m_ErrLogFile = ErrorLogFile.Trim

            If strXMLSource.Trim <> "" Then
                m_XMLSource = strXMLSource.Trim

                EstablishXMLReader()
            End If
            m_PrintPreView = ShowPrintPreview
        Catch ex As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "New - strXMLSource, ShowPrintPreview with error option")
        End Try
    End Sub

    Public Sub New(ByVal strXMLSource As String, ByVal ShowPrintPreview As Boolean, ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String, ByVal RegistrationName As String, ByVal SerialNo As String)
        Me.New()

        Try
            m_blnShowErrOnScreen = ShowErrorOnScreen
            m_ErrLogFile = ErrorLogFile.Trim

            If strXMLSource.Trim <> "" Then
                m_XMLSource = strXMLSource.Trim

                EstablishXMLReader()
            End If

            m_PrintPreView = ShowPrintPreview

            If RegistrationName IsNot Nothing Then m_RegName = RegistrationName.Trim
            If SerialNo IsNot Nothing Then m_SerialNo = SerialNo.Trim

        Catch ex As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "New - strXMLSource, ShowPrintPreview with error option")
        End Try
    End Sub

    Public Sub New(ByVal strXMLSource As String, ByRef PrintingPvDialog As PrintPreviewDialog, ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String)
        Me.New()

        Try
            m_blnShowErrOnScreen = ShowErrorOnScreen
            m_ErrLogFile = ErrorLogFile.Trim

            If strXMLSource.Trim <> "" Then
                m_XMLSource = strXMLSource.Trim

                EstablishXMLReader()
            End If
            ' A supplied dialog turns preview on; Nothing leaves preview off. The constructor
            ' never assigns the ByRef argument.
            If PrintingPvDialog IsNot Nothing Then
                m_PrintPreView = True
                m_pvd = PrintingPvDialog
            End If

        Catch ex As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "New - strXMLSource, ShowPvDialog, ShowErrorOnScreen, ErrorLogFile with error option")
        End Try
    End Sub

    Public Sub New(ByVal strXMLSource As String, ByRef PrintingPvDialog As PrintPreviewDialog, ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String, ByVal RegistrationName As String, ByVal SerialNo As String)
        Me.New()

        Try
            m_blnShowErrOnScreen = ShowErrorOnScreen
            m_ErrLogFile = ErrorLogFile.Trim

            If strXMLSource.Trim <> "" Then
                m_XMLSource = strXMLSource.Trim

                EstablishXMLReader()
            End If
            If PrintingPvDialog IsNot Nothing Then
                m_PrintPreView = True
                m_pvd = PrintingPvDialog
            End If

            If RegistrationName IsNot Nothing Then m_RegName = RegistrationName.Trim
            If SerialNo IsNot Nothing Then m_SerialNo = SerialNo.Trim

        Catch ex As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "New - strXMLSource, ShowPvDialog, ShowErrorOnScreen, ErrorLogFile, RegistrationName, SerialNo with error option")
        End Try
    End Sub

    Public Sub New(ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String)
        Me.New()

        ' Sets error options without loading; a source can be loaded later through XMLSource. No
        ' Try here, so a Nothing ErrorLogFile raises to the caller.
        m_blnShowErrOnScreen = ShowErrorOnScreen
        m_ErrLogFile = ErrorLogFile.Trim

    End Sub

    Public Sub New(ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String, ByVal RegistrationName As String, ByVal SerialNo As String)
        Me.New()

        m_blnShowErrOnScreen = ShowErrorOnScreen
        m_ErrLogFile = ErrorLogFile.Trim

        ' Nothing is ignored here, so the defaults from InitialPropertyValue stay.
        If RegistrationName IsNot Nothing Then m_RegName = RegistrationName.Trim
        If SerialNo IsNot Nothing Then m_SerialNo = SerialNo.Trim

    End Sub

#End Region

#Region " Public Method "
    ''' <summary>
    ''' Prints every top-level report of the loaded list in order; with no list loaded it does
    ''' nothing.
    ''' </summary>
    Public Sub TTSQLReport()
        Dim objNode As CListNode
        Dim strOutput As String = ""
        ' A scratch list that TWinPrint receives: its header is pointed at each report node in
        ' turn, so the list handed over starts at the current report rather than at the first.
        Dim objTmpList As New CList
        Try
            With objTmpList
                .HeaderNode = Nothing
                If Not (m_XMLList Is Nothing) Then
                    objNode = m_XMLList.HeaderNode
                    While Not (objNode Is Nothing)
                        ' get the current key of XML list 
                        '   get output media 
                        .HeaderNode = Nothing
                        m_CurrentRptKey = CStr(objNode.KeyValue)
                        ' Each lookup uses the key of the node being visited, e.g. rpt1 gives the
                        ' media found under rpt1, report_configuration, output_media.
                        strOutput = GetOutputMedia(m_CurrentRptKey)
                        .HeaderNode = objNode
                        Call DeterminePrintRoutine(strOutput, objTmpList)
                        ' Both calls above catch their own errors, so one report's failed lookup
                        ' or print does not stop the loop from reaching the next node.
                        objNode = objNode.NextNode
                    End While

                End If
            End With
        Catch ex As Exception
            If m_ExObj Is Nothing Then
                ClassErrorHandle(ex, "TTSQLReport")
            End If
        Finally
            Try
                ' Only the header reference is dropped; the nodes belong to m_XMLList, which
                ' Dispose releases.
                If Not (objTmpList Is Nothing) Then
                    objTmpList.HeaderNode = Nothing
                    objTmpList = Nothing
                End If
            Catch
            End Try
        End Try
    End Sub


#End Region

End Class
