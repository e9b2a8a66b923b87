' Renders each report in a parsed XML tree (CList) onto printed or previewed pages through a
' System.Drawing.Printing PrintDocument. WinPrintStart walks the top-level report nodes and builds
' one document per report, wiring BeginPrint, PrintPage and EndPrint; BeginPrint reads printer,
' paper, margin and orientation settings from the report's report_configuration, loads the main
' SQL dataset and builds the control break lists. PrintPage then prints the header, the detail
' header and detail rows until the page is full, the subtotals and grand totals once the rows run
' out, and the footer. Shared state carries across pages: the current report key, the main row
' index, the page and line counters and the control break list, whose node attributes remember
' group values between rows. The first error is kept in m_ExObj, and once it is set the print
' handlers return at once and most handlers stop logging.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports SolvoRio
Imports ErrorLogFile
Imports TRPTXML
Imports StringFormatPattern
Imports PareseSQLContent
Imports LanmeTro
Imports WellaTor
Imports DataLayer
Imports FormulaEvaluate
Imports GenCompAuthorizeKey
Imports StringEncodeEncrypt

''' <summary>
''' Report printer for one CList of report definitions. Dispose releases only the control break list
''' and the current default font; the PrintDocument and preview dialog it creates are not released
''' by Dispose.
''' </summary>
Public Class TWinPrint
    Implements IDisposable

    ''' <summary>
    ''' Appended to every logged procedure name by ClassErrorHandle, giving messages such as
    ''' "PrintCell in TWinPrint".
    ''' </summary>
    Private Const cstrClassName As String = "TWinPrint"
    Private Const cstrRptVarBeginSymbol As String = "[%"                    '-- Report Variable Begin Symbol
    Private Const cstrRptVarEndSymbol As String = "%]"                      '-- Report Variable End Symbol
    Private Const cstrRptConstBeginSymbol As String = "(%"                  '-- Report Constant Begin Symbol
    Private Const cstrRptConstEndSymbol As String = "%)"                    '-- Report Constant End Symbol
    Private Const cstrPatternBeginSymbol As String = "{"                    '-- Output Pattern Begin Symbol  
    Private Const cstrPatternEndSymbol As String = "}"                      '-- Output Pattern End Symbol
    Private Const cstrDotSymbol As String = "."                             '-- Special Dot Symbol
    ''' <summary>
    ''' Pseudo break field name used for the grand total. PerformControlBreak passes it to
    ''' PrintTotalBreak at the end of the report, AccumulationTotal adds every value into the total
    ''' node stored under this name, and PrintTotalBreak skips its extra blank line for it.
    ''' </summary>
    Private Const cstrTotalElementName As String = "total_value_figure"
    '-- Key Char For the Application
    Private Const cstrKeyChar As String = "<KEY_CHARACTERS>"
    '-- Key Pattern For this application
    Private Const cstrKeyPattern As String = "&&&&-&&&&-&&&&-&&&&"
    ''' <summary>
    ''' Project name, key pattern and key characters are handed to SixDigitStringEncrypt and
    ''' CheckAccessKey.IsValidKey by CheckWhetherRegistered; they only take part in that check.
    ''' </summary>
    Private Const cstrProjName As String = "TTSCSQLReport"
    Private Const cstrEncryptKey As String = "<ENCRYPT_KEY>"


    '-- General Variables Holder
    Private m_blnShowErrOnScreen As Boolean
    ''' <summary>
    ''' Path of the error log; an empty value means ClassErrorHandle writes no log file.
    ''' </summary>
    Private m_ErrLogFile As String
    ''' <summary>
    ''' First error seen by the class. Most handlers call ClassErrorHandle only while this is
    ''' Nothing, so later errors are not logged, and BeginPrint, PrintPage and EndPrint return at
    ''' once when it is set. Only InitialPropertyValue clears it, so one failure stops every later
    ''' report of the same instance.
    ''' </summary>
    Private m_ExObj As System.Exception
    '-- Report Configuration Control Variables
    Private m_XMLList As CList
    '-- Winprint Control Variables
    Private m_pd As PrintDocument
    ''' <summary>
    ''' Per-report default font built in WinPrintStart. PrintCell and DetermineFontFormat compare
    ''' fonts with it by reference so they dispose the fonts they made and never this shared one.
    ''' </summary>
    Private m_DefaultFont As Font
    Private m_DefaultFontName As String
    ''' <summary>
    ''' Key of the top-level report node being printed; every search path into m_XMLList starts with
    ''' it.
    ''' </summary>
    Private m_CurrRptKey As String
    ''' <summary>
    ''' Page number of the current print job: reset in BeginPrint, raised at the start of each
    ''' PrintPage, passed to SpecialReportValue as CurrentPage, and used to show the registration
    ''' notice from page 3.
    ''' </summary>
    Private m_Pages As Integer
    Private m_CALLANIXEncrypted As Boolean
    ''' <summary>
    ''' Either "custom" or "column" once GettingReportTypeFromList finds report_type; "column" makes
    ''' PrintTotalBreak add one blank default-font line after each subtotal block.
    ''' </summary>
    Private m_RptType As String
    ''' <summary>
    ''' Lowest y position the detail rows may reach before a page break. PrintPage recomputes it
    ''' from page_break at the start of every page, so the report_break value read in BeginPrint is
    ''' replaced before the detail loop compares against it.
    ''' </summary>
    Private m_RptBreak As Single
    Private m_MainSQLDBType As String                       '-- Main SQL Database type ms,or,od
    ''' <summary>
    ''' Dataset shared by all queries of the report: the main query's table is Tables(0), and
    ''' GetAllSubSQLDataSet loads each sub-query into the same dataset. BeginPrint disposes it so
    ''' every print job reloads from the database.
    ''' </summary>
    Private m_MainDataSet As DataSet
    ''' <summary>
    ''' Zero-based index of the main query row being printed; PrintReportDetail advances it and
    ''' every SpecialReportValue receives it to resolve field values for the current row.
    ''' </summary>
    Private m_CurrentMainSQLRow As Integer
    ''' <summary>
    ''' Preview dialog, either supplied by the caller or created by PerformAddHandler. WinPrintStart
    ''' sets it to Nothing after each report, so later reports get a new dialog.
    ''' </summary>
    Private m_pv As PrintPreviewDialog
    ''' <summary>
    ''' True by default (see InitialPropertyValue); when False WinPrintStart prints directly without
    ''' a dialog.
    ''' </summary>
    Private m_blnPrintPreview As Boolean
    Private m_ReportName As String
    Private m_ReportID As String
    ''' <summary>
    ''' Control break list built by BuildControlBreakList. Each node's key is a break field name and
    ''' its DataValue the last value seen; its attributes isbreak, pagebreak, needshow, firstprint,
    ''' preprinted and addcount steer CheckBreakValue and AccumulationTotal.
    ''' </summary>
    Private m_ControlBreak As CList

    ''' <summary>
    ''' Count of detail rows printed in the current job, reset in BeginPrint and raised once per
    ''' row; it is handed to SpecialReportValue as LineCounter.
    ''' </summary>
    Private m_LineCounter As Integer

    '-- Registration Status
    Private m_RegName As String
    Private m_SerialNo As String
    ''' <summary>
    ''' Stays False unless CheckWhetherRegistered validates the serial. When False, PrintPage lowers
    ''' the page break line by 100 and prints a notice from page 3 on.
    ''' </summary>
    Private m_Registered As Boolean

    '-- Registration function
    '--
    Private Sub CheckWhetherRegistered()
        ' Decrypts m_SerialNo with a SixDigitStringEncrypt built from the project name and key,
        ' then asks CheckAccessKey.IsValidKey whether that key matches m_RegName under the key
        ' pattern and character set. Any exception, for example a serial that does not decrypt,
        ' leaves m_Registered False (its initial value) and is logged only when no earlier error
        ' exists.
        Dim strProgKey As String = ""
        Dim skd As StringEncodeEncrypt.SixDigitStringEncrypt
        Dim e As System.Exception

        Try
            skd = New SixDigitStringEncrypt(cstrProjName, cstrEncryptKey)
            With skd
                strProgKey = .String6DigitDecrypt(m_SerialNo)
            End With

            ''--
            m_Registered = CheckAccessKey.IsValidKey(cstrProjName, m_RegName, strProgKey, _
                                                     cstrKeyPattern, cstrKeyChar)
            ''--
            Try
                If skd IsNot Nothing Then
                    skd = Nothing
                End If
            Catch ex As Exception
                '-- do nothing
            End Try
            ''--
        Catch ex As System.Exception
            e = ex
            If m_ExObj Is Nothing Then
                Call ClassErrorHandle(e, _
                                "CheckWhetherRegistered")
            End If
        End Try
    End Sub

    '-- Func: Initial Property Values
    '--
    Private Sub InitialPropertyValue()
        ' Called first by every constructor through Me.New(), so the overloads' own arguments are
        ' applied afterwards and win. A freshly built instance therefore has no XML list, no
        ' error, preview switched on and registration off.
        Try
            Me.m_blnShowErrOnScreen = False
            Me.m_ErrLogFile = ""
            Me.m_ExObj = Nothing
            Me.m_XMLList = Nothing
            Me.m_pd = Nothing
            Me.m_DefaultFont = Nothing
            Me.m_CurrRptKey = ""
            Me.m_Pages = 0
            Me.m_RptBreak = 0
            Me.m_RptType = ""
            Me.m_MainDataSet = Nothing
            Me.m_MainSQLDBType = ""
            Me.m_DefaultFontName = ""
            Me.m_CurrentMainSQLRow = 0
            Me.m_pv = Nothing
            ' Preview is the default; a caller must set PrintingPreview to False to print straight
            ' to the printer.
            Me.m_blnPrintPreview = True
            Me.m_ReportName = ""
            Me.m_ReportID = ""
            Me.m_ControlBreak = Nothing
            Me.m_LineCounter = 0
            Me.m_RegName = ""
            Me.m_SerialNo = ""
            Me.m_Registered = False
        Catch ex As Exception
            Call ClassErrorHandle(ex, "InitialPropertyValue")
        End Try
    End Sub

    '-- Func: Perform Add Handler for Printing From Class level
    '--
    Private Sub PerformAddHandler()
        ' Creates a new PrintDocument for the next report, disposing the previous one first. The
        ' three handlers are attached to the new document; when preview is on, a caller-supplied
        ' dialog is reused and pointed at the new document, and a dialog is created only when none
        ' exists.
        Try
            If Not Me.m_pd Is Nothing Then
                Me.m_pd.Dispose()
            End If
            '-- 
            ' -- Add the delegate listener from class level
            ''--
            Me.m_pd = New PrintDocument

            ' The printing framework calls BeginPrint once per job, PrintPage repeatedly while
            ' HasMorePages is True, and EndPrint at the end. The preview dialog generates its
            ' pages through these same handlers, and its print button starts a new job that reruns
            ' BeginPrint.
            AddHandler Me.m_pd.BeginPrint, AddressOf Me.BeginPrint
            AddHandler Me.m_pd.PrintPage, AddressOf Me.PrintPage
            AddHandler Me.m_pd.EndPrint, AddressOf Me.EndPrint

            If Me.m_blnPrintPreview Then
                If Me.m_pv Is Nothing Then
                    Me.m_pv = New PrintPreviewDialog
                End If
                Me.m_pv.Document = Me.m_pd
            End If
        Catch ex As System.Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "PerformAddHandler")
            End If
            Exit Sub
        End Try
    End Sub

    '-- Func: Getting Page Break Value from List
    '--
    Private Sub GettingReportBreakFromList()
        ' Reads report key / report_configuration / report_break and stores it as a Single in
        ' m_RptBreak. The value is reset to 0 first, so a missing node leaves 0; a non-numeric
        ' value throws in CType and is logged. Each InsertAtBack step runs only when the search
        ' list reported no error on the previous one.
        Dim clsSearch As New CSearchList, csnSearch As CSearchNode = Nothing
        Dim clnNode As CListNode = Nothing
        Try
            '--
            Me.m_RptBreak = 0
            '--
            With clsSearch
                ' The search list is a path of key matches from the root, one node per level;
                ' SearchNodeBySearchedList follows it through m_XMLList.
                csnSearch = .InsertAtBack(Me.m_CurrRptKey, CListEnum.SearchByWhichItem.KeySearch, _
                                           CListEnum.SearchResultOption.Equal)
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack("report_configuration", CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                End If
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack("report_break", CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                End If

                If .ErrorException Is Nothing Then
                    clnNode = Me.m_XMLList.SearchNodeBySearchedList(clsSearch)
                    If Me.m_XMLList.ErrorException Is Nothing AndAlso clnNode IsNot Nothing Then
                        Me.m_RptBreak = CType(clnNode.DataValue, Single)
                    End If
                End If
            End With
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                ' Blames the library object that failed when it recorded its own error, instead of
                ' logging the general exception; this pattern repeats in every list lookup below.
                If clsSearch.ErrorException Is Nothing And Me.m_XMLList.ErrorException Is Nothing Then
                    Call Me.ClassErrorHandle(ex, "GettingReportBreakFromList")
                ElseIf clsSearch.ErrorException IsNot Nothing Then
                    Me.m_ExObj = clsSearch.ErrorException
                ElseIf Me.m_XMLList.ErrorException IsNot Nothing Then
                    Me.m_ExObj = Me.m_XMLList.ErrorException
                End If
            End If
        Finally
            If clsSearch IsNot Nothing Then
                clsSearch.Dispose()
            End If
            clsSearch = Nothing
            csnSearch = Nothing
        End Try
    End Sub

    '-- Func: Getting Report Type Value from List
    '--
    Private Sub GettingReportTypeFromList()
        ' Reads report_type, trims and lowercases it: "custom" is kept and any other value becomes
        ' "column". For example " Custom " gives "custom" and "grid" gives "column". When the node
        ' is missing m_RptType is not touched, so it keeps its previous value.
        Dim clsSearch As New CSearchList, csnSearch As CSearchNode = Nothing
        Dim clnNode As CListNode = Nothing
        Dim strCompare As String = "column"
        Try
            With clsSearch
                csnSearch = .InsertAtBack(Me.m_CurrRptKey, CListEnum.SearchByWhichItem.KeySearch, _
                                           CListEnum.SearchResultOption.Equal)
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack("report_configuration", CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                End If
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack("report_type", CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                End If

                If .ErrorException Is Nothing Then
                    clnNode = Me.m_XMLList.SearchNodeBySearchedList(clsSearch)
                    If Me.m_XMLList.ErrorException Is Nothing AndAlso clnNode IsNot Nothing Then
                        '-- put lower case to compare
                        strCompare = CType(clnNode.DataValue, String).ToLower.Trim
                        Select Case strCompare
                            Case "custom"
                                Me.m_RptType = strCompare
                            Case Else
                                Me.m_RptType = "column"
                        End Select
                    End If
                End If
            End With
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                If clsSearch.ErrorException Is Nothing And Me.m_XMLList.ErrorException Is Nothing Then
                    Call Me.ClassErrorHandle(ex, "GettingReportTypeFromList")
                ElseIf clsSearch.ErrorException IsNot Nothing Then
                    Me.m_ExObj = clsSearch.ErrorException
                ElseIf Me.m_XMLList.ErrorException IsNot Nothing Then
                    Me.m_ExObj = Me.m_XMLList.ErrorException
                End If
            End If
        Finally
            If clsSearch IsNot Nothing Then
                clsSearch.Dispose()
            End If
            clsSearch = Nothing
            csnSearch = Nothing
        End Try
    End Sub

    '-- Func: Getting Page Break List Value from List
    '--
    Private Function GetPageBreak() As Single
        ' Returns report key / report_configuration / page_break as a Single, or 0 when the node
        ' is missing or the lookup fails; PrintPage treats 0 as "use the bottom margin minus 100".
        Dim clsSearch As New CSearchList, csnSearch As CSearchNode = Nothing
        Dim clnNode As CListNode = Nothing, sngResult As Single = 0.0
        Try
            With clsSearch
                csnSearch = .InsertAtBack(Me.m_CurrRptKey, CListEnum.SearchByWhichItem.KeySearch, _
                                           CListEnum.SearchResultOption.Equal)
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack("report_configuration", CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                End If
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack("page_break", CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                End If

                If .ErrorException Is Nothing Then
                    clnNode = Me.m_XMLList.SearchNodeBySearchedList(clsSearch)
                    If Me.m_XMLList.ErrorException Is Nothing AndAlso clnNode IsNot Nothing Then
                        sngResult = CType(clnNode.DataValue, Single)
                    End If
                End If
            End With
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                If clsSearch.ErrorException Is Nothing And Me.m_XMLList.ErrorException Is Nothing Then
                    Call Me.ClassErrorHandle(ex, "GetPageBreak")
                ElseIf clsSearch.ErrorException IsNot Nothing Then
                    Me.m_ExObj = clsSearch.ErrorException
                ElseIf Me.m_XMLList.ErrorException IsNot Nothing Then
                    Me.m_ExObj = Me.m_XMLList.ErrorException
                End If
            End If
        Finally
            If clsSearch IsNot Nothing Then
                clsSearch.Dispose()
            End If
            clsSearch = Nothing
            csnSearch = Nothing
        End Try

        Return sngResult
    End Function

    '-- Func: Getting Output Printer from List
    '--
    Private Function GetPrinterFromList() As String
        ' Returns the trimmed output_printer value, or "" when the node is missing;
        ' GettingPrinterFromList checks it against the installed printers before use.
        Dim clsSearch As New CSearchList, csnSearch As CSearchNode = Nothing
        Dim clnNode As CListNode = Nothing, strResult As String = ""

        Try
            With clsSearch
                csnSearch = .InsertAtBack(Me.m_CurrRptKey, CListEnum.SearchByWhichItem.KeySearch, _
                                           CListEnum.SearchResultOption.Equal)
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack("report_configuration", CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                End If
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack("output_printer", CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                End If

                If .ErrorException Is Nothing Then
                    clnNode = Me.m_XMLList.SearchNodeBySearchedList(clsSearch)
                    If Me.m_XMLList.ErrorException Is Nothing AndAlso clnNode IsNot Nothing Then
                        strResult = CType(clnNode.DataValue, String)
                    End If
                End If
            End With
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                If clsSearch.ErrorException Is Nothing And Me.m_XMLList.ErrorException Is Nothing Then
                    Call Me.ClassErrorHandle(ex, "GetPrinterResolutionFromList")
                ElseIf clsSearch.ErrorException IsNot Nothing Then
                    Me.m_ExObj = clsSearch.ErrorException
                ElseIf Me.m_XMLList.ErrorException IsNot Nothing Then
                    Me.m_ExObj = Me.m_XMLList.ErrorException
                End If
            End If
        Finally
            If clsSearch IsNot Nothing Then
                clsSearch.Dispose()
            End If
            clsSearch = Nothing
            csnSearch = Nothing
        End Try

        Return strResult.Trim
    End Function

    '-- Func: Getting Printer Resolution From List
    '--
    Private Function GetPrinterResolutionFromList() As String
        ' Returns the trimmed printer_resolution value, or ""; GetPrinterResolution compares it
        ' with the names of the PrinterResolutionKind values.
        Dim clsSearch As New CSearchList, csnSearch As CSearchNode = Nothing
        Dim clnNode As CListNode = Nothing, strResult As String = ""

        Try
            With clsSearch
                csnSearch = .InsertAtBack(Me.m_CurrRptKey, CListEnum.SearchByWhichItem.KeySearch, _
                                           CListEnum.SearchResultOption.Equal)
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack("report_configuration", CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                End If
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack("printer_resolution", CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                End If

                If .ErrorException Is Nothing Then
                    clnNode = Me.m_XMLList.SearchNodeBySearchedList(clsSearch)
                    If Me.m_XMLList.ErrorException Is Nothing AndAlso clnNode IsNot Nothing Then
                        strResult = CType(clnNode.DataValue, String)
                    End If
                End If
            End With
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                If clsSearch.ErrorException Is Nothing And Me.m_XMLList.ErrorException Is Nothing Then
                    Call Me.ClassErrorHandle(ex, "GetPrinterResolutionFromList")
                ElseIf clsSearch.ErrorException IsNot Nothing Then
                    Me.m_ExObj = clsSearch.ErrorException
                ElseIf Me.m_XMLList.ErrorException IsNot Nothing Then
                    Me.m_ExObj = Me.m_XMLList.ErrorException
                End If
            End If
        Finally
            If clsSearch IsNot Nothing Then
                clsSearch.Dispose()
            End If
            clsSearch = Nothing
            csnSearch = Nothing
        End Try

        Return strResult.Trim
    End Function

    '-- Func: Getting Page Margin For Left, Right, Top, or Bottom
    ''-
    Private Sub GetPageMarginFromList(ByVal strMargin As String, ByRef intRtn As Integer, ByRef blnFlag As Boolean)
        ' Looks up one margin key (left_margin, right_margin, top_margin or bottom_margin) under
        ' report_configuration. blnFlag becomes True as soon as the node is found, before the
        ' Integer conversion, so a value that fails to convert still reports found while intRtn
        ' keeps its incoming value. Margins are in hundredths of an inch, as
        ' System.Drawing.Printing.Margins uses.
        Dim clsSearch As New CSearchList, csnSearch As CSearchNode = Nothing
        Dim clnNode As CListNode = Nothing, strResult As String = ""
        '--
        blnFlag = False
        Try
            With clsSearch
                csnSearch = .InsertAtBack(Me.m_CurrRptKey, CListEnum.SearchByWhichItem.KeySearch, _
                                           CListEnum.SearchResultOption.Equal)
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack("report_configuration", CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                End If
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack(strMargin, CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)

                End If
                If .ErrorException Is Nothing Then
                    clnNode = Me.m_XMLList.SearchNodeBySearchedList(clsSearch)
                    If Me.m_XMLList.ErrorException Is Nothing AndAlso clnNode IsNot Nothing Then
                        blnFlag = True
                        intRtn = CType(clnNode.DataValue, Integer)
                    End If
                End If
            End With
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                If clsSearch.ErrorException Is Nothing And Me.m_XMLList.ErrorException Is Nothing Then
                    Call Me.ClassErrorHandle(ex, "GetPaperSizeFromList")
                ElseIf clsSearch.ErrorException IsNot Nothing Then
                    Me.m_ExObj = clsSearch.ErrorException
                ElseIf Me.m_XMLList.ErrorException IsNot Nothing Then
                    Me.m_ExObj = Me.m_XMLList.ErrorException
                End If
            End If
        Finally
            If clsSearch IsNot Nothing Then
                clsSearch.Dispose()
            End If
            clsSearch = Nothing
            csnSearch = Nothing
        End Try
    End Sub

    '-- Func: Getting CALLANIX Encrypted Option from List
    '--
    Private Sub GettingCALLANIXEncryptedOptionFromList()
        ' Resets m_CALLANIXEncrypted to False, then sets it True only when callanix_encrypted is
        ' "yes", "true" or "y" in any case. The value is lowercased but not trimmed, so " yes"
        ' gives False.
        Dim clsSearch As New CSearchList, csnSearch As CSearchNode = Nothing
        Dim clnNode As CListNode = Nothing, strCompare As String = ""

        Try
            Me.m_CALLANIXEncrypted = False
            With clsSearch
                csnSearch = .InsertAtBack(Me.m_CurrRptKey, CListEnum.SearchByWhichItem.KeySearch, _
                                           CListEnum.SearchResultOption.Equal)
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack("report_configuration", CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                End If
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack("callanix_encrypted", CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                End If

                If .ErrorException Is Nothing Then
                    clnNode = Me.m_XMLList.SearchNodeBySearchedList(clsSearch)
                    If Me.m_XMLList.ErrorException Is Nothing AndAlso clnNode IsNot Nothing Then
                        '-- put lower case to compare
                        strCompare = CType(clnNode.DataValue, String).ToLower
                        Select Case strCompare
                            Case "yes", "true", "y"
                                Me.m_CALLANIXEncrypted = True
                            Case Else
                                Me.m_CALLANIXEncrypted = False
                        End Select
                    End If
                End If
            End With
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                If clsSearch.ErrorException Is Nothing And Me.m_XMLList.ErrorException Is Nothing Then
                    Call Me.ClassErrorHandle(ex, "GettingCALLANIXEncryptedOptionFromList")
                ElseIf clsSearch.ErrorException IsNot Nothing Then
                    Me.m_ExObj = clsSearch.ErrorException
                ElseIf Me.m_XMLList.ErrorException IsNot Nothing Then
                    Me.m_ExObj = Me.m_XMLList.ErrorException
                End If
            End If
        Finally
            If clsSearch IsNot Nothing Then
                clsSearch.Dispose()
            End If
            clsSearch = Nothing
            csnSearch = Nothing
        End Try
    End Sub

    '-- Getting Report Direction
    '--
    Private Function GetReportDirection() As Boolean
        ' Returns True only when paper_direction is "landscape" in any case; the value is not
        ' trimmed, so "landscape " gives False. A missing node or a failed lookup gives False
        ' (portrait). Both BeginPrint and PrintPage call it.
        Dim clnNode As CListNode = Nothing
        Dim blnReturn As Boolean
        Dim clsSearch As New CSearchList, csnSearch As CSearchNode = Nothing
        Dim strValue As String

        '--
        blnReturn = False

        strValue = ""
        Try
            With clsSearch
                csnSearch = .InsertAtBack(Me.m_CurrRptKey, CListEnum.SearchByWhichItem.KeySearch, _
                                           CListEnum.SearchResultOption.Equal)
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack("report_configuration", CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                End If
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack("paper_direction", CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                End If

                If .ErrorException Is Nothing Then
                    clnNode = Me.m_XMLList.SearchNodeBySearchedList(clsSearch)
                    If Me.m_XMLList.ErrorException Is Nothing AndAlso clnNode IsNot Nothing Then
                        strValue = CType(clnNode.DataValue, String).ToLower
                        Select Case strValue
                            Case "landscape"
                                blnReturn = True
                            Case Else
                                blnReturn = False
                        End Select
                    End If
                End If
            End With
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                If clsSearch.ErrorException Is Nothing And Me.m_XMLList.ErrorException Is Nothing Then
                    Call Me.ClassErrorHandle(ex, "GetPaperSizeFromList")
                ElseIf clsSearch.ErrorException IsNot Nothing Then
                    Me.m_ExObj = clsSearch.ErrorException
                ElseIf Me.m_XMLList.ErrorException IsNot Nothing Then
                    Me.m_ExObj = Me.m_XMLList.ErrorException
                End If
            End If
        Finally
            If clsSearch IsNot Nothing Then
                clsSearch.Dispose()
            End If
            clsSearch = Nothing
            csnSearch = Nothing
        End Try

        Return blnReturn
    End Function

    '-- Func: Getting Paper Size From List
    '--
    Private Function GetPaperSizeFromList() As String
        ' Returns the trimmed paper_size value, or "" when it is not configured.
        Dim clsSearch As New CSearchList, csnSearch As CSearchNode = Nothing
        Dim clnNode As CListNode = Nothing, strResult As String = ""

        Try
            With clsSearch
                csnSearch = .InsertAtBack(Me.m_CurrRptKey, CListEnum.SearchByWhichItem.KeySearch, _
                                           CListEnum.SearchResultOption.Equal)
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack("report_configuration", CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                End If
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack("paper_size", CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)

                End If

                If .ErrorException Is Nothing Then
                    clnNode = Me.m_XMLList.SearchNodeBySearchedList(clsSearch)
                    If Me.m_XMLList.ErrorException Is Nothing AndAlso clnNode IsNot Nothing Then
                        strResult = CType(clnNode.DataValue, String)
                    End If
                End If
            End With
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                If clsSearch.ErrorException Is Nothing And Me.m_XMLList.ErrorException Is Nothing Then
                    Call Me.ClassErrorHandle(ex, "GetPaperSizeFromList")
                ElseIf clsSearch.ErrorException IsNot Nothing Then
                    Me.m_ExObj = clsSearch.ErrorException
                ElseIf Me.m_XMLList.ErrorException IsNot Nothing Then
                    Me.m_ExObj = Me.m_XMLList.ErrorException
                End If
            End If
        Finally
            If clsSearch IsNot Nothing Then
                clsSearch.Dispose()
            End If
            clsSearch = Nothing
            csnSearch = Nothing
        End Try

        Return strResult.Trim
    End Function

    '-- Func: Setting Paper Size
    '--
    Private Sub GetPaperSize(ByRef pgSet As PageSettings)
        ' Picks the first paper size of the document's printer whose PaperName equals the
        ' configured name, ignoring case and spaces around the printer's name; for example "a4"
        ' matches "A4". No match, or no configured name, leaves pgSet.PaperSize unchanged.
        ' BeginPrint selects the printer before calling this, so the list comes from the
        ' configured printer.
        Dim strPaper As String, swPaper As PaperSize
        Try
            '--
            strPaper = GetPaperSizeFromList()
            '--
            If strPaper <> "" Then
                '--
                For Each swPaper In Me.m_pd.PrinterSettings.PaperSizes
                    If swPaper.PaperName.ToUpper.Trim = strPaper.ToUpper Then
                        pgSet.PaperSize = swPaper
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "GetPaperSize")
            End If
        End Try
    End Sub

    '-- Func: Check whether the given printer is installed on the computer
    '--
    Private Function CheckPrinterWhetherAvailable(ByVal strPrn As String) As Boolean
        ' Compares the name with each installed printer ignoring case and surrounding spaces; the
        ' loop does not stop at the first match, and an exception while enumerating returns False.
        Dim blnRtn As Boolean = False, strPrinters As String
        Try
            '-- Check if the specified printer is in the list of the programs
            '-- installed printer
            For Each strPrinters In PrinterSettings.InstalledPrinters
                If strPrinters.ToLower.Trim = strPrn.ToLower.Trim Then
                    blnRtn = True
                End If
            Next
        Catch ex As Exception
            blnRtn = False
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "CheckPrinterWhetherAvailable")
            End If
        End Try

        Return blnRtn
    End Function

    '-- Func: Setting Printer If It is Available
    '--
    Private Sub GettingPrinterFromList()
        ' Switches the document to the configured printer only when that printer is installed; an
        ' empty or unknown name keeps the system default printer.
        Dim strPrinter As String = ""
        '--
        Try
            strPrinter = GetPrinterFromList()
            If Me.CheckPrinterWhetherAvailable(strPrinter) Then
                Me.m_pd.PrinterSettings.PrinterName = strPrinter
            End If

        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "GettingPrinterFromList")
            End If
        End Try

    End Sub

    '-- Func: Setting Printer Resolution
    '--
    Private Sub GetPrinterResolution(ByRef pgSet As PageSettings)
        ' Matches the configured text against each supported resolution's Kind name,
        ' case-insensitively: "high" matches PrinterResolutionKind.High, and "custom" picks the
        ' first resolution whose Kind is Custom. No match leaves the page setting's resolution
        ' unchanged.
        Dim strResolute As String = "", prResolute As PrinterResolution
        Try
            strResolute = GetPrinterResolutionFromList()
            If strResolute <> "" Then
                For Each prResolute In Me.m_pd.PrinterSettings.PrinterResolutions
                    If prResolute.Kind.ToString.ToUpper.Trim = strResolute.ToUpper Then
                        pgSet.PrinterResolution = prResolute
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "GetPrinterResolution")
            End If
        End Try
    End Sub

    '-- Func: Getting Page Setting
    '--
    Private Sub GettingPageSettingFromList(ByRef pgSetup As PageSettings)
        '--
        GetPaperSize(pgSetup)
    End Sub

    '-- Func: Getting Printer Resolution
    '--
    Private Sub GettingPrinterResolutionFromList(ByRef pgSetting As PageSettings)
        ' Thin wrapper kept beside GettingPageSettingFromList so BeginPrint loads each setting
        ' group through one call.
        GetPrinterResolution(pgSetting)
    End Sub

    '-- Func: Getting Page Margin
    '--
    Private Sub GettingPageMarginFromList(ByRef pgSet As PageSettings)
        '-- Page Margin Info
        Dim rtnLeftMargin As Integer, rtnRightMargin As Integer
        ' Starts from a copy of the document's default margins and replaces only the sides that
        ' are configured. For example left_margin 50 with nothing else configured gives a
        ' half-inch left margin and keeps the other three defaults.
        Dim rtnTopMargin As Integer, rtnBottomMargin As Integer
        Dim blnLeft As Boolean, blnRight As Boolean, blnTop As Boolean, blnBottom As Boolean

        Try
            ' A new Margins object is built so the default settings are changed only by the single
            ' assignment to pgSet.Margins at the end.
            Dim ptMargin As New Margins(Me.m_pd.DefaultPageSettings.Margins.Left, _
                                        Me.m_pd.DefaultPageSettings.Margins.Right, _
                                        Me.m_pd.DefaultPageSettings.Margins.Top, _
                                        Me.m_pd.DefaultPageSettings.Margins.Bottom)

            Call Me.GetPageMarginFromList("left_margin", rtnLeftMargin, blnLeft)
            If blnLeft Then
                ptMargin.Left = rtnLeftMargin
            End If
            Call Me.GetPageMarginFromList("right_margin", rtnRightMargin, blnRight)
            If blnRight Then
                ptMargin.Right = rtnRightMargin
            End If
            Call Me.GetPageMarginFromList("top_margin", rtnTopMargin, blnTop)
            If blnTop Then
                ptMargin.Top = rtnTopMargin
            End If
            Call Me.GetPageMarginFromList("bottom_margin", rtnBottomMargin, blnBottom)
            If blnBottom Then
                ptMargin.Bottom = rtnBottomMargin
            End If
            pgSet.Margins = ptMargin
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "GettingPageMarginFromList")
            End If
        End Try
    End Sub

    '-- Func: Getting SQL Info
    '--
    Private Sub GetSQLInfo(ByVal strSQLSection As String, ByRef strConnect As String, _
                            ByRef strSQL As String, ByRef strConnectDBType As String)
        ' Builds the path report key / database_connection / strSQLSection / connection_type, then
        ' reuses the same path for the sibling keys connection_string and sql_statement. All three
        ' outputs are cleared first, so a missing key returns "". The database type is trimmed and
        ' lowercased, the connection string and statement only trimmed.
        Dim clsSearch As New CSearchList, csnSearch As CSearchNode = Nothing
        Dim clnNode As CListNode = Nothing

        Try
            strConnect = "" : strSQL = "" : strConnectDBType = ""
            '-- Find the sql node
            With clsSearch
                csnSearch = .InsertAtBack(Me.m_CurrRptKey, CListEnum.SearchByWhichItem.KeySearch, _
                                           CListEnum.SearchResultOption.Equal)
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack("database_connection", CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                Else
                    Me.m_ExObj = .ErrorException
                End If
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack(strSQLSection, CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                Else
                    Me.m_ExObj = .ErrorException
                End If

                '-- Get the connection database type
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack("connection_type", CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                End If
                If .ErrorException Is Nothing Then
                    clnNode = Me.m_XMLList.SearchNodeBySearchedList(clsSearch)
                    If (Me.m_XMLList.ErrorException Is Nothing AndAlso clnNode IsNot Nothing) Then
                        strConnectDBType = CType(clnNode.DataValue, String).Trim.ToLower
                    End If
                Else
                    Me.m_ExObj = .ErrorException
                End If

                '-- Get the connection string
                csnSearch = .LastNode
                csnSearch.SearchValue = "connection_string"

                clnNode = Me.m_XMLList.SearchNodeBySearchedList(clsSearch)
                If Me.m_XMLList.ErrorException Is Nothing AndAlso clnNode IsNot Nothing Then
                    strConnect = CType(clnNode.DataValue, String).Trim
                End If

                '-- Get the sql statement
                csnSearch = .LastNode
                csnSearch.SearchValue = "sql_statement"
                clnNode = Me.m_XMLList.SearchNodeBySearchedList(clsSearch)
                ' Only a failing sql_statement lookup is stored in m_ExObj here; a missing
                ' connection_string or connection_type simply leaves "".
                If Me.m_XMLList.ErrorException Is Nothing Then
                    If clnNode IsNot Nothing Then
                        strSQL = CType(clnNode.DataValue, String).Trim
                    End If
                Else
                    Me.m_ExObj = Me.m_XMLList.ErrorException
                End If
            End With
        Catch ex As System.Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "GetSQLInfo")
            End If
        Finally
            If clsSearch IsNot Nothing Then
                clsSearch.Dispose()
            End If
            clsSearch = Nothing
            csnSearch = Nothing
        End Try
    End Sub

    '-- Func: Setting Up The Breaklist(Control Break) and Total Breaklist
    '--
    Private Sub SetupBreakList()
        ' Rebuilds the break structures for the current report: the old control break list is
        ' disposed, BuildControlBreakList decides which fields break and its list is stored even
        ' when it fails, and BuildReportTotalBreakList then sets up the total nodes using that
        ' list. Errors are stored in m_ExObj before being thrown, so the catch below does not log
        ' them again.
        Dim ccbList As BuildControlBreakList = Nothing, bldList As BuildReportTotalBreakList = Nothing
        Try
            '-- Reset Control Break
            If Not Me.m_ControlBreak Is Nothing Then
                Me.m_ControlBreak.Dispose()
                Me.m_ControlBreak.HeaderNode = Nothing
            End If
            ccbList = New BuildControlBreakList(Me.m_XMLList, Me.m_CurrRptKey, Me.m_blnShowErrOnScreen, _
                                            Me.m_ErrLogFile)
            With ccbList
                .DetermineWhetherNeedControlBreak()

                Me.m_ControlBreak = .ControlBreakList
                If .ErrorException IsNot Nothing Then
                    Me.m_ExObj = .ErrorException
                    Throw .ErrorException
                End If
            End With

            '-- Next Build Total Break List
            bldList = New BuildReportTotalBreakList(Me.m_XMLList, Me.m_CurrRptKey, _
                            Me.m_ControlBreak, Me.m_blnShowErrOnScreen, Me.m_ErrLogFile)

            With bldList
                '-- Setup Total Break List
                .SetupTotalBreakList()

                ' Keeps only the first error, but throws this one in any case so the total setup
                ' does not carry on silently.
                If Me.m_ExObj Is Nothing Then Me.m_ExObj = .ErrorException
                If .ErrorException IsNot Nothing Then
                    Throw .ErrorException
                End If

            End With

        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "SetupBreakList")
            End If
        Finally
            If ccbList IsNot Nothing Then
                ccbList = Nothing
            End If
            If bldList IsNot Nothing Then
                bldList = Nothing
            End If
        End Try
    End Sub
    '-- Func: Begin to Print
    '--
    Private Sub BeginPrint(ByVal Sender As Object, ByVal ev As PrintEventArgs)
        ' Prepares one print job. Counters and the old dataset are reset so a second job, such as
        ' printing from the preview, starts again from row 0. The printer is chosen before the
        ' resolution and paper size are looked up, because both lists come from the selected
        ' printer; the break lists are built last, after the main dataset is loaded.
        Dim strOneConnect As String = "", strOneSQL As String = "", strOneSQLDBType As String = ""
        Dim rtSqlPS As ReportSQL = Nothing, blnLndScp As Boolean = False
        ' pgSetting is the document's own default page settings object; it is changed in place and
        ' assigned back after orientation is set.
        Dim pgSetting As PageSettings = Me.m_pd.DefaultPageSettings

        Try
            ' A job after an earlier error does nothing, leaving the preview or printout empty.
            If Me.m_ExObj IsNot Nothing Then
                Exit Sub
            End If

            '-- reset page
            Me.m_LineCounter = 0
            Me.m_Pages = 0
            Me.m_CurrentMainSQLRow = 0
            If Not Me.m_MainDataSet Is Nothing Then
                Me.m_MainDataSet.Dispose()
                Me.m_MainDataSet = Nothing
            End If

            '-- Load Printer From List
            Call Me.GettingPrinterFromList()

            '-- Load Printer Resolution From List
            Call Me.GettingPrinterResolutionFromList(pgSetting)

            '-- Load Page Setting from List
            Call Me.GettingPageSettingFromList(pgSetting)

            '-- Load Page Margin From List
            Call Me.GettingPageMarginFromList(pgSetting)

            '-- Load Encrypted Option
            Call Me.GettingCALLANIXEncryptedOptionFromList()

            '-- Load Report Type
            Call Me.GettingReportTypeFromList()

            '-- Load Report Break
            Call Me.GettingReportBreakFromList()

            '-- Check whether report is landscape
            blnLndScp = Me.GetReportDirection()

            ' Some printers refuse landscape; the setting then falls back to portrait instead of
            ' stopping the job.
            Try
                pgSetting.Landscape = blnLndScp
            Catch ex As Exception
                pgSetting.Landscape = False
                '-- do nothing
            End Try

            '-- Reassign page seting
            Me.m_pd.DefaultPageSettings = pgSetting

            '-- To Get Main SQL statement
            Call Me.GetSQLInfo("mainsql", strOneConnect, strOneSQL, strOneSQLDBType)
            ' strOneConnect holds the main query's connection string here, as returned by
            ' GetSQLInfo. The main query's table is added to m_MainDataSet first, so it is
            ' Tables(0) for PrintReportDetail.
            rtSqlPS = New ReportSQL(Me.m_CurrRptKey, Me.m_blnShowErrOnScreen, Me.m_ErrLogFile)
            With rtSqlPS
                .GetSQLDataSet("mainsql", strOneSQLDBType, strOneConnect, strOneSQL, Me.m_MainDataSet)
                ' A failing main query stops the job setup here; the error is stored first, so the
                ' catch does not log it a second time, and SetupBreakList is skipped.
                If .ErrorException IsNot Nothing Then
                    Me.m_ExObj = .ErrorException
                    Throw .ErrorException
                End If
            End With

            '-- Build Break List
            Me.SetupBreakList()

            '--
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "pd_BeginPrint")
            End If
        Finally
            Try
                If rtSqlPS IsNot Nothing Then
                    rtSqlPS = Nothing
                End If
            Catch ex As Exception
                '--
            End Try
        End Try
    End Sub

    '-- Func: Search the node from the searched list using report part. The searched 
    '--   key value will start from either report_break whatever runs before
    Private Sub SearchReportNode(ByVal strReportPart As String, ByRef clnNode As CListNode)
        ' Follows report key / strReportPart and returns that node, such as report_header or
        ' report_detail, or Nothing when the part is missing. Callers pass a variable holding
        ' Nothing, so a failed path build also returns Nothing.
        Dim clsSearch As New CSearchList, csnSearch As CSearchNode = Nothing

        Try
            '--
            With clsSearch
                csnSearch = .InsertAtBack(Me.m_CurrRptKey, CListEnum.SearchByWhichItem.KeySearch, _
                                           CListEnum.SearchResultOption.Equal)
                If .ErrorException Is Nothing Then
                    csnSearch = .InsertAtBack(strReportPart, CListEnum.SearchByWhichItem.KeySearch, _
                                               CListEnum.SearchResultOption.Equal)
                End If
                If .ErrorException Is Nothing Then
                    clnNode = Me.m_XMLList.SearchNodeBySearchedList(clsSearch)
                End If
            End With
        Catch ex As Exception
            clnNode = Nothing
            If Me.m_ExObj Is Nothing Then
                If clsSearch.ErrorException Is Nothing And Me.m_XMLList.ErrorException Is Nothing Then
                    Call Me.ClassErrorHandle(ex, "SearchReportNode")
                ElseIf clsSearch.ErrorException IsNot Nothing Then
                    Me.m_ExObj = clsSearch.ErrorException
                ElseIf Me.m_XMLList.ErrorException IsNot Nothing Then
                    Me.m_ExObj = Me.m_XMLList.ErrorException
                End If
            End If
            Exit Sub
        Finally
            If clsSearch IsNot Nothing Then
                clsSearch.Dispose()
            End If
            clsSearch = Nothing
            csnSearch = Nothing
        End Try
    End Sub

    '-- Func: Get The Cell Location Value for the Print Page
    '--
    Private Sub GetCellLocation(ByVal ev As PrintPageEventArgs, _
    ByVal cnNode As CListNode, ByVal yPos As Single, ByRef cstCell As TRPTCellStruct, ByRef blnIncrementLine As Boolean)

        ' Copies the geometry attributes col1, col2, row1, row2, cellheight and cellwidth of a
        ' cell node into cstCell. Non-numeric values are ignored, except that row1 containing
        ' "newline" marks the cell as starting a new line. Columns are clamped into the margin
        ' bounds and the width is cut at the right margin. Attributes that are absent leave the
        ' struct's existing values.
        Dim hsAttr As Hashtable = Nothing
        Dim sngLeft As Single = ev.MarginBounds.Left
        Dim sngRight As Single = ev.MarginBounds.Right
        Dim strNewLineMark As String = ""
        Dim intIndexOf As Integer = -999
        Dim strHash As String

        Try
            ' Reset for every cell, so only cells whose row1 says "newline" make PrintCell move
            ' down.
            blnIncrementLine = False

            hsAttr = cnNode.AttributeValue
            '-- Capture the col1(starting column coordinate) value
            If hsAttr.ContainsKey("col1") Then
                strHash = CType(hsAttr("col1"), String)
                If IsNumeric(strHash) Then
                    cstCell.CellColumn1 = CType(strHash, Single)
                    '-- doesn't allow the starting coodinate greater than its given 
                    '   left margin, if it is assigned less than left, then assign it
                    '   the left margin coodinate value
                    If cstCell.CellColumn1 < sngLeft Then
                        ' Example: with margin bounds 100 to 750, col1 = 50 becomes 100 and col1 =
                        ' 800 becomes 750.
                        cstCell.CellColumn1 = sngLeft
                    End If
                    '-- doesn't allow the starting coodinate greater than its given 
                    '-- right margin, if it is assigned greater than right, then assign
                    '-- it to be right margin coodinate value
                    If cstCell.CellColumn1 > sngRight Then
                        cstCell.CellColumn1 = sngRight
                    End If
                End If
            End If

            '-- Capture the col2(ending column coordinate) value
            If hsAttr.ContainsKey("col2") Then
                strHash = CType(hsAttr("col2"), String)
                If IsNumeric(strHash) Then
                    cstCell.CellColumn2 = CType(strHash, Single)
                    '-- doesn't allow the ending coodinate less than its given 
                    '   left margin, if it is assigned less than left, then assign it
                    '   the left margin coodinate value
                    If cstCell.CellColumn2 < sngLeft Then
                        cstCell.CellColumn2 = sngLeft
                    End If
                    '-- doesn't allow the ending coodinate greater than its given 
                    '-- right margin, if it is assigned greater than right, then assign
                    '-- it to be right margin coodinate value
                    If cstCell.CellColumn2 > sngRight Then
                        cstCell.CellColumn2 = sngRight
                    End If
                End If
            End If

            '-- Capture the row1(top row coordinate) value
            If hsAttr.ContainsKey("row1") Then
                strHash = CType(hsAttr("row1"), String)
                If IsNumeric(strHash) Then
                    cstCell.CellRow1 = CType(strHash, Single)
                Else
                    ' row1 such as "newline+2" is lowercased, the text after "+" is "2" and
                    ' IncrementLine becomes 2, so PrintCell moves down two lines. "newline" or
                    ' "newline+" leaves the mark empty, so IncrementLine keeps its value and only
                    ' NeedIncrementLine is set.
                    strHash = strHash.Trim.ToLower

                    '-- None numeric then do input parse 
                    If strHash.IndexOf("newline") >= 0 Then
                        intIndexOf = strHash.IndexOf("+")
                        ' intIndexOf + 1 never exceeds the length when "+" is found, so this takes
                        ' everything after the plus sign, which may be empty.
                        If intIndexOf >= 0 AndAlso intIndexOf + 1 <= strHash.Length Then
                            strNewLineMark = strHash.Substring(intIndexOf + 1, strHash.Length - (intIndexOf + 1))
                        End If
                        blnIncrementLine = True
                        cstCell.NeedIncrementLine = True
                        If IsNumeric(strNewLineMark) Then
                            cstCell.IncrementLine = CType(strNewLineMark, Integer)
                        End If
                    End If
                End If
            End If

            '-- Capture the row2(bottom row coordinate) value
            If hsAttr.ContainsKey("row2") Then
                strHash = CType(hsAttr("row2"), String)
                If IsNumeric(strHash) Then
                    cstCell.CellRow2 = CType(strHash, Single)
                End If
            End If

            If hsAttr.ContainsKey("cellheight") Then
                strHash = CType(hsAttr("cellheight"), String)
                If IsNumeric(strHash) Then
                    cstCell.CellHeight = CType(strHash, Single)
                End If
            End If

            '-- 
            If hsAttr.ContainsKey("cellwidth") Then
                strHash = CType(hsAttr("cellwidth"), String)
                If IsNumeric(strHash) Then
                    cstCell.CellWidth = CType(strHash, Single)
                    ' Example: right margin 750, col1 600 and cellwidth 200 give a width of 150,
                    ' ending the cell at the margin.
                    If cstCell.CellColumn1 + cstCell.CellWidth > sngRight Then
                        cstCell.CellWidth = sngRight - cstCell.CellColumn1
                    End If
                End If
            End If

        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "GetCellLocation")
            End If
        End Try
    End Sub

    '-- Get the Cell relevant value such as fontstyle, forecolor, background color
    '--
    Private Sub GetCellRelevantInfo(ByVal ev As PrintPageEventArgs, ByVal cnNode As CListNode, _
                                    ByRef cstVal As TRPTCellStruct)
        ' Walks the sibling chain from the first child of a cell node; each trimmed, lowercased
        ' key sets one cell property and unknown keys are ignored. Values are trimmed and, except
        ' for content, lowercased. A repeated key overrides the earlier one. The font is built
        ' after the loop, because font and fontsize may arrive in either order.
        Dim cnLRelation As CListNode
        Dim strFontSize As String, strFontName As String, strKey As String, strValue As String
        Dim strPrintTotal As String, strPrtSubTotal As String
        Dim strLineBefore As String, strLineAfter As String, strIsShowOnBreak As String
        Dim sngLeftMargin As Single = ev.MarginBounds.Left
        Dim sngRightMargin As Single = ev.MarginBounds.Right
        Dim strFormulaExp As String

        Try
            '--
            cnLRelation = cnNode
            While cnLRelation IsNot Nothing
                With cnLRelation
                    '-- Capture key value
                    If Not .KeyValue Is Nothing Then
                        strKey = CType(.KeyValue, String).Trim.ToLower
                    Else
                        strKey = ""
                    End If

                    '-- Capture data value
                    If Not .DataValue Is Nothing Then
                        strValue = CType(.DataValue, String).Trim
                    Else
                        strValue = ""
                    End If

                    If strKey <> "content" Then
                        strValue = strValue.ToLower
                    End If

                    Select Case strKey
                        Case "content"
                            '-- All of this only set up the value is a literal value
                            cstVal.CellContent = strValue.Trim
                        Case "content_type"
                            '  -- To let the usr use the full name or the null string or number
                            '     The implementation is used as from report_configuration  to
                            '     from report_type
                            If IsNumeric(strValue) Then
                                ' A number is cast straight to the enum; a name goes through the
                                ' enum's type converter, which accepts names in any case, so the
                                ' lowercased "text" still converts.
                                cstVal.CellContentType = CType(CType(strValue, System.Int16), _
                                                                TRPTCellEnum.CellType)
                            Else
                                cstVal.CellContentType = CType(System.ComponentModel.TypeDescriptor.GetConverter _
                                                               (GetType(TRPTCellEnum.CellType)).ConvertFromString(strValue), _
                                                               System.Int16)
                            End If
                        Case "content_justify"
                            '   -- Here to Let the usr uses the enum member to represent
                            '      The property value 
                            If IsNumeric(strValue) Then
                                cstVal.CellContentJustify = CType(CType(strValue, System.Int16), _
                                                                    TRPTCellEnum.CellJustify)
                            Else
                                cstVal.CellContentJustify = CType(System.ComponentModel.TypeDescriptor.GetConverter _
                                                (GetType(TRPTCellEnum.CellJustify)).ConvertFromString(strValue), _
                                                    System.Int16)

                            End If
                            ' Row justifications make the cell span the whole width between the
                            ' margins, overriding col1 and cellwidth from GetCellLocation, so the
                            ' text is aligned across the full row.
                            If cstVal.CellContentJustify = TRPTCellEnum.CellJustify.RowCenter _
                               Or cstVal.CellContentJustify = TRPTCellEnum.CellJustify.RowLeft _
                               Or cstVal.CellContentJustify = TRPTCellEnum.CellJustify.RowRight Then
                                cstVal.CellColumn1 = sngLeftMargin
                                cstVal.CellWidth = sngRightMargin - sngLeftMargin
                            End If

                        Case "content_format"
                            cstVal.CellContentFormat = strValue
                        Case "content_pattern"
                            cstVal.CellContentPattern = strValue

                        Case "font"
                            strFontName = strValue
                        Case "fontsize"
                            strFontSize = strValue
                        Case "foreground_color"
                            cstVal.CellForegroundColor = strValue
                        Case "background_color"
                            cstVal.CellBackgroundColor = strValue
                        Case "line_color"
                            cstVal.CellLineColor = strValue
                        Case "line_width"
                            If IsNumeric(strValue) Then
                                cstVal.CellLineWidth = CType(strValue, System.Single)
                            End If
                        ' show_onbreak is on only for an explicit yes, y, t or true; an empty
                        ' value means "no".
                        Case "show_onbreak"
                            strIsShowOnBreak = strValue.ToLower
                            Select Case strIsShowOnBreak
                                Case "yes", "y", "t", "true"
                                    cstVal.CellShowOnBreak = "yes"
                                Case Else
                                    cstVal.CellShowOnBreak = "no"
                            End Select
                        Case "line_before"
                            strLineBefore = strValue.ToLower
                            Select Case strLineBefore
                                Case "yes", "y", "t", "true"
                                    cstVal.LineBefore = "yes"
                                Case Else
                                    cstVal.LineBefore = "no"
                            End Select
                        Case "line_after"
                            strLineAfter = strValue.ToLower
                            Select Case strLineAfter
                                Case "yes", "y", "t", "true"
                                    cstVal.LineAfter = "yes"
                                Case Else
                                    cstVal.LineAfter = "no"
                            End Select
                        Case "print_subtotal"
                            strPrtSubTotal = strValue.ToLower
                            Select Case strPrtSubTotal
                                ' Unlike show_onbreak, an empty value counts as yes for
                                ' print_subtotal, print_total and formula, so writing the key with
                                ' no value switches the option on.
                                Case "yes", "y", "t", "true", ""
                                    cstVal.PrintSubTotal = "yes"
                                Case Else
                                    cstVal.PrintSubTotal = "no"
                            End Select
                        Case "print_total"
                            strPrintTotal = strValue.ToLower
                            Select Case strPrintTotal
                                Case "yes", "y", "t", "true", ""
                                    cstVal.PrintTotal = "yes"
                                Case Else
                                    cstVal.PrintTotal = "no"
                            End Select
                        Case "total_field_type"
                            cstVal.TotalFieldType = strValue
                        Case "formula"
                            strFormulaExp = strValue.ToLower
                            Select Case strFormulaExp
                                Case "yes", "y", "t", "true", ""
                                    cstVal.FormulaExpression = "yes"
                                Case Else
                                    cstVal.FormulaExpression = "no"
                            End Select
                    End Select
                End With
                cnLRelation = cnLRelation.NextNode
            End While

            ' Both strings start as Nothing, which Visual Basic compares equal to "", so no font
            ' is built when neither key appears. Example: fontsize "12" without font gives the
            ' report's default font name at size 12; a non-numeric size builds no font and the
            ' default font is used.
            If strFontName <> "" Or strFontSize <> "" Then
                If strFontName = "" Then
                    strFontName = Me.m_DefaultFontName
                End If
                If IsNumeric(strFontSize) Then
                    cstVal.CellContentFont = LanmeTro.LanmeTro.SetupFontClass(strFontName, CType(strFontSize, Integer))
                End If

            End If
        Catch ex As Exception
            ' The message names the cell id and the key being handled when the conversion failed.
            If Me.m_ExObj Is Nothing AndAlso cstVal.ErrorException Is Nothing Then
                Call Me.ClassErrorHandle(ex, "GetCellRelevantInfo" & cstVal.CellID & ": key: " & strKey)
            End If

        End Try
    End Sub

    '-- Func: Get Current Y Position
    '--
    Private Function GetCurrentYPos(ByVal ev As PrintPageEventArgs, _
                                    ByVal sngPrintedPos As Single, _
                                    ByVal pf As Font) As Single
        ' Next line position: the printed y plus the font's line height at the page graphics'
        ' resolution. Example: printed at 200 with a line height of 16 gives 216.
        Dim sngRtn As Single = 0.0
        Try
            sngRtn = sngPrintedPos + pf.GetHeight(ev.Graphics)
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "GetCurrentYPos")
            End If
        End Try
        Return sngRtn
    End Function

    '-- Func: Setup Print Rectangle For Each Cell
    '--
    Private Function SetupPrintRectangle(ByVal ev As PrintPageEventArgs, ByVal cstCell As TRPTCellStruct, _
                        ByVal CurrentPos As Single, Optional ByVal pf As Font = Nothing _
                        ) As System.Drawing.RectangleF
        ' Builds the drawing rectangle for a cell. A negative col1 throws, which logs the error
        ' and returns an empty rectangle. A negative row1 means the cell flows at CurrentPos; a
        ' zero height takes the font's line height; a zero width stays zero. Example: col1 120,
        ' row1 -999, CurrentPos 300, width 200, height 0 and a 16-unit font give (120, 300, 200,
        ' 16).
        Dim PRect As New System.Drawing.RectangleF

        Dim rtnWidth As Single = 0.0, rtnHeight As Single = 0.0
        Dim rtnTopRow As Single = 0.0, rtnLeftCol As Single = 0.0
        Try
            With cstCell
                If .CellColumn1 >= 0.0 Then
                    rtnLeftCol = .CellColumn1
                Else
                    Throw New System.Exception("No Specified Coordinate Column for the printing cell!")
                End If

                If .CellRow1 >= 0.0 Then
                    rtnTopRow = .CellRow1
                Else
                    rtnTopRow = CurrentPos
                End If

                If .CellWidth <> 0.0 Then
                    rtnWidth = .CellWidth
                End If

                If .CellHeight <> 0.0 Then
                    rtnHeight = .CellHeight
                Else
                    '-- setup the height by default font
                    rtnHeight = pf.GetHeight(ev.Graphics)
                End If

                PRect = New System.Drawing.RectangleF(rtnLeftCol, rtnTopRow, rtnWidth, rtnHeight)

            End With

        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Me.ClassErrorHandle(ex, "SetupPrintRectangle")
            End If
        End Try
        Return PRect
    End Function

    '-- Func: Determine Font Bold or Italic
    '--
    Private Sub DetermineFontFormat(ByVal strKey As String, ByRef pf As Font)
        ' Adds one named style (bold, italic, regular, strikeout or underline) to pf when its
        ' family supports it. FontStyle.Regular is 0, so "regular" changes nothing, and an unknown
        ' name keeps the style but still replaces the font. The family is read before the Try, so
        ' a pf of Nothing throws to the caller.
        Dim currentFamily As FontFamily
        Dim CurrentStyle As FontStyle
        Dim newFont As System.Drawing.Font = Nothing

        currentFamily = pf.FontFamily
        Try
            '-- start from the current font style and add the given style to it
            CurrentStyle = pf.Style
            Select Case strKey.Trim.ToLower
                Case "bold"
                    If currentFamily.IsStyleAvailable(FontStyle.Bold) Then
                        ' Styles are ORed onto the current one, so successive calls accumulate:
                        ' "bold" then "italic" yields Bold Or Italic.
                        CurrentStyle = CurrentStyle Or FontStyle.Bold
                    End If
                Case "italic"
                    If currentFamily.IsStyleAvailable(FontStyle.Italic) Then
                        CurrentStyle = CurrentStyle Or FontStyle.Italic
                    End If
                Case "regular"
                    If currentFamily.IsStyleAvailable(FontStyle.Regular) Then
                        CurrentStyle = CurrentStyle Or FontStyle.Regular
                    End If
                Case "strikeout"
                    If currentFamily.IsStyleAvailable(FontStyle.Strikeout) Then
                        CurrentStyle = CurrentStyle Or FontStyle.Strikeout
                    End If
                Case "underline"
                    If currentFamily.IsStyleAvailable(FontStyle.Underline) Then
                        CurrentStyle = CurrentStyle Or FontStyle.Underline
                    End If
            End Select

            ' pf is replaced, not changed, so a shared font such as m_DefaultFont keeps its
            ' style. Any other font was made for this cell alone and is released.
            newFont = New Font(pf.Name, pf.Size, CurrentStyle)
            If pf IsNot Me.m_DefaultFont Then pf.Dispose()
            pf = newFont
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "DetermineFontFormat")
            End If
        End Try
    End Sub

    '-- Func: check font style
    '--
    Private Sub CheckFontStyle(ByVal cstCell As TRPTCellStruct, ByRef pf As Font)
        ' Splits CellContentFormat on "+" and applies each trimmed part in order through
        ' DetermineFontFormat, then applies the text after the last plus. Example: "bold + italic"
        ' gives "bold" inside the loop and " italic" after it, which DetermineFontFormat trims. An
        ' empty format leaves pf as it is.
        Dim strCellFormat As String = "", strIndivFormat As String = ""
        Dim intIdxOfPlus As Integer = -1, intStartIdx As Integer = 0

        Try
            '--
            With cstCell
                '-- check whether font style exists
                If .CellContentFormat <> "" Then
                    strCellFormat = .CellContentFormat.Trim
                    intIdxOfPlus = strCellFormat.IndexOf("+")
                    While intIdxOfPlus >= 0
                        ' The consumed part is cut off at the end of each pass, so the next piece
                        ' always starts at index 0 and Substring(0, intIdxOfPlus) takes the text
                        ' before the next plus.
                        intStartIdx = 0
                        If intIdxOfPlus >= 0 Then
                            If intStartIdx <= intIdxOfPlus Then
                                strIndivFormat = strCellFormat.Substring(intStartIdx, intIdxOfPlus).Trim
                                '-- determine what is the text format
                                Call DetermineFontFormat(strIndivFormat, pf)
                                '--
                                If intIdxOfPlus + 1 <= strCellFormat.Length Then
                                    ' A format ending in "+" leaves "", which DetermineFontFormat
                                    ' ignores.
                                    strCellFormat = strCellFormat.Substring(intIdxOfPlus + 1, strCellFormat.Length - (intIdxOfPlus + 1))
                                Else
                                    strCellFormat = ""
                                End If
                            End If
                            intIdxOfPlus = strCellFormat.IndexOf("+")
                        End If
                    End While
                    Call DetermineFontFormat(strCellFormat, pf)
                End If
            End With
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "CheckFontStyle")
            End If
        End Try
    End Sub

    '-- Fuc: Print the ellipse base on the given parameter
    '--
    Private Sub PrintEllipse(ByVal e As Graphics, ByVal rectF As System.Drawing.RectangleF, _
                                    ByVal fgColor As Color, _
                                    ByVal bgColor As Color, _
                                    ByVal sngLineWidth As Single)
        ' Fills the ellipse first and then draws its outline, so the border sits on top of the
        ' fill; an empty background skips the fill and a zero line width skips the outline.
        Dim pen As Pen = Nothing
        Try
            pen = New Pen(fgColor, sngLineWidth)
            If Not bgColor.IsEmpty Then
                Call FillEllipseF(e, rectF, bgColor)
            End If

            If sngLineWidth > 0.0 Then
                e.DrawEllipse(pen, rectF)
            End If
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call ClassErrorHandle(ex, "PrintEllispe")
            End If
            Exit Sub
        Finally
            If pen IsNot Nothing Then
                pen.Dispose()
                pen = Nothing
            End If
        End Try
    End Sub

    '-- Fuc: Fill the ellipse base on the given parameter
    '--
    Private Sub FillEllipseF(ByVal e As Graphics, ByVal rectF As System.Drawing.RectangleF, ByVal rectColor As Color)
        ' The brush is made before the Try so the Finally can dispose it whether or not the fill
        ' succeeds.
        Dim br As SolidBrush = New SolidBrush(rectColor)

        Try
            e.FillEllipse(br, rectF)
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call ClassErrorHandle(ex, "FillEllispeF")
            End If
            Exit Sub
        Finally
            Try
                If br IsNot Nothing Then
                    br.Dispose()
                    br = Nothing
                End If
            Catch ex As Exception
                '-- do nothing
            End Try
        End Try
    End Sub

    '-- Func: Check whether the incoming string is a URL
    '--
    Private Function CheckWhetherIsURL(ByVal strIn As String) As Boolean
        Dim blnRtn As Boolean = False
        Try
            If strIn IsNot Nothing Then
                Dim strTemp As String = strIn.ToLower.Trim
                If strTemp.IndexOf("www.") >= 0 Or strTemp.IndexOf("http://") >= 0 Or _
                    strTemp.IndexOf(".com") > 0 Or strTemp.IndexOf(".net") > 0 Or _
                    strTemp.IndexOf(".org") > 0 Or strTemp.IndexOf(".biz") > 0 Or _
                    strTemp.IndexOf(".cc") > 0 Then

                    blnRtn = True
                End If
            End If
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Me.ClassErrorHandle(ex, "CheckWhetherIsURL")
            End If
        End Try

        Return blnRtn
    End Function

    '-- Func: Print Image
    '--
    Private Sub PrintImage(ByVal e As Graphics, ByVal rectF As System.Drawing.RectangleF, _
                           ByVal cstCell As TRPTCellStruct, _
                           ByVal fgColor As Color, _
                           ByVal bgColor As Color, ByVal sngLineWidth As Single)
        ' Draws an optional box, then finds the image: a local file by that name first, then a
        ' download when the text looks like a URL, and otherwise DetermineCellOutputImage. For an
        ' Image cell DetermineCellOutputValue returns the raw content, so the file name is taken
        ' as written. The image is stretched into rectF.
        Dim imgLogo As Image = Nothing, strFilName As String
        Dim wbImg As System.Net.WebClient = Nothing
        Dim MStream As System.IO.MemoryStream = Nothing

        Try
            '--
            If sngLineWidth > 0.0 Then
                '-- First check if there is the cell is the box draw first
                Call PrintBox(e, rectF, fgColor, bgColor, sngLineWidth)
            End If

            '--
            strFilName = Me.DetermineCellOutputValue(cstCell)

            '-- check whether file is exists
            If System.IO.File.Exists(strFilName) Then
                imgLogo = System.Drawing.Image.FromFile(strFilName)
            Else
                '-- check if the given name is a url name
                If Me.CheckWhetherIsURL(strFilName) Then
                    '--
                    wbImg = New System.Net.WebClient
                    ' The memory stream stays open until the Finally block, after drawing, because
                    ' an Image made from a stream needs that stream for its whole lifetime.
                    MStream = New System.IO.MemoryStream(wbImg.DownloadData(strFilName))
                    imgLogo = System.Drawing.Image.FromStream(MStream)
                End If
                ' Reached when no file exists and the text is not a URL, or the download produced
                ' no image; a failing download throws instead and skips this fallback.
                If imgLogo Is Nothing Then
                    imgLogo = Me.DetermineCellOutputImage(cstCell)
                End If
            End If

            '-- Draw Image
            If imgLogo IsNot Nothing Then
                e.DrawImage(imgLogo, rectF)
            End If

        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Me.ClassErrorHandle(ex, "PrintImage")
            End If
            Exit Sub
        Finally
            Try
                '--
                If imgLogo IsNot Nothing Then
                    imgLogo.Dispose()
                    imgLogo = Nothing
                End If
                '--
                If wbImg IsNot Nothing Then
                    wbImg.Dispose()
                    wbImg = Nothing
                End If
                '--
                If MStream IsNot Nothing Then
                    MStream.Close()
                    MStream = Nothing
                End If
            Catch ex As Exception
                '-- Do nothing
            End Try
        End Try
    End Sub

    '-- Func: Print Box base on the given parameter
    '--
    Private Sub PrintBox(ByVal e As Graphics, ByVal rectF As System.Drawing.RectangleF, _
                                    ByVal fgColor As Color, _
                                    ByVal bgColor As Color, _
                                    ByVal sngLineWidth As Single)
        ' An empty foreground colour draws a black border. The fill comes before the outline and a
        ' zero line width draws no outline, so PrintCell can use this to paint only a background.
        Dim pen As Pen = Nothing
        Dim rects() As RectangleF = {rectF}

        Try
            If fgColor.IsEmpty Then
                pen = New Pen(Color.Black, sngLineWidth)
            Else
                pen = New Pen(fgColor, sngLineWidth)
            End If

            If Not bgColor.IsEmpty Then
                Call FillRectangleF(e, rectF, bgColor)
            End If

            If sngLineWidth > 0.0 Then
                e.DrawRectangles(pen, rects)
            End If

        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call ClassErrorHandle(ex, "PrintBox")
            End If
            Exit Sub
        Finally
            Try
                If pen IsNot Nothing Then
                    pen.Dispose()
                    pen = Nothing
                End If
            Catch ex As Exception
                '-- do nothing
            End Try
        End Try
    End Sub

    Private Sub FillRectangleF(ByVal e As Graphics, ByVal rectF As System.Drawing.RectangleF, _
                                       ByVal rectColor As Color)
        ' Fills rectF with a solid colour; the brush is created before the Try so the Finally can
        ' always dispose it.
        Dim br As SolidBrush = New SolidBrush(rectColor)

        Try
            e.FillRectangle(br, rectF)
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call ClassErrorHandle(ex, "FillRectangleF")
            End If
            Exit Sub
        Finally
            Try
                If br IsNot Nothing Then
                    br.Dispose()
                    br = Nothing
                End If
            Catch ex As Exception
                '-- do nothing
            End Try
        End Try
    End Sub

    '-- Func: Emunerate and set the text alignment
    '--
    Private Function DetermineTextAlignment(ByVal emuJustify As TRPTCellEnum.CellJustify) As StringFormat
        ' Row variants align like their plain counterparts. Any other value keeps
        ' StringFormat's default alignment, Near. NoClip: Mono's print graphics place text
        ' apart from its clip rectangle, which would hide every text drawn in a rectangle.
        Dim strFmt As New StringFormat(StringFormatFlags.NoClip)
        Try
            Select Case emuJustify
                Case TRPTCellEnum.CellJustify.Left, TRPTCellEnum.CellJustify.RowLeft
                    strFmt.Alignment = StringAlignment.Near
                Case TRPTCellEnum.CellJustify.Right, TRPTCellEnum.CellJustify.RowRight
                    strFmt.Alignment = StringAlignment.Far
                Case TRPTCellEnum.CellJustify.Center, TRPTCellEnum.CellJustify.RowCenter
                    strFmt.Alignment = StringAlignment.Center
            End Select
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call ClassErrorHandle(ex, "DetermineTextAlignment")
            End If
        End Try

        Return strFmt
    End Function

    '-- Func: Determine the Special Output Image
    Private Function DetermineCellOutputImage(ByVal cstCell As TRPTCellStruct) As Image
        ' Only Image cells are resolved: the current page, row, dataset, report id, name and line
        ' counter are copied into a SpecialReportValue, which turns the cell content into an
        ' image. Other cell types return Nothing.
        Dim retImg As Image = Nothing
        Dim speRptValue As New SpecialReportValue(Me.m_XMLList, Me.m_blnShowErrOnScreen, _
                                        Me.m_ErrLogFile)
        Try
            With cstCell
                Select Case .CellContentType
                    Case TRPTCellEnum.CellType.Image
                        speRptValue.CurrentPage = Me.m_Pages
                        speRptValue.CurrentReportKey = Me.m_CurrRptKey
                        speRptValue.MainDataSetCurrentRow = Me.m_CurrentMainSQLRow
                        speRptValue.MainSQLDataSet = Me.m_MainDataSet
                        speRptValue.ReportID = Me.m_ReportID
                        speRptValue.ReportName = Me.m_ReportName
                        speRptValue.LineCounter = Me.m_LineCounter
                        speRptValue.NeedGetDBValue = False
                        retImg = speRptValue.GetImageContent(.CellContent)
                        If speRptValue.ErrorException IsNot Nothing Then
                            Me.m_ExObj = speRptValue.ErrorException
                            Throw speRptValue.ErrorException
                        End If
                End Select
            End With
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call ClassErrorHandle(ex, "DetermineCellOutputImage")
            End If
        Finally
            speRptValue = Nothing
        End Try
        Return retImg
    End Function

    '-- Func: Determine the Special output value
    '--
    Private Function DetermineCellOutputValue(ByVal cstCell As TRPTCellStruct) As String
        ' Resolves the content of Text and TextWithBox cells through SpecialReportValue using the
        ' current page, row and line state, without database lookups (NeedGetDBValue False). Other
        ' cell types return their content unchanged. On error the value is "" and the error is
        ' stored before the throw, so the catch does not log it twice.
        Dim rtString As String = ""
        Dim speRptValue As New SpecialReportValue(Me.m_XMLList, Me.m_blnShowErrOnScreen, _
                                        Me.m_ErrLogFile)

        Try
            With cstCell
                Select Case .CellContentType
                    Case TRPTCellEnum.CellType.Text, TRPTCellEnum.CellType.TextWithBox

                        speRptValue.CurrentPage = Me.m_Pages
                        speRptValue.CurrentReportKey = Me.m_CurrRptKey
                        speRptValue.MainDataSetCurrentRow = Me.m_CurrentMainSQLRow
                        speRptValue.MainSQLDataSet = Me.m_MainDataSet
                        speRptValue.ReportID = Me.m_ReportID
                        speRptValue.ReportName = Me.m_ReportName
                        speRptValue.LineCounter = Me.m_LineCounter
                        speRptValue.NeedGetDBValue = False
                        speRptValue.CurrentCell = cstCell
                        rtString = speRptValue.DetermineOutputValueLoop(.CellContent, False)

                        If speRptValue.ErrorException IsNot Nothing Then
                            Me.m_ExObj = speRptValue.ErrorException
                            Throw speRptValue.ErrorException
                        End If
                    Case Else
                        rtString = .CellContent
                End Select

            End With
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "DetermineCellOutputValue")
            End If
        End Try

        Return rtString
    End Function

    '-- Func: Print Text Based on the given rectange 
    '--
    Private Sub PrintTextContent(ByVal e As Graphics, ByRef cstCell As TRPTCellStruct, _
                                 ByVal pf As Font, ByVal PRect As System.Drawing.RectangleF, _
                                 Optional ByVal prevCell As TRPTCellStruct = Nothing)

        ' Produces the text of a cell and draws it inside PRect. Order: alignment, foreground
        ' brush, resolved value, break suppression, formula, output pattern, drawing. Each later
        ' step works on the previous step's result, so a formula sees the resolved value and the
        ' pattern sees the formula result.
        Dim br As SolidBrush = Nothing
        Dim cnRelative As CListNode = Nothing
        Dim strVal As String, strFmt As StringFormat
        Dim fm As FormulaEvaluate.FormulaEvaluate

        Try

            With cstCell
                '-- First to determine the right output value
                '-- Then should check the break value whether need to show the value label
                '-- Finally assign the output value to strVal
                '-- Determine the text alignment first
                strFmt = DetermineTextAlignment(.CellContentJustify)
                '-- Set up the forecolor
                br = New SolidBrush(WellaTor.TColorUtil.SetColorFromName(.CellForegroundColor))
                strVal = Me.DetermineCellOutputValue(cstCell)
                ' The resolved value is written back into the cell (passed ByRef), so the caller
                ' keeps it and the next row's duplicate check in PrintReportDetail compares
                ' resolved text.
                .CellContent = strVal
                '-- Here must use cstCell.cellcontent to determine whether the
                ' value has changed if it is counter then use difc
                If .CellShowOnBreak = "yes" Then
                    ' show_onbreak cells print only when CheckBreakValue allowed it for this row;
                    ' even then, a cell with no total node under report_control_break is blanked
                    ' when the previous row's same cell printed the same text. Example: region
                    ' "East" on two rows in a row prints only on the first.
                    If Not .ShowBreakValue Then
                        strVal = ""
                    Else
                        Call Me.FindOutTotalNode(cnRelative, .CellID)
                        If cnRelative Is Nothing AndAlso prevCell IsNot Nothing AndAlso prevCell.CellContent.CompareTo(strVal) = 0 Then
                            strVal = ""
                        End If
                    End If
                End If

                '-- Evaluate the formula if need to be
                If .FormulaExpression = "yes" AndAlso strVal.Trim <> "" Then
                    ' Runs only for non-blank values, so suppressed cells are never evaluated; the
                    ' result is converted back to text for the pattern and drawing.
                    fm = New FormulaEvaluate.FormulaEvaluate(strVal, Me.m_blnShowErrOnScreen, Me.m_ErrLogFile)
                    strVal = fm.Evaluate(Nothing).ToString
                End If

                '-- Apply output pattern
                If .CellContentPattern <> "" Then
                    strVal = Me.DetermineOutputPattern(strVal, .CellContentPattern)
                End If

                ' Drawn inside PRect, so the text wraps at its width.
                e.DrawString(strVal, pf, br, PRect, strFmt)
            End With
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "Overload - PrintTextContent(RectangleF)")
            End If
        Finally
            Try
                If br IsNot Nothing Then
                    br.Dispose()
                    br = Nothing
                End If
                If fm IsNot Nothing Then
                    fm = Nothing
                End If
            Catch ex As Exception
                '-- do nothing
            End Try
        End Try
    End Sub

    '-- Func: Apply the output pattern
    '--
    Private Function DetermineOutputPattern(ByVal strIn As String, _
                    ByVal strPattern As String) As String
        ' Formats strIn through the pattern, filling from the left; the result is what gets drawn.
        Dim strPt As New StringFormatPattern.StringFillPattern(strIn, strPattern, _
                            StringFormatPattern.StringFillPatternEnum.FillStringDirection.FromLeft)
        Return strPt.PatternResult
    End Function

    '-- Func: Print the text bases on the given point
    Private Sub PrintTextContent(ByVal e As Graphics, ByRef cstCell As TRPTCellStruct, _
                                 ByVal pf As Font, ByVal PrintYPos As Single, _
                     Optional ByVal prevCell As TRPTCellStruct = Nothing)

        ' Same text pipeline as the rectangle overload, but draws at a point, so the text does not
        ' wrap; PrintCell uses it for flowing cells with no row, size or box.
        Dim br As SolidBrush = Nothing
        Dim fm As FormulaEvaluate.FormulaEvaluate = Nothing
        Dim cnRelative As CListNode = Nothing
        Dim strVal As String, strFmt As StringFormat

        Try

            With cstCell
                '-- First to determine the right output value
                '-- Then should check the break value whether need to show the value label
                '-- Finally assign the output value to strVal
                '-- Determine the text alignment first
                strFmt = DetermineTextAlignment(.CellContentJustify)
                '-- Set up the forecolor
                br = New SolidBrush(WellaTor.TColorUtil.SetColorFromName(.CellForegroundColor))
                strVal = Me.DetermineCellOutputValue(cstCell)
                .CellContent = strVal
                '-- Here must use cstCell.cellcontent to determine whether the
                ' value has changed if it is counter then use difc
                If .CellShowOnBreak = "yes" Then
                    If Not .ShowBreakValue Then
                        strVal = ""
                    Else
                        Call Me.FindOutTotalNode(cnRelative, .CellID)
                        If cnRelative Is Nothing AndAlso prevCell IsNot Nothing AndAlso prevCell.CellContent.CompareTo(strVal) = 0 Then
                            strVal = ""
                        End If
                    End If
                End If

                '-- Evaluate the formula if need to be
                If .FormulaExpression = "yes" AndAlso strVal.Trim <> "" Then
                    fm = New FormulaEvaluate.FormulaEvaluate(strVal, Me.m_blnShowErrOnScreen, Me.m_ErrLogFile)
                    strVal = fm.Evaluate(Nothing).ToString
                End If

                '-- Apply output pattern
                If .CellContentPattern <> "" Then
                    strVal = Me.DetermineOutputPattern(strVal, .CellContentPattern)
                End If

                ' Alignment is relative to the point: Near starts the text at CellColumn1, Center
                ' centres it on that x and Far ends it there.
                e.DrawString(strVal, pf, br, .CellColumn1, PrintYPos, strFmt)
            End With

        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "Overload - PrintTextContent(Position)")
            End If
        Finally
            Try
                If br IsNot Nothing Then
                    br.Dispose()
                    br = Nothing
                End If
                If fm IsNot Nothing Then
                    fm = Nothing
                End If
            Catch ex As Exception
                '-- do nothing
            End Try
        End Try

    End Sub

    '-- Fuc: Print the line content base on the given parameter
    '
    Private Sub PrintContentLine(ByVal e As Graphics, ByVal LineColor As Color, ByVal Col1 As Single, _
                   ByVal Row1 As Single, ByVal Col2 As Single, ByVal Row2 As Single, ByVal LineWidth As Single)
        ' Draws one straight line with a temporary pen, which the Finally always disposes.
        Dim cpen As Pen = Nothing
        Try
            cpen = New Pen(LineColor, LineWidth)
            e.DrawLine(cpen, Col1, Row1, Col2, Row2)
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call ClassErrorHandle(ex, "PrintContentLine")
            End If
            Exit Sub
        Finally
            Try
                If cpen IsNot Nothing Then
                    cpen.Dispose()
                    cpen = Nothing
                End If
            Catch ex As Exception
                '-- do nothing
            End Try
        End Try
    End Sub

    '-- Func: Get Print Cell Field Name
    '--
    Private Sub GetPrintCellCurrentFieldAndValue(ByVal cstCell As TRPTCellStruct, _
                                                ByRef strFieldName As String, _
                                                ByRef strValue As String, _
                                                Optional ByVal blnPrintTotal As Boolean = False)
        ' Finds which break field a cell prints and its current value. For a normal Text or
        ' TextWithBox cell SpecialReportValue resolves the content and reports the referenced
        ' field name and value; other cell types leave the ByRef outputs unchanged. In total mode
        ' the cell is ignored and the head node of the control break list gives the name and its
        ' stored value, or "" when there is no list.
        Dim cnTL As CListNode = Nothing
        Dim speRptValue As New SpecialReportValue(Me.m_XMLList, Me.m_blnShowErrOnScreen, _
                                        Me.m_ErrLogFile)

        Try
            '-- No Ctrl Break over here   
            If Not blnPrintTotal Then    '--Print normal Cell here not total Or '--subtotal
                With cstCell
                    Select Case .CellContentType
                        Case TRPTCellEnum.CellType.Text, TRPTCellEnum.CellType.TextWithBox
                            With speRptValue

                                .CurrentPage = Me.m_Pages
                                .CurrentReportKey = Me.m_CurrRptKey
                                .MainDataSetCurrentRow = Me.m_CurrentMainSQLRow
                                .MainSQLDataSet = Me.m_MainDataSet
                                .ReportID = Me.m_ReportID
                                .ReportName = Me.m_ReportName
                                .CurrentCell = cstCell
                                .LineCounter = Me.m_LineCounter
                                .NeedGetDBValue = False
                                .DetermineFieldAndOutputValueLoop(cstCell.CellContent, False, strValue, strFieldName, "")

                                If Me.m_ExObj Is Nothing Then Me.m_ExObj = .ErrorException
                                If .ErrorException IsNot Nothing Then
                                    Throw .ErrorException
                                End If
                            End With
                    End Select
                End With

            Else        '--Ctrl Break total
                strFieldName = ""
                strValue = ""
                If Not Me.m_ControlBreak Is Nothing Then
                    cnTL = Me.m_ControlBreak.HeaderNode
                    If Not cnTL Is Nothing Then
                        strFieldName = CType(cnTL.KeyValue, String)
                        strValue = CType(cnTL.DataValue, String)
                    End If
                End If
            End If
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "GetPrintCellCurrentFieldAndValue")
            End If
        Finally
            Try
                If speRptValue IsNot Nothing Then
                    speRptValue = Nothing
                End If
            Catch ex As Exception
                '-- do nothing
            End Try
        End Try
    End Sub

    '-- Fucn: Check if the break column name has the later field break value should reset the show 
    '--   value to 'Y'
    '--
    Private Sub ResetShowLaterBreak(ByVal strFieldName As String)
        ' Sets needshow to "y" on every break node that comes before strFieldName in list order,
        ' stopping at that field; if the field is not in the list, every node is marked. The
        ' marked fields will show their value again on their next row.
        Dim cnTL As CListNode = Nothing
        Try
            If Not Me.m_ControlBreak Is Nothing Then
                cnTL = Me.m_ControlBreak.HeaderNode
                While Not cnTL Is Nothing
                    '
                    If cnTL.KeyValue.CompareTo(strFieldName) = 0 Then
                        Exit While
                    Else
                        '-- change the later field's needshow to be "Y" for the check
                        ' after this later field
                        cnTL.AttributeValue("needshow") = "y"
                    End If
                    cnTL = cnTL.NextNode
                End While
            End If
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "ResetShowLaterBreak")
            End If
        End Try
    End Sub

    Private Sub CheckBreakValue(ByVal strFieldName As String, ByVal strValue As String, _
                                ByVal blnPrintTotal As Boolean, ByVal blnPrePrintedBreak As Boolean, _
                                ByRef blnNeedBreak As Boolean, _
                                ByRef blnShowBreakValue As Boolean)
        ' Decides, for one row, whether a break field's value is shown and whether a subtotal
        ' break is due, updating the field's node. The attributes pagebreak, isbreak, firstprint,
        ' preprinted and needshow must exist on the node, since a missing one throws on ToLower.
        ' Example with isbreak "y" and firstprint "y": "East" shows and clears firstprint; "East"
        ' again is hidden; "West" shows and needs a break.
        Dim clsSearch As New CSearchList, csnSearch As CSearchNode = Nothing
        Dim clnNode As CListNode = Nothing
        '--
        Try
            blnShowBreakValue = False
            blnNeedBreak = False
            '--
            If Not Me.m_ControlBreak Is Nothing Then
                '-- Reset Show field needs to be opposite value
                With clsSearch
                    csnSearch = .InsertAtBack(strFieldName, CListEnum.SearchByWhichItem.KeySearch, _
                                                CListEnum.SearchResultOption.Equal)
                    If Me.m_ExObj Is Nothing Then Me.m_ExObj = .ErrorException
                    If Not .ErrorException Is Nothing Then
                        Throw .ErrorException
                    End If
                    clnNode = Me.m_ControlBreak.SearchNodeBySearchedList(clsSearch)
                    If Me.m_ExObj Is Nothing Then Me.m_ExObj = Me.m_ControlBreak.ErrorException
                    If Not Me.m_ControlBreak.ErrorException Is Nothing Then
                        Throw Me.m_ControlBreak.ErrorException
                    End If

                    If Not clnNode Is Nothing Then
                        '-- Check whether a page break has occurred as open a new page
                        If CType(clnNode.AttributeValue("pagebreak"), String).ToLower.Trim = "y" Then
                            blnShowBreakValue = True
                            clnNode.AttributeValue("pagebreak") = "n"
                        End If
                        If blnPrintTotal Then
                            ' -- here is the coding for do the control break for the page total break
                            If CType(clnNode.AttributeValue("isbreak"), String).ToLower.Trim = "y" Then
                                blnNeedBreak = True
                            End If
                            ' In total mode the stored value is cleared, so the next comparison
                            ' counts as a change.
                            clnNode.DataValue = ""
                        Else
                            '-- here is the coding for normal value break
                            If clnNode.DataValue.CompareTo(strValue) <> 0 Then
                                ' -- add counter attribute
                                If clnNode.AttributeValue.ContainsKey("addcount") Then
                                    clnNode.AttributeValue("addcount") = "y"
                                End If
                                blnShowBreakValue = True
                                clnNode.AttributeValue("needshow") = "n"
                                '-- Check whether need to break page or not
                                If CType(clnNode.AttributeValue("firstprint"), String).ToLower.Trim <> "y" Then
                                    If CType(clnNode.AttributeValue("preprinted"), String).ToLower.Trim <> "y" Then
                                        If CType(clnNode.AttributeValue("isbreak"), String).ToLower.Trim = "y" Then
                                            blnNeedBreak = True
                                        End If
                                    End If
                                Else
                                    '-- this is only happen when the content change
                                    clnNode.AttributeValue("firstprint") = "n"
                                End If
                            ElseIf Not blnPrePrintedBreak Then
                                '-- If the content value does NOT Change
                                If CType(clnNode.AttributeValue("needshow"), String).ToLower.Trim = "y" Then
                                    blnShowBreakValue = True
                                    clnNode.AttributeValue("needshow") = "n"
                                End If
                            End If

                            ' When a value shows, the fields before it are marked to show again,
                            ' so their labels repeat on the following rows.
                            If blnShowBreakValue Then
                                Call Me.ResetShowLaterBreak(strFieldName)
                            End If

                            '--
                            clnNode.DataValue = strValue
                            ' Pre-printed marks keep the next normal check from raising a second
                            ' break for a group that PerformControlBreak already closed, and
                            ' addcount lets a counter total count the new group.
                            If blnPrePrintedBreak Then
                                clnNode.AttributeValue("preprinted") = "y"
                                clnNode.AttributeValue("addcount") = "y"    ' -- reset add count attribute
                            Else
                                clnNode.AttributeValue("preprinted") = "n"
                            End If

                        End If

                    Else
                        '-- Here is only occurred for the useless break field which has not setup for the
                        '   child of report_break, after setup this value should always be true
                        blnShowBreakValue = True
                    End If

                End With
            Else
                blnShowBreakValue = True        '-- if no break list exists then always print it
            End If
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "CheckBreakValue")
            End If
        Finally
            Try
                If clsSearch IsNot Nothing Then
                    clsSearch.Dispose()
                    clsSearch = Nothing
                End If
            Catch ex As Exception
                '-- do nothing
            End Try
        End Try
    End Sub

    '-- Func: Prepare The Break Cell Content
    '--
    Private Sub PrepareBreakCellContent(ByRef cBKCell As TRPTCellStruct, _
                        ByVal cstCell As TRPTCellStruct, ByVal strFieldName As String, _
                        ByVal strValue As String)
        ' Copies cstCell into cBKCell (created when Nothing) and sets both rows to -999, which
        ' PrintCell treats as "flow at the current y", so the break label follows the printed
        ' content instead of a fixed row.
        Try
            If cBKCell Is Nothing Then
                cBKCell = New TRPTCellStruct
            End If
            '-- Set up the Cell Row1 and Cell Row2 to be less than 0
            '   This the way will not affect the control break label
            '   drawing. If the cell is already be printed, then the 
            '   later printed break will not affect the later normal
            '   print.
            cBKCell.CopyFrom(cstCell)

            '-- need to assign total label value 
            cBKCell.CellRow1 = -999.0        ' Make the Control Break Print Stay 
            cBKCell.CellRow2 = -999.0        ' Make the Control Break Print Stay 
            cBKCell.CellContent = strValue

        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call ClassErrorHandle(ex, "PrepareBreakCellContent")
            End If
        End Try
    End Sub

    '-- Func: Print Break Line
    '--
    Private Sub PrintBreakLine(ByVal Sender As Object, _
                                   ByVal ev As PrintPageEventArgs, _
                                   ByVal rNode As CListNode, _
                                   ByVal strBreakField As String, _
                                   ByVal blnBeforeBreak As Boolean, _
                                   ByVal blnPrintTotal As Boolean, _
                                   ByRef yPos As Single, _
                                   ByRef sngPrintedPos As Single, _
                                   ByRef sngLastPrintedPos As Single)

        '--
        Dim blnIncrementLine As Boolean = True, cnLoop As CListNode = rNode
        ' Draws the separator lines of a subtotal or total block from the cells under
        ' report_control_break. A cell draws when it has line_before (for blnBeforeBreak) or
        ' line_after set, and print_subtotal or print_total matches the mode. Each is forced to a
        ' Line cell and printed in mode "1", so position tracking follows the last line drawn.
        Dim strCellID As String = "", cstCell As TRPTCellStruct = Nothing
        Dim cnCell As CListNode = Nothing
        Dim blnPrintLineFlag As Boolean = False, blnOnlyOneBreak As Boolean = False, strFieldName As String = ""
        Dim strValue As String = "", blnNeedPrintBreakLine As Boolean = True

        Try
            If Not cnLoop Is Nothing Then
                cnCell = cnLoop.FirstChildNode
            End If
            Do While Not cnCell Is Nothing
                blnPrintLineFlag = False    'reset flag
                strFieldName = ""
                '-- here node key value is the cell(.*)
                strCellID = CType(cnCell.KeyValue, String).Trim
                cstCell = New TRPTCellStruct(Me.m_blnShowErrOnScreen, Me.m_ErrLogFile)
                If strCellID.IndexOf("cell") >= 0 Then
                    '--
                    ' -- determine whether the cell is visible
                    Call Me.GetCellLocation(ev, cnCell, yPos, cstCell, blnIncrementLine)

                    '-- determine the cstCell.CellID need to be print whether need to print or not
                    If Not cnCell.FirstChildNode Is Nothing Then
                        Call Me.GetCellRelevantInfo(ev, cnCell.FirstChildNode, cstCell)

                        If blnBeforeBreak Then
                            If cstCell.LineBefore = "yes" Then
                                '-- then test whether it need to store the cell value into attribute value of cnNode
                                If Not blnPrintTotal Then
                                    If cstCell.PrintSubTotal = "yes" Then
                                        blnPrintLineFlag = True
                                    End If
                                Else
                                    If cstCell.PrintTotal = "yes" Then
                                        blnPrintLineFlag = True
                                    End If
                                End If
                            End If
                        Else
                            If cstCell.LineAfter = "yes" Then
                                '-- then test whether it need to store the cell value into attribute value of cnNode
                                If Not blnPrintTotal Then
                                    If cstCell.PrintSubTotal = "yes" Then
                                        blnPrintLineFlag = True
                                    End If
                                Else
                                    If cstCell.PrintTotal = "yes" Then
                                        blnPrintLineFlag = True
                                    End If
                                End If
                            End If
                        End If

                        If blnPrintLineFlag Then
                            '-- do the check whether we need to do the control break for cell or not
                            If Not blnOnlyOneBreak Then
                                If Not blnBeforeBreak Then
                                    blnIncrementLine = True
                                Else
                                    blnIncrementLine = False
                                End If
                                blnOnlyOneBreak = True
                            End If

                            '-- Ensure the cell right end location to be assigned corectly
                            '   this is only make sure to be participate break information 
                            '   to control the Printing
                            If cstCell.CellWidth > 0 Then
                                ' Gives the line an end point: col1 100 with width 300 sets col2
                                ' to 400.
                                cstCell.CellColumn2 = cstCell.CellColumn1 + cstCell.CellWidth
                            ElseIf cstCell.CellColumn2 < 0 AndAlso cstCell.CellWidth > 0 Then
                                cstCell.CellColumn2 = cstCell.CellColumn1 + cstCell.CellWidth
                            End If
                            '-- test whether is the break should be executed
                            Call Me.GetPrintCellCurrentFieldAndValue(cstCell, strFieldName, strValue, _
                                                                    blnPrintTotal)
                            '-- the break will be printed only when according break field
                            ' is before the given strBreakField
                            If Not blnPrintTotal Then
                                ' Subtotal lines print only for cells whose field does not come
                                ' after the break field in the list; see CheckBreakFieldSeq.
                                Call Me.CheckBreakFieldSeq(strFieldName, strBreakField, blnNeedPrintBreakLine)
                            Else
                                blnNeedPrintBreakLine = True
                            End If

                            If blnNeedPrintBreakLine Then
                                ' As a Line cell with negative rows, PrintCell draws a horizontal
                                ' line at the current y.
                                cstCell.CellContentType = TRPTCellEnum.CellType.Line
                                '-- then change the break line before and after the total break value
                                Call Me.PrintCell(Sender, ev, cstCell, blnIncrementLine, yPos, _
                                                  sngPrintedPos, sngLastPrintedPos, "1")
                                blnIncrementLine = False
                            End If
                        End If
                    End If
                End If

                '-- Move the the Next cnell node 
                cnCell = cnCell.NextNode
                cstCell = Nothing
            Loop

            ' The next section starts below the lowest point drawn by these lines.
            sngPrintedPos = sngLastPrintedPos

        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "PrintBreakLine")

            End If

        End Try
    End Sub

    '-- Func: Find out the total node of the given cell (and break field) under the
    '--   report_control_break node
    Private Sub FindOutTotalNode(ByRef cFindNode As CListNode, _
                                ByVal strCellID As String, Optional ByVal strBreakField As String = Nothing)
        ' Follows report key / report_control_break / cell id and, when given, the break field,
        ' returning the total node or Nothing. Errors are stored in m_ExObj before being thrown
        ' into this method's own catch, so they are not logged there.
        Dim clsSearch As New CSearchList, csnSearch As CSearchNode = Nothing

        Try
            '-- Find the report_control_break node
            cFindNode = Nothing

            With clsSearch
                csnSearch = .InsertAtBack(Me.m_CurrRptKey, CListEnum.SearchByWhichItem.KeySearch, _
                                          CListEnum.SearchResultOption.Equal)
                If Me.m_ExObj Is Nothing Then Me.m_ExObj = .ErrorException
                If Not .ErrorException Is Nothing Then
                    Throw .ErrorException
                End If

                csnSearch = .InsertAtBack("report_control_break", CListEnum.SearchByWhichItem.KeySearch, _
                                              CListEnum.SearchResultOption.Equal)
                If Me.m_ExObj Is Nothing Then Me.m_ExObj = .ErrorException
                If Not .ErrorException Is Nothing Then
                    Throw .ErrorException
                End If

                csnSearch = .InsertAtBack(strCellID, CListEnum.SearchByWhichItem.KeySearch, _
                                          CListEnum.SearchResultOption.Equal)
                If Me.m_ExObj Is Nothing Then Me.m_ExObj = .ErrorException
                If Not .ErrorException Is Nothing Then
                    Throw .ErrorException
                End If

                If strBreakField IsNot Nothing Then
                    csnSearch = .InsertAtBack(strBreakField, CListEnum.SearchByWhichItem.KeySearch, _
                                              CListEnum.SearchResultOption.Equal)
                    If Me.m_ExObj Is Nothing Then Me.m_ExObj = .ErrorException
                    If Not .ErrorException Is Nothing Then
                        Throw .ErrorException
                    End If
                End If

                cFindNode = Me.m_XMLList.SearchNodeBySearchedList(clsSearch)
                If Me.m_ExObj Is Nothing Then Me.m_ExObj = Me.m_XMLList.ErrorException
                If Not Me.m_XMLList.ErrorException Is Nothing Then
                    Throw Me.m_XMLList.ErrorException
                End If

            End With

        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "FindOutTotalNode")
            End If

        Finally
            Try
                If clsSearch IsNot Nothing Then
                    clsSearch.Dispose()
                    clsSearch = Nothing
                End If
                csnSearch = Nothing
            Catch ex As Exception
                '-- do nothing
            End Try
        End Try
    End Sub

    Private Sub FindOutTotalBreakValue(ByVal strCellID As String, ByVal strBreakField As String, _
                                ByRef strResult As String)
        ' Reads and resets a subtotal: the stored value is returned and the node set to "0", so
        ' the next group starts from zero. Example: a node holding "1250.5" returns "1250.5" and
        ' then holds "0".
        Dim cFindNode As CListNode = Nothing
        Try
            strResult = ""
            '-- Here search the break value which will print out and then assign 0 to the 
            ' break value
            Call Me.FindOutTotalNode(cFindNode, strCellID, strBreakField)
            If Not cFindNode Is Nothing Then
                strResult = CType(cFindNode.DataValue, String)
                cFindNode.DataValue = "0"
            End If
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "FindOutTotalBreakValue")
            End If
        End Try
    End Sub

    '-- Func: Check Whether The Break Field in The Printing Cell Should Be
    Private Sub CheckBreakFieldSeq(ByVal strFieldName As String, ByVal strBreakField As String, _
                            ByRef blnRtn As Boolean)
        ' Scans the break list from its head and stops at strFieldName; if strBreakField was
        ' passed before it, blnRtn becomes False. Example with list [region, city]: field city for
        ' break region gives False; field region for break city, an equal field, or a field not in
        ' the list give True. With no break list the exception leaves blnRtn True.
        Dim cbreak As CListNode = Nothing, blnFound As Boolean = False, blnFound2 As Boolean = False

        '--
        Try
            '-- Here check the seq is from top to bottom
            blnRtn = True
            cbreak = Me.m_ControlBreak.HeaderNode
            While Not cbreak Is Nothing And Not blnFound
                With cbreak
                    '--
                    If (CStr(.KeyValue).CompareTo(strFieldName) = 0) Then
                        blnFound = True
                        Exit While
                    ElseIf (CStr(.KeyValue).CompareTo(strBreakField) = 0) Then
                        blnFound2 = True
                    End If
                    cbreak = .NextNode
                End With
            End While
            '--
            If blnFound And blnFound2 Then
                blnRtn = False
            End If
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "CheckBreakFieldSeq")
            End If
        End Try
    End Sub

    '-- Func: Print All Total and Sub-Total Line
    Private Sub PrintTotalFigure(ByVal Sender As Object, _
                                   ByVal ev As PrintPageEventArgs, _
                                   ByVal rNode As CListNode, _
                                   ByVal strBreakField As String, _
                                   ByVal blnPrinttotal As Boolean, _
                                   ByRef yPos As Single, _
                                   ByRef sngPrintedPos As Single, _
        ByRef sngLastPrintedPos As Single)

        '--
        Dim blnNeedPrint As Boolean
        ' Prints the subtotal or grand total figures: each report_control_break cell with
        ' print_subtotal (or print_total in total mode) set and a suitable field gets its
        ' accumulated value for strBreakField, which is reset to zero, and is printed as text in
        ' mode "1". The first printed cell starts a new row; later cells share it.
        Dim blnIncrementLine As Boolean = True, cnLoop As CListNode = rNode
        Dim cstCell As TRPTCellStruct = Nothing, cnCell As CListNode = Nothing
        Dim blnPrintFlag As Boolean = False, blnOnlyOne As Boolean
        Dim strCellID As String, strCtrlFldName As String = ""
        Dim strTotalValue As String, strValue As String

        Try
            '--
            If Not cnLoop Is Nothing Then
                cnCell = cnLoop.FirstChildNode
            End If
            blnOnlyOne = False
            Do While Not cnCell Is Nothing
                '-- Reset PrintFlag
                strCtrlFldName = ""
                blnPrintFlag = False
                strCellID = CType(cnCell.KeyValue, String).Trim
                cstCell = New TRPTCellStruct(Me.m_blnShowErrOnScreen, Me.m_ErrLogFile)
                cstCell.CellID = strCellID
                If strCellID.IndexOf("cell") >= 0 Then
                    '-- determine whether the cell is visible
                    Call Me.GetCellLocation(ev, cnCell, yPos, cstCell, blnIncrementLine)

                    '-- determine the cstCell.CellID need to be print whether need to print or not
                    If Not cnCell.FirstChildNode Is Nothing Then
                        Call Me.GetCellRelevantInfo(ev, cnCell.FirstChildNode, cstCell)
                        '-- then test whether it need to store the cell value into attribute value of cnNode
                        If blnPrinttotal Then
                            If cstCell.PrintTotal = "yes" Then
                                blnPrintFlag = True
                            End If
                        Else
                            If cstCell.PrintSubTotal = "yes" Then
                                blnPrintFlag = True
                            End If
                        End If
                        If blnPrintFlag Then

                            ' Only the first printed figure starts a new line; after each print
                            ' blnIncrementLine is False so the other figures stay on that row.
                            If Not blnOnlyOne Then
                                blnIncrementLine = True
                                blnOnlyOne = True
                            End If
                            Call Me.GetPrintCellCurrentFieldAndValue(cstCell, strCtrlFldName, _
                                                                     strValue, blnPrinttotal)
                            If Not blnPrinttotal Then
                                Call Me.CheckBreakFieldSeq(strCtrlFldName, strBreakField, blnNeedPrint)
                            Else
                                blnNeedPrint = True
                            End If

                            If blnNeedPrint Then
                                '-- then change the break line before and after the total break value
                                Call Me.FindOutTotalBreakValue(strCellID, strBreakField, strTotalValue)
                                cstCell.CellContent = strTotalValue
                                cstCell.CellContentType = TRPTCellEnum.CellType.Text
                                Call Me.PrintCell(Sender, ev, cstCell, blnIncrementLine, yPos, _
                                                  sngPrintedPos, sngLastPrintedPos, "1")
                                blnIncrementLine = False
                            End If
                        End If
                    End If
                End If

                '-- Move the the Next cnell node 
                cnCell = cnCell.NextNode
                cstCell = Nothing
            Loop

            sngPrintedPos = sngLastPrintedPos
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "PrintTotalFigure")
            End If
        End Try

    End Sub

    '-- Func: Print the control break total
    Private Sub PrintTotalBreak(ByVal Sender As Object, _
                                ByVal ev As PrintPageEventArgs, _
                                ByVal strFieldName As String, _
                                ByVal strValue As String, _
                                ByVal cstCell As TRPTCellStruct, _
                                ByVal blnPrintTotal As Boolean, _
                                ByRef yPos As Single, _
                                ByRef sngPrintedPos As Single, _
                                ByRef sngLastPrintedPos As Single)

        ' Prints one subtotal block for a break field: a line before, the figures, then a line
        ' after, all from the report_control_break cells. Column reports then add one default-font
        ' line of space after every block except the grand total. Example: printed at 500 with a
        ' 16-unit line gives 516, and the last printed position is raised to 516 if it was lower.
        Dim cnTotalCell As TRPTCellStruct = Nothing
        Dim cbkCell As CListNode = Nothing

        Try

            '-- before this step,the break field value has already be searched
            Call Me.SearchReportNode("report_control_break", cbkCell)
            '-- First print the break line for this point
            Call Me.PrintBreakLine(Sender, ev, cbkCell, strFieldName, True, blnPrintTotal, yPos, _
                                  sngPrintedPos, sngLastPrintedPos)

            '-- Second print the total break value
            Call Me.PrintTotalFigure(Sender, ev, cbkCell, strFieldName, blnPrintTotal, yPos, _
                                    sngPrintedPos, sngLastPrintedPos)

            '-- finally print another line to indicate as the break
            Call Me.PrintBreakLine(Sender, ev, cbkCell, strFieldName, False, blnPrintTotal, yPos, _
                                  sngPrintedPos, sngLastPrintedPos)

            If strFieldName <> cstrTotalElementName AndAlso Me.m_RptType = "column" Then
                sngPrintedPos = sngPrintedPos + (1 * Me.m_DefaultFont.GetHeight(ev.Graphics))
                If sngLastPrintedPos.CompareTo(sngPrintedPos) < 0 Then
                    sngLastPrintedPos = sngPrintedPos
                End If
            End If


        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "PrintTotalBreak")
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Prints the report_detail cells that come before cstCell's id, in list order, stopping at the
    ''' matching cell without printing it. Mode "2" tracks positions like a normal row and makes
    ''' PerformControlBreak skip subtotals.
    ''' </summary>
    Private Sub PrintBackPreviousCell(ByVal Sender As Object, _
                        ByVal ev As PrintPageEventArgs, _
                        ByVal cstCell As TRPTCellStruct, _
                        ByRef yPos As Single, _
                        ByRef sngPrintedPos As Single, _
                        ByRef sngLastPrintedPos As Single)

        Dim cnDetailNode As CListNode = Nothing, cnCell As CListNode = Nothing
        Dim cstRptCell As TRPTCellStruct = Nothing, strCellID As String
        Dim blnIncrementLine As Boolean = False

        '--
        Try
            Call Me.SearchReportNode("report_detail", cnDetailNode)
            If Not cnDetailNode Is Nothing Then
                cnCell = cnDetailNode.FirstChildNode
            End If

            While Not cnCell Is Nothing

                strCellID = CType(cnCell.KeyValue, String).Trim
                If strCellID = cstCell.CellID Then
                    Exit Sub
                End If
                cstRptCell = New TRPTCellStruct(Me.m_blnShowErrOnScreen, Me.m_ErrLogFile)
                If strCellID.IndexOf("cell") >= 0 Then
                    Call Me.GetCellLocation(ev, cnCell, yPos, cstRptCell, blnIncrementLine)
                    If Not cnCell.FirstChildNode Is Nothing Then
                        Call Me.GetCellRelevantInfo(ev, cnCell.FirstChildNode, cstRptCell)
                        Call Me.PrintCell(Sender, ev, cstRptCell, blnIncrementLine, yPos, _
                               sngPrintedPos, sngLastPrintedPos, "2")
                    End If

                End If
                If Not cstRptCell Is Nothing Then
                    cstRptCell = Nothing
                End If

                cnCell = cnCell.NextNode
            End While

        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "PrintBackPreviousCell")
            End If

        End Try
    End Sub

    '-- Func: Test the control break procedures
    Private Sub PerformControlBreak(ByVal Sender As Object, ByVal ev As PrintPageEventArgs, _
                                    ByVal cstCell As TRPTCellStruct, ByVal blnPrintTotal As Boolean, _
                                    ByRef yPos As Single, _
                                    ByRef sngPrintedPos As Single, _
                                    ByRef sngLastPrintedPos As Single, _
                                    ByRef blnShowBreakValue As Boolean, _
                                    Optional ByVal strPrintingTotal As String = "1")

        ' Runs the control break logic around one detail cell, or closes all groups at the end of
        ' the report. In detail mode it checks the cell's break field and, on a break, prints the
        ' subtotals of every break field from the list head up to that field, then adds the cell's
        ' value to the totals. In total mode it prints every break field's subtotal and then the
        ' grand total.
        Dim cnBreak As CListNode = Nothing, strBfrNextFldName As String = "", strBfrNextValue As String = ""
        Dim strFieldName As String = "", strValue As String = ""
        Dim blnNeedBreak As Boolean = False, blnBreakNext As Boolean
        Dim blnPreBreak As Boolean
        Dim blnStopFlag As Boolean = False, blnLastBreak As Boolean

        Try
            If Not blnPrintTotal Then
                '-- First identify the cell content and value
                Call Me.GetPrintCellCurrentFieldAndValue(cstCell, strFieldName, strValue, blnPrintTotal)

                ' -- Check whether need break or not
                Call Me.CheckBreakValue(strFieldName, strValue, blnPrintTotal, False, blnNeedBreak, _
                                        blnShowBreakValue)

                ' Mode "2" only updates the break state and totals; no subtotal is printed.
                If strPrintingTotal <> "2" Then     '-- it is not for print back the previous detail value
                    '-- then is to set up break and break content
                    If blnNeedBreak Then
                        If Not Me.m_ControlBreak Is Nothing Then
                            cnBreak = Me.m_ControlBreak.HeaderNode
                            While Not cnBreak Is Nothing And Not blnStopFlag
                                If CStr(cnBreak.AttributeValue("isbreak")) = "y" Then
                                    '-- check whether the node is the last one
                                    '   if it is not then assign it to be false
                                    If Not cnBreak.NextNode Is Nothing Then
                                        blnLastBreak = False
                                    Else
                                        blnLastBreak = True
                                    End If
                                    strBfrNextFldName = CType(cnBreak.KeyValue, String)

                                    '-- first update the before break content
                                    If cnBreak.KeyValue.CompareTo(strFieldName) = 0 Then
                                        '-- reach the current break field
                                        blnStopFlag = True
                                        strBfrNextValue = strValue
                                    Else
                                        ' Outer fields before the current one also close their
                                        ' groups here; checking them in pre-printed mode stores
                                        ' their current value so their own next check does not
                                        ' break a second time.
                                        strBfrNextValue = CType(cnBreak.DataValue, String)
                                        '-- if the content value is changed NOR need to print
                                        '   should be break earlier
                                        Call Me.CheckBreakValue(strBfrNextFldName, strBfrNextValue, _
                                                                False, True, blnBreakNext, blnPreBreak)
                                    End If

                                    '-- Then to print the content
                                    Call Me.PrintTotalBreak(Sender, ev, strBfrNextFldName, strBfrNextValue, _
                                                            cstCell, blnLastBreak, yPos, _
                                                                sngPrintedPos, sngLastPrintedPos)
                                End If
                                cnBreak = cnBreak.NextNode
                            End While
                        End If
                    End If
                End If
            Else
                If Not Me.m_ControlBreak Is Nothing Then
                    cnBreak = Me.m_ControlBreak.HeaderNode
                End If
                While Not cnBreak Is Nothing
                    '-- check only break field can the program go through here
                    If CStr(cnBreak.AttributeValue("isbreak")) = "y" Then

                        '-- check whether the node is the last one
                        If Not cnBreak.NextNode Is Nothing Then
                            blnLastBreak = False
                        Else
                            blnLastBreak = True
                        End If

                        '-- first update the before break content
                        strFieldName = CStr(cnBreak.KeyValue)
                        strValue = CStr(cnBreak.DataValue)

                        '-- Then to print the content
                        Call Me.PrintTotalBreak(Sender, ev, strFieldName, strValue, _
                                                cstCell, blnLastBreak, yPos, _
                                                    sngPrintedPos, sngLastPrintedPos)
                    End If

                    cnBreak = cnBreak.NextNode
                End While

                ' -- if it is for to the clear all of the total value
                '    then add the plus to the total node
                strFieldName = cstrTotalElementName
                strValue = ""
                Call PrintTotalBreak(Sender, ev, strFieldName, strValue, _
                                          cstCell, blnPrintTotal, yPos, _
                                                  sngPrintedPos, sngLastPrintedPos)
            End If

            ' Accumulation runs after the subtotals were printed and reset, so the row that opened
            ' a new group is counted in that group. Example: East's 300 is printed and reset to 0,
            ' then the West row's 50 makes West start at 50.
            If Not blnPrintTotal Then
                Call Me.PerformAccumulateTotal(cstCell.CellID, strFieldName, strValue)
            End If
        Catch ex As System.Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "PerformControlBreak")
            End If
            Exit Sub
        Finally
            Try

            Catch ex As Exception
                '-- do nothing
            End Try
        End Try
    End Sub


    '-- Func: Only Search one break field's old break value from the break list
    '--
    Private Function SearchBreakListNode(ByVal strFieldName As String, _
                                         Optional ByVal strBKValue As String = Nothing) As CListNode
        ' Returns the break list node for a field, optionally descending to a child key, or
        ' Nothing when there is no list or no match.
        Dim clsSearch As New CSearchList, csnSearch As CSearchNode = Nothing
        Dim cltBreak As CListNode = Nothing
        Try
            If Not Me.m_ControlBreak Is Nothing Then
                With clsSearch
                    csnSearch = .InsertAtBack(strFieldName, _
                                    CListEnum.SearchByWhichItem.KeySearch, _
                                    CListEnum.SearchResultOption.Equal)
                    If Me.m_ExObj Is Nothing Then Me.m_ExObj = .ErrorException
                    If .ErrorException IsNot Nothing Then
                        Throw .ErrorException
                    End If
                    '--
                    If strBKValue IsNot Nothing Then
                        csnSearch = .InsertAtBack(strBKValue, _
                                        CListEnum.SearchByWhichItem.KeySearch, _
                                        CListEnum.SearchResultOption.Equal)
                        If Me.m_ExObj Is Nothing Then Me.m_ExObj = .ErrorException
                        If .ErrorException IsNot Nothing Then
                            Throw .ErrorException
                        End If
                    End If

                    cltBreak = Me.m_ControlBreak.SearchNodeBySearchedList(clsSearch)
                    If Me.m_ExObj Is Nothing Then Me.m_ExObj = Me.m_ControlBreak.ErrorException
                    If Not Me.m_ControlBreak.ErrorException Is Nothing Then
                        Throw Me.m_ControlBreak.ErrorException
                    End If
                End With

            End If

        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "SearchBreakListNode")
            End If

        Finally
            Try
                If clsSearch IsNot Nothing Then
                    clsSearch.Dispose()
                    clsSearch = Nothing
                End If
            Catch ex As Exception
                '-- do nothing
            End Try
        End Try
        Return cltBreak
    End Function

    '-- Func: Verify Whether The Before Break Field has the same break field as the printing field
    ' then only print it out the first time
    Private Function PreviousEqualBreakField(ByVal strBKField As String, _
                                    ByVal strFieldName As String) As String
        ' Compares the positions of two break fields in the list, scanning from the head and
        ' stopping at strBKField. Returns "0" when both are the same field, "-1" when strFieldName
        ' was found at or before strBKField and differs, and "1" otherwise. Example with [region,
        ' city]: (city, region) gives "-1", (region, city) gives "1", (region, region) gives "0".
        Dim cbkList As CListNode = Nothing, blnFound As Boolean = False, blnFound2 As Boolean = False
        Dim strRtn As String = "1"
        Try
            If Not Me.m_ControlBreak Is Nothing Then
                cbkList = Me.m_ControlBreak.HeaderNode
                While Not cbkList Is Nothing
                    If CStr(cbkList.KeyValue) = strFieldName Then
                        blnFound2 = True
                    End If
                    If CStr(cbkList.KeyValue) = strBKField Then
                        blnFound = True
                        Exit While
                    End If
                    cbkList = cbkList.NextNode
                End While
            End If
            '--
            If blnFound And blnFound2 Then
                If strBKField = strFieldName Then
                    strRtn = "0"   'is Equal
                Else
                    strRtn = "-1"  'Not Equal
                End If
            End If
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "IsPreviousBreakField")
            End If
        End Try
        Return strRtn
    End Function

    '-- Func: Count for the total number of break content
    '--
    Private Function CountBreakContent(ByVal strBreakField As String) As Integer
        ' Counts the child nodes of a break field's node; 0 when the field has no node or no
        ' children.
        Dim cnRtn As Integer = 0, clnBreak As CListNode = Nothing
        Dim clnCurrent As CListNode = Nothing
        Try
            clnBreak = Me.SearchBreakListNode(strBreakField)
            If Not clnBreak Is Nothing Then
                clnCurrent = clnBreak.FirstChildNode
                cnRtn = 0
                While Not clnCurrent Is Nothing
                    cnRtn = cnRtn + 1
                    clnCurrent = clnCurrent.NextNode
                End While
            End If
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "CountBreakContent")
            End If
        End Try
        Return cnRtn
    End Function

    '-- Func: Accumulation the accummulation value for printing
    ' one of the type is counter which only add by one here...
    Private Sub AccumulationTotal(ByVal strCellID As String, ByVal strFieldName As String, _
                    ByVal strType As String, ByVal strValue As String)
        ' Adds one row's value to the subtotal node of every break field for this cell, then to
        ' its grand total node. Counter totals add 1; other types evaluate the value as a formula
        ' and add the result. Example: value "25.5" turns each "100" node into "125.5"; a blank
        ' value adds 0, and "3*4" adds 12.
        Dim cnBKNode As CListNode = Nothing, cnTotalNode As CListNode = Nothing
        Dim clnBreak As CListNode = Nothing, clnCur As CListNode = Nothing
        Dim strBKField As String = "", blnCountEt As Boolean = False
        Dim fm As FormulaEvaluate.FormulaEvaluate

        ' -- evaluate value, add the formula vlues
        fm = New FormulaEvaluate.FormulaEvaluate(Me.m_blnShowErrOnScreen, Me.m_ErrLogFile)

        Try
            If Not Me.m_ControlBreak Is Nothing Then
                clnBreak = Me.m_ControlBreak.HeaderNode
                While Not clnBreak Is Nothing
                    strBKField = CStr(clnBreak.KeyValue)

                    '-- First find out the total node correspond to the cell id and break field
                    Call Me.FindOutTotalNode(cnTotalNode, strCellID, strBKField)
                    If cnTotalNode IsNot Nothing Then
                        ' -- Should assign out the type of summation(counter) or accumulative total
                        Select Case strType.Trim.ToLower
                            Case "counter"
                                ' -- Here strFieldName has the break value as well the field name
                                clnCur = Me.SearchBreakListNode(strFieldName)
                                If clnCur IsNot Nothing Then
                                    If CType(clnCur.AttributeValue("addcount"), String) = "y" Then
                                        cnTotalNode.DataValue = (CInt(cnTotalNode.DataValue) + 1).ToString
                                    End If
                                Else
                                    cnTotalNode.DataValue = (CInt(cnTotalNode.DataValue) + 1).ToString
                                End If
                            Case Else
                                If strValue.Trim = "" Then
                                    strValue = "0"
                                End If
                                fm.FormulaExpression = strValue
                                ' An expression that the evaluator rejects adds 0 instead of
                                ' failing the whole row.
                                If fm.ErrorException IsNot Nothing Then
                                    fm.FormulaExpression = "0"
                                End If
                                cnTotalNode.DataValue = (CDbl(cnTotalNode.DataValue) + fm.Evaluate(Nothing)).ToString
                        End Select
                    End If
                    clnBreak = clnBreak.NextNode
                End While
            End If

            '-- Then just add total itself
            Call Me.FindOutTotalNode(cnTotalNode, strCellID, cstrTotalElementName)

            '--
            If cnTotalNode IsNot Nothing Then
                '-- add the report total
                Select Case strType.Trim.ToLower
                    Case "counter"
                        ' -- Here strFieldName has the break value as well the field name
                        clnCur = Me.SearchBreakListNode(strFieldName)
                        If clnCur IsNot Nothing Then
                            If CType(clnCur.AttributeValue("addcount"), String) = "y" Then
                                cnTotalNode.DataValue = (CInt(cnTotalNode.DataValue) + 1).ToString
                                ' The flag is cleared only after the grand total step, so every
                                ' break subtotal in this call still sees the same new group before
                                ' it is consumed.
                                clnCur.AttributeValue("addcount") = "n"    ' reset the add count to be n
                            End If
                        Else
                            cnTotalNode.DataValue = (CInt(cnTotalNode.DataValue) + 1).ToString
                        End If
                    Case Else
                        If strValue.Trim = "" Then
                            strValue = "0"
                        End If
                        fm.FormulaExpression = strValue
                        If fm.ErrorException IsNot Nothing Then
                            fm.FormulaExpression = "0"
                        End If
                        cnTotalNode.DataValue = (CDbl(cnTotalNode.DataValue) + fm.Evaluate(Nothing)).ToString
                End Select
            End If
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "AccumulationTotal")
            End If
        Finally
            If fm IsNot Nothing Then
                fm = Nothing
            End If
        End Try
    End Sub

    '-- Func: Perform Accumulative total
    '--
    Private Sub PerformAccumulateTotal(ByVal strCellID As String, ByVal strFieldName As String, _
                            ByVal strValue As String)
        ' Only cells with a total node under report_control_break that carries total_field_type
        ' accumulate; other cells are skipped without error.
        Dim cnTotalNode As CListNode = Nothing

        Try
            Call Me.FindOutTotalNode(cnTotalNode, strCellID)

            If Not cnTotalNode Is Nothing Then
                If Not cnTotalNode.AttributeValue Is Nothing Then
                    '-- Obtain the total field type of the cell
                    If cnTotalNode.AttributeValue.ContainsKey("total_field_type") Then
                        Dim strType As String = CType(cnTotalNode.AttributeValue("total_field_type"), String)
                        Call Me.AccumulationTotal(strCellID, strFieldName, strType, strValue)
                    End If
                End If
            End If
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "PerformAccumulateTotal")
            End If
        End Try

    End Sub

    '-- Func: Perform Printing Process base on whether it contains <newline> value
    '--   the cstBRKCell is the pass information only contains of the cell break content and value
    '--   this is input parameter not output
    Private Sub PrintCell(ByVal Sender As Object, ByVal ev As PrintPageEventArgs, ByRef cstCell As TRPTCellStruct, _
                          ByVal blnIncrementLine As Boolean, _
                          ByRef yPos As Single, ByRef sngPrintedPos As Single, _
                          ByRef sngLastPrintedPos As Single, _
                          Optional ByVal strPrintingTotal As String = "0", Optional ByVal PrevCell As TRPTCellStruct = Nothing)
        ' Draws one cell and updates the page's vertical tracking. sngPrintedPos is the y of the
        ' current row; sngLastPrintedPos is the lowest bottom printed so far. Mode "1" (totals and
        ' break lines) sets the lowest bottom directly; other modes only raise it. The line colour
        ' defaults to the foreground colour.
        Dim dlMarginLeft As Single = ev.MarginBounds.Left, dlMarginTop As Single = ev.MarginBounds.Top
        Dim dlMarginRight As Single = ev.MarginBounds.Right
        Dim PFont As Font = Me.m_DefaultFont
        Dim rtnRect As New System.Drawing.RectangleF()
        Dim sngLineWidth As Single = 1, rtnCellColor As Color = System.Drawing.Color.Empty
        Dim rtnCellLineColor As Color = System.Drawing.Color.Empty, rtnFGC As Color = System.Drawing.Color.Empty
        Dim blnPrint As Boolean = True, sngCurrentYpos As Single

        Try
            With cstCell

                If .CellBackgroundColor <> "" Then
                    rtnCellColor = TColorUtil.SetColorFromName(.CellBackgroundColor)
                Else
                    rtnCellColor = System.Drawing.Color.Empty
                End If
                If .CellForegroundColor <> "" Then
                    rtnFGC = TColorUtil.SetColorFromName(.CellForegroundColor)
                Else
                    rtnFGC = System.Drawing.Color.Empty
                End If

                If .CellLineColor <> "" Then
                    rtnCellLineColor = TColorUtil.SetColorFromName(.CellLineColor)
                Else
                    rtnCellLineColor = rtnFGC
                End If

                '--
                If blnIncrementLine Then
                    ' Starting a new line moves to the lowest printed bottom, plus extra lines for
                    ' IncrementLine above 1. Example: printed 200, last bottom 216, IncrementLine
                    ' 3 and a 16-unit default font give 216 + 32 = 248.
                    If sngPrintedPos.CompareTo(sngLastPrintedPos) < 0 Then
                        sngPrintedPos = sngLastPrintedPos
                        If .IncrementLine > 1 Then
                            sngPrintedPos = sngPrintedPos + ((.IncrementLine - 1) * Me.m_DefaultFont.GetHeight(ev.Graphics))
                        End If
                    ElseIf .IncrementLine > 1 Then
                        sngPrintedPos = sngPrintedPos + ((.IncrementLine - 1) * Me.m_DefaultFont.GetHeight(ev.Graphics))
                    End If
                End If
                ' Cells that do not start a new line are drawn at the same y as the previous cell,
                ' forming one row.
                yPos = sngPrintedPos
                '--
                Select Case .CellContentType
                    Case TRPTCellEnum.CellType.Text, TRPTCellEnum.CellType.TextWithBox
                        ' The cell font comes from font and fontsize, otherwise the report
                        ' default is used. CheckFontStyle replaces PFont with a new styled
                        ' font; the default font keeps its style, and a cell's own font is
                        ' released.
                        If .CellContentFont IsNot Nothing Then
                            PFont = .CellContentFont
                        End If

                        Call Me.CheckFontStyle(cstCell, PFont)
                        '-- Need to Set up Rectangle if Top
                        If (.CellRow1 >= 0.0) Or (.CellWidth <> 0.0) Or _
                           (.CellHeight <> 0.0) Or _
                           (.CellContentType = TRPTCellEnum.CellType.TextWithBox) Then

                            ' The rectangle path is used for an absolute row, an explicit size or
                            ' a TextWithBox cell. Only TextWithBox with a positive line width gets
                            ' a border, but PrintBox still paints a background colour for plain
                            ' text cells, before the text is drawn on top.
                            If .CellLineWidth > 0.0 And .CellContentType = TRPTCellEnum.CellType.TextWithBox Then
                                sngLineWidth = .CellLineWidth
                            Else
                                sngLineWidth = 0.0
                            End If

                            '-- Print The Text with A Box or just the text without a Box which has
                            '   the Width and Height
                            rtnRect = Me.SetupPrintRectangle(ev, cstCell, yPos, PFont)
                            Call Me.PrintBox(ev.Graphics, rtnRect, rtnCellLineColor, rtnCellColor, sngLineWidth)

                            ' then setup the rectangle drawing
                            Call Me.PrintTextContent(ev.Graphics, cstCell, PFont, rtnRect, PrevCell)
                            ' A flowing or heightless cell advances the bottom by one font line
                            ' from yPos, even when its rectangle is taller, so wrapped text can
                            ' run into the next row.
                            If (.CellHeight = 0.0) Or (.CellRow1 < 0.0) Then
                                sngCurrentYpos = Me.GetCurrentYPos(ev, yPos, PFont)
                                ' Outside mode "1" the tallest cell of a row wins: cells at y 200
                                ' with 16- and 20-unit fonts leave the bottom at 220.
                                If strPrintingTotal <> "1" Then
                                    If sngCurrentYpos.CompareTo(sngLastPrintedPos) > 0 Then
                                        sngLastPrintedPos = sngCurrentYpos
                                    End If
                                Else
                                    sngLastPrintedPos = sngCurrentYpos
                                End If
                            End If
                        Else
                            Call Me.PrintTextContent(ev.Graphics, cstCell, PFont, yPos, PrevCell)
                            sngCurrentYpos = Me.GetCurrentYPos(ev, yPos, PFont)
                            If strPrintingTotal <> "1" Then
                                If sngCurrentYpos.CompareTo(sngLastPrintedPos) > 0 Then
                                    sngLastPrintedPos = sngCurrentYpos
                                End If
                            Else
                                sngLastPrintedPos = sngCurrentYpos
                            End If
                        End If

                    Case TRPTCellEnum.CellType.Line
                        ' A line needs a non-negative col1; col2 comes from the width when it is
                        ' not positive, and the width defaults to 1. Negative rows fall back to
                        ' yPos, giving a horizontal line at the current position.
                        If .CellColumn1 >= 0.0 Then
                            If .CellWidth > 0.0 AndAlso .CellColumn2 <= 0.0 Then
                                .CellColumn2 = .CellColumn1 + .CellWidth
                            End If

                            If .CellLineWidth > 0.0 Then
                                sngLineWidth = .CellLineWidth
                            End If
                            Dim sngRow1 As Single, sngRow2 As Single
                            If .CellRow1 >= 0 Then
                                sngRow1 = .CellRow1
                            Else
                                sngRow1 = yPos
                            End If
                            If .CellRow2 >= 0 Then
                                sngRow2 = .CellRow2
                            Else
                                sngRow2 = yPos
                            End If

                            Call Me.PrintContentLine(ev.Graphics, rtnCellLineColor, .CellColumn1, _
                                                        sngRow1, _
                                                        .CellColumn2, _
                                                        sngRow2, _
                                                        sngLineWidth)
                            '-- Reset the next printed position in this case
                            'here you need to have a line width count as well
                            If .CellRow1 < 0 Then
                                ' A flowing line advances the bottom by its vertical extent plus
                                ' its width; a horizontal line at yPos with width 1 moves it down
                                ' by 1.
                                sngCurrentYpos = yPos + ((sngRow2 - sngRow1) + sngLineWidth)
                                If strPrintingTotal <> "1" Then
                                    If sngLastPrintedPos.CompareTo(sngCurrentYpos) < 0 Then
                                        sngLastPrintedPos = sngCurrentYpos
                                    End If
                                Else
                                    sngLastPrintedPos = sngCurrentYpos
                                End If
                            End If
                        End If
                    Case TRPTCellEnum.CellType.Box
                        ' Boxes with no width and no height are skipped. A flowing box advances
                        ' the bottom by height plus line width: yPos 300, height 40 and width 2
                        ' give 342.
                        If .CellWidth <> 0 Or .CellHeight <> 0 Then

                            rtnRect = Me.SetupPrintRectangle(ev, cstCell, yPos, PFont)

                            If .CellLineWidth > 0.0 Then
                                sngLineWidth = .CellLineWidth
                            Else
                                sngLineWidth = 0.0
                            End If

                            Call Me.PrintBox(ev.Graphics, rtnRect, rtnCellLineColor, rtnCellColor, sngLineWidth)
                            '-- Reset the next printed position in this case
                            If .CellRow1 < 0.0 Then
                                sngCurrentYpos = yPos + .CellHeight + (sngLineWidth)
                                If strPrintingTotal <> "1" Then
                                    If sngLastPrintedPos.CompareTo(sngCurrentYpos) < 0 Then
                                        sngLastPrintedPos = sngCurrentYpos
                                    End If
                                Else
                                    sngLastPrintedPos = sngCurrentYpos
                                End If
                            End If
                        End If
                    Case TRPTCellEnum.CellType.Ellipse
                        ' Same sizing and advance rules as the box, drawn with PrintEllipse.
                        If .CellWidth <> 0 Or .CellHeight <> 0 Then

                            rtnRect = Me.SetupPrintRectangle(ev, cstCell, yPos, PFont)

                            If .CellLineWidth > 0.0 Then
                                sngLineWidth = .CellLineWidth
                            Else
                                sngLineWidth = 0.0
                            End If

                            Call Me.PrintEllipse(ev.Graphics, rtnRect, rtnCellLineColor, rtnCellColor, sngLineWidth)
                            '-- Reset the next printed position in this case
                            If .CellRow1 < 0.0 Then
                                sngCurrentYpos = yPos + .CellHeight + (sngLineWidth)
                                If strPrintingTotal <> "1" Then
                                    If sngLastPrintedPos.CompareTo(sngCurrentYpos) < 0 Then
                                        sngLastPrintedPos = sngCurrentYpos
                                    End If
                                Else
                                    sngLastPrintedPos = sngCurrentYpos
                                End If
                            End If
                        End If
                    Case TRPTCellEnum.CellType.Image
                        '-- Printing Image Should Indicate the width and height and only the left corner 
                        '   coodination is set up 
                        rtnRect = Me.SetupPrintRectangle(ev, cstCell, yPos, PFont)
                        If .CellLineWidth > 0.0 Then
                            sngLineWidth = .CellLineWidth
                        Else
                            sngLineWidth = 0.0
                        End If

                        Call Me.PrintImage(ev.Graphics, rtnRect, cstCell, rtnCellLineColor, rtnCellColor, sngLineWidth)
                        '-- here should keep the white square size
                        If .CellRow1 < 0.0 Then
                            sngCurrentYpos = yPos + .CellHeight + (sngLineWidth)
                            If strPrintingTotal <> "1" Then
                                If sngLastPrintedPos.CompareTo(sngCurrentYpos) < 0 Then
                                    sngLastPrintedPos = sngCurrentYpos
                                End If
                            Else
                                sngLastPrintedPos = sngCurrentYpos
                            End If
                        End If
                End Select

            End With
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "PrintCell")
            End If
        Finally
            ' Fonts made for this cell are released; the report's default font is kept.
            If PFont IsNot Me.m_DefaultFont Then PFont.Dispose()
        End Try
    End Sub

    '-- Func: Print Report Header on the given coordinate
    Private Sub PrintReportHeader(ByVal Sender As Object, ByVal ev As PrintPageEventArgs, _
                 ByRef yPos As Single, ByRef sngPrintedPos As Single)
        ' Prints the cells under report_header in order. sngStartYPos begins at the incoming
        ' printed position and collects the lowest bottom, which becomes the new printed position,
        ' so the next section starts below the header. PrintPage calls this on every page, so the
        ' header repeats on each page.
        Dim clList As CList = Nothing, cnRptHeader As CListNode = Nothing
        Dim cstHeader As TRPTCellStruct = Nothing, dlMarginLeft As Single = ev.MarginBounds.Left
        Dim cnCell As CListNode = Nothing, dlMarginTop As Single = ev.MarginBounds.Top
        Dim blnIncrementLine As Boolean = False, sngStartYPos As Single = sngPrintedPos
        Dim strCellID As String

        Try
            '-- find the header node start label
            Call Me.SearchReportNode("report_header", cnRptHeader)

            ' -- get the first child node
            If Not cnRptHeader Is Nothing Then
                cnCell = cnRptHeader.FirstChildNode
            End If
            Do While Not cnCell Is Nothing
                strCellID = CType(cnCell.KeyValue, String).Trim
                cstHeader = New TRPTCellStruct(Me.m_blnShowErrOnScreen, Me.m_ErrLogFile)
                If strCellID.IndexOf("cell") >= 0 Then
                    '--
                    ' -- determine whether the cell is visible
                    Call Me.GetCellLocation(ev, cnCell, yPos, cstHeader, blnIncrementLine)
                    If Not cnCell.FirstChildNode Is Nothing Then
                        Call Me.GetCellRelevantInfo(ev, cnCell.FirstChildNode, cstHeader)
                        Call Me.PrintCell(Sender, ev, cstHeader, blnIncrementLine, yPos, sngPrintedPos, _
                                            sngStartYPos)
                    End If
                End If
                cnCell = cnCell.NextNode
            Loop

            sngPrintedPos = sngStartYPos
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "PrintReportHeader")
            End If
        End Try
    End Sub

    '-- Func: Set control break flag when detail record roller to next page
    '--
    Private Sub SetControlBreakFlag()
        ' Marks every break node that has a pagebreak attribute, so CheckBreakValue shows each
        ' group value again on the first row of the new page.
        Dim cnList As CListNode = Nothing
        Try
            If Not Me.m_ControlBreak Is Nothing Then
                cnList = Me.m_ControlBreak.HeaderNode
                While Not cnList Is Nothing
                    With cnList
                        If Not .AttributeValue Is Nothing Then
                            If .AttributeValue.ContainsKey("pagebreak") Then
                                .AttributeValue("pagebreak") = "y"
                            End If
                        End If
                        cnList = .NextNode
                    End With
                End While
            End If
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call ClassErrorHandle(ex, "SetControlBreakFlag")
            End If
        End Try
    End Sub

    '-- Func: Get all the sub sql dataset
    '--
    Private Sub GetAllSubSQLDataSet()
        ' Loads every query under database_connection except mainsql into m_MainDataSet. SQL
        ' placeholders are resolved with database lookups (NeedGetDBValue True) against the
        ' current main row, so sub-queries follow that row. PrintPage calls it once per page and
        ' PrintReportDetail once per row. Without a database_connection node the child lookup
        ' throws and the error is logged.
        Dim cnDBNode As CListNode = Nothing, cnParent As CListNode = Nothing
        Dim rtSqlPS As ReportSQL = Nothing, speRptValue As SpecialReportValue = Nothing
        Dim strSqlDBType As String, strSqlConn As String, strSqlStatement As String
        Dim strCurrSubSQLName As String

        Try

            Call Me.SearchReportNode("database_connection", cnParent)
            cnDBNode = cnParent.FirstChildNode

            While Not cnDBNode Is Nothing
                If cnDBNode.KeyValue.CompareTo("mainsql") <> 0 Then
                    strCurrSubSQLName = CType(cnDBNode.KeyValue, String)
                    Call Me.GetSQLInfo(strCurrSubSQLName, strSqlConn, strSqlStatement, strSqlDBType)

                    If speRptValue Is Nothing Then
                        speRptValue = New SpecialReportValue(Me.m_XMLList, Me.m_blnShowErrOnScreen, _
                                        Me.m_ErrLogFile)
                    End If
                    With speRptValue
                        .CurrentPage = Me.m_Pages
                        .CurrentReportKey = Me.m_CurrRptKey
                        .MainDataSetCurrentRow = Me.m_CurrentMainSQLRow
                        .MainSQLDataSet = Me.m_MainDataSet
                        .LineCounter = Me.m_LineCounter
                        .ReportID = Me.m_ReportID
                        .ReportName = Me.m_ReportName
                        .NeedGetDBValue = True
                        ' The statement is rewritten with the current row's values before it
                        ' reaches ReportSQL.
                        strSqlStatement = .DetermineOutputValueLoop(strSqlStatement, True)
                        If .ErrorException IsNot Nothing Then
                            Me.m_ExObj = .ErrorException
                            Throw .ErrorException
                        End If
                    End With

                    rtSqlPS = New ReportSQL(Me.m_CurrRptKey, Me.m_blnShowErrOnScreen, _
                                                   Me.m_ErrLogFile)

                    With rtSqlPS
                        .GetSQLDataSet(strCurrSubSQLName, strSqlDBType, strSqlConn, strSqlStatement, _
                                        Me.m_MainDataSet)
                        If .ErrorException IsNot Nothing Then
                            Me.m_ExObj = .ErrorException
                            Throw .ErrorException
                        End If
                    End With
                End If

                If speRptValue IsNot Nothing Then
                    speRptValue = Nothing
                End If
                If rtSqlPS IsNot Nothing Then
                    rtSqlPS = Nothing
                End If

                cnDBNode = cnDBNode.NextNode
            End While


        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "GetAllSubSQLDataSet")
            End If
        Finally
            Try
                If speRptValue IsNot Nothing Then
                    speRptValue = Nothing
                End If

                If rtSqlPS IsNot Nothing Then
                    rtSqlPS = Nothing
                End If
            Catch ex As Exception
                '-- do nothing
            End Try
        End Try
    End Sub


    '-- Func: Search the Previous Cell list node which has the same CellID as the given
    '--    report cell node. This is used for the column 
    Private Function SearchPreviousCellList(ByVal PrevCellList As TRPTCellLinkedList, _
                            ByVal rcNode As TRPTCellListNode) As TRPTCellListNode
        ' Linear search of the previous row's cells for the same CellID; Nothing when the list is
        ' Nothing or no cell matches.
        Dim rcPrevNode As TRPTCellListNode = Nothing, blnFound As Boolean = False
        Try
            '-- Search the previous cell immediate node
            If Not PrevCellList Is Nothing Then
                rcPrevNode = PrevCellList.HeaderNode
                While (Not rcPrevNode Is Nothing) And (Not blnFound)
                    With rcPrevNode
                        If .ReportCell.CellID = rcNode.ReportCell.CellID Then
                            blnFound = True
                        Else
                            rcPrevNode = .NextNode
                        End If
                    End With
                End While
            End If

            If Not blnFound Then
                rcPrevNode = Nothing
            End If

        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "SearchPreviousCellList")

            End If
        End Try
        Return rcPrevNode
    End Function

    '-- Func: Print ReportDetail
    Private Sub PrintReportDetail(ByVal Sender As Object, _
                                  ByVal ev As PrintPageEventArgs, _
                                  ByRef yPos As Single, _
                                  ByRef sngPrintedPos As Single, _
                                  ByRef blnBK As Boolean)
        '--
        Dim blnShowBreakValue As Boolean
        ' Prints detail rows until the page limit or the last main row. Each pass raises the line
        ' counter, reloads sub-queries for the row, builds the report_detail cells, runs the
        ' control break per cell, which may print subtotals above the row, then prints the cells,
        ' passing each the previous row's same cell for duplicate suppression.
        Dim blnLoop As Boolean = True
        Dim cnDetail As CListNode = Nothing, cstCell As TRPTCellStruct = Nothing
        Dim blnIncrementLine As Boolean = False, strCellID As String
        ' Lowest bottom printed for the current row; the next row starts from it.
        Dim sngStartBreakLine As Single = sngPrintedPos
        Dim bkCellList As TRPTCellLinkedList = Nothing, prevCellList As TRPTCellLinkedList = Nothing
        Dim blnSameCellID As Boolean = False, pBKCell As TRPTCellStruct = Nothing
        Dim crcPrev As TRPTCellListNode = Nothing, crc As TRPTCellListNode = Nothing
        Dim cnCell As CListNode = Nothing

        Try
            '-- Do while to print line only when it rolls to next page
            '--
            While blnLoop
                Me.m_LineCounter = Me.m_LineCounter + 1
                blnBK = False   '-- Assign the break sign value to be false
                blnSameCellID = False
                Call Me.GetAllSubSQLDataSet()

                '-- find the child node start label
                Call Me.SearchReportNode("report_detail", cnDetail)
                If Not cnDetail Is Nothing Then
                    cnCell = cnDetail.FirstChildNode
                End If

                ' One list is reused for every row. Its nodes are handed to prevCellList at the
                ' end of each pass and its header is cleared.
                If bkCellList Is Nothing Then
                    bkCellList = New TRPTCellLinkedList
                End If

                Do While Not cnCell Is Nothing
                    strCellID = CType(cnCell.KeyValue, String).Trim
                    cstCell = New TRPTCellStruct(Me.m_blnShowErrOnScreen, Me.m_ErrLogFile)
                    If strCellID.IndexOf("cell") >= 0 Then
                        '-- determine whether the cell is visible
                        cstCell.CellID = strCellID
                        Call Me.GetCellLocation(ev, cnCell, yPos, cstCell, blnIncrementLine)
                        If Not cnCell.FirstChildNode Is Nothing Then
                            Call Me.GetCellRelevantInfo(ev, cnCell.FirstChildNode, cstCell)
                            '-- To Verify if this is a control break point
                            bkCellList.InsertAtBack(cstCell)
                            ' Breaks are handled before any cell of the row is printed, so
                            ' subtotals of the closed group appear above the new row.
                            Call Me.PerformControlBreak(Sender, ev, cstCell, False, yPos, _
                                                sngPrintedPos, sngStartBreakLine, blnShowBreakValue, "0")
                            cstCell.ShowBreakValue = blnShowBreakValue

                        End If

                    End If
                    ' -- Clear out the cstCell node
                    If cstCell IsNot Nothing Then
                        cstCell = Nothing
                    End If
                    ' -- Move the the Next cnell node 
                    cnCell = cnCell.NextNode
                Loop

                '-- Scan through the break list for value
                'If the break value is not the same then it should pass through the loop

                crc = bkCellList.HeaderNode
                While Not crc Is Nothing
                    '-- find out the previous detail cell with the same cellid as
                    '   inlist loop level node
                    pBKCell = Nothing
                    If Not prevCellList Is Nothing Then
                        crcPrev = Me.SearchPreviousCellList(prevCellList, crc)
                        pBKCell = crcPrev.ReportCell
                    End If

                    '-- Determine whether need to break 
                    blnIncrementLine = crc.ReportCell.NeedIncrementLine
                    Me.PrintCell(Sender, ev, crc.ReportCell, blnIncrementLine, yPos, _
                                 sngPrintedPos, sngStartBreakLine, "0", pBKCell)
                    crc = crc.NextNode
                End While

                '-- Here if prevCellList is nothing then create it
                '   then assign all of new bkCellList value to it
                If prevCellList Is Nothing Then
                    prevCellList = New TRPTCellLinkedList
                End If
                ' The nodes now belong to prevCellList. Clearing bkCellList's header makes the
                ' next row start a new chain instead of appending to this one.
                prevCellList.HeaderNode = bkCellList.HeaderNode
                If bkCellList IsNot Nothing Then
                    bkCellList.HeaderNode = Nothing
                End If
                '-- Find whether the start of the break is at the bottom of the page
                sngPrintedPos = sngStartBreakLine

                ' -- Check whether go out of bound
                If Me.m_RptBreak <> 0.0 Then
                    ' The page is full when the row's bottom reaches m_RptBreak; the bottom margin
                    ' is used only when m_RptBreak is 0. Example: bottom margin 1000 with no
                    ' page_break gives 900, 800 when unregistered, so a row ending at 805 breaks
                    ' the page.
                    If sngPrintedPos >= Me.m_RptBreak Then
                        blnBK = True
                    End If
                ElseIf sngPrintedPos >= ev.MarginBounds.Bottom Then
                    blnBK = True
                End If

                ' Tables(0) is the main query, loaded first in BeginPrint. With an empty table
                ' Count - 1 is -1, so the loop ends after its first pass. After the last row the
                ' totals follow on this page, even when it is full.
                If Me.m_CurrentMainSQLRow >= Me.m_MainDataSet.Tables(0).Rows.Count - 1 Then
                    blnBK = False
                    Exit Sub
                Else
                    ' The row index advances only while rows remain, so the next page starts with
                    ' the next unprinted row.
                    Me.m_CurrentMainSQLRow = Me.m_CurrentMainSQLRow + 1
                End If

                ' Marking the break nodes makes each group value reappear at the top of the next
                ' page; PrintPage then sets HasMorePages.
                If blnBK Then
                    '-- Assign control break flag
                    Call Me.SetControlBreakFlag()
                    Exit Sub
                End If
            End While

        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "PrintReportDetail")
            End If

        Finally
            Try
                If bkCellList IsNot Nothing Then
                    ' Only nodes still attached are disposed; after a complete row the header has
                    ' already passed to prevCellList.
                    bkCellList.Dispose()
                    bkCellList = Nothing
                End If
            Catch ex As Exception
                '-- do nothing
            End Try
        End Try

    End Sub

    '-- Func: Print ReportDetail Header
    Private Sub PrintReportDetailHeader(ByVal Sender As Object, ByVal ev As PrintPageEventArgs, _
                 ByRef yPos As Single, ByRef sngPrintedPos As Single)
        ' Prints the report_detail_header cells the same way as the report header, on every page,
        ' leaving the printed position at their lowest bottom.
        Dim clList As CList = Nothing, cnRptHeader As CListNode = Nothing
        Dim cnCell As CListNode = Nothing, dlMarginLeft As Single = ev.MarginBounds.Left
        Dim dlMarginTop As Single = ev.MarginBounds.Top, sngStartYPos As Single = sngPrintedPos
        Dim blnIncrementLine As Boolean = False, cstHeader As TRPTCellStruct = Nothing
        Dim strCellID As String

        Try
            '-- find the detail_header node start label
            Call Me.SearchReportNode("report_detail_header", cnRptHeader)
            ' -- get the first child node
            If Not cnRptHeader Is Nothing Then
                cnCell = cnRptHeader.FirstChildNode
                Do While Not cnCell Is Nothing
                    strCellID = CType(cnCell.KeyValue, String).Trim
                    cstHeader = New TRPTCellStruct(Me.m_blnShowErrOnScreen, Me.m_ErrLogFile)
                    If strCellID.IndexOf("cell") >= 0 Then
                        '-- determine whether the cell is visible
                        Call Me.GetCellLocation(ev, cnCell, yPos, cstHeader, blnIncrementLine)
                        If Not cnCell.FirstChildNode Is Nothing Then
                            Call Me.GetCellRelevantInfo(ev, cnCell.FirstChildNode, cstHeader)
                            Call Me.PrintCell(Sender, ev, cstHeader, blnIncrementLine, yPos, _
                                      sngPrintedPos, sngStartYPos)
                        End If
                    End If
                    cnCell = cnCell.NextNode
                Loop
            End If

            sngPrintedPos = sngStartYPos

        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "PrintReportDetailHeader")
            End If
        End Try
    End Sub

    '-- Func: Print ReportFooter
    Private Sub PrintReportFooter(ByVal Sender As Object, ByVal ev As PrintPageEventArgs, _
                 ByRef yPos As Single, ByRef sngPrintedPos As Single)
        ' Prints report_footer cells after the detail or totals, flowing from the current
        ' position, so the footer follows the content instead of sitting at the page bottom unless
        ' its rows are absolute.
        Dim clList As CList = Nothing, cnRptHeader As CListNode = Nothing
        Dim cstHeader As TRPTCellStruct = Nothing, dlMarginLeft As Single = ev.MarginBounds.Left
        Dim cnCell As CListNode = Nothing, dlMarginTop As Single = ev.MarginBounds.Top
        Dim blnIncrementLine As Boolean = False, sngStartYPos As Single = sngPrintedPos
        Dim strCellID As String

        Try
            '-- find the Footer node start label
            Call Me.SearchReportNode("report_footer", cnRptHeader)
            ' -- get the first child node
            If Not cnRptHeader Is Nothing Then
                cnCell = cnRptHeader.FirstChildNode
            End If
            Do While Not cnCell Is Nothing
                strCellID = CType(cnCell.KeyValue, String).Trim
                cstHeader = New TRPTCellStruct(Me.m_blnShowErrOnScreen, Me.m_ErrLogFile)
                If strCellID.IndexOf("cell") >= 0 Then
                    '-- determine whether the cell is visible
                    Call Me.GetCellLocation(ev, cnCell, yPos, cstHeader, blnIncrementLine)
                    If Not cnCell.FirstChildNode Is Nothing Then
                        Call Me.GetCellRelevantInfo(ev, cnCell.FirstChildNode, cstHeader)
                        Call Me.PrintCell(Sender, ev, cstHeader, blnIncrementLine, yPos, _
                                sngPrintedPos, sngStartYPos)
                    End If
                End If
                cnCell = cnCell.NextNode
            Loop

            sngPrintedPos = sngStartYPos

        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "PrintReportFooter")
            End If
        End Try
    End Sub

    '-- Func: Insert a registration notice at the bottom of the page
    '--
    Private Sub PrintRegistrationNotice(ByVal Sender As Object, ByVal ev As PrintPageEventArgs, _
                                ByRef yPos As Single, ByRef sngPrintedPos As Single, _
                                ByRef sngLastPrintedPos As Single)
        ' Builds a boxed, full-width, centred bold italic text cell and prints it at the current
        ' position without starting a new line.
        Dim sngLeft As Single = ev.MarginBounds.Left, sngRight As Single, sngTop As Single = ev.MarginBounds.Top
        Dim sngBottom As Single, cstCell As TRPTCellStruct

        sngRight = ev.MarginBounds.Right
        sngBottom = ev.MarginBounds.Bottom
        cstCell = New TRPTCellStruct(Me.m_blnShowErrOnScreen, Me.m_ErrLogFile)

        Try
            ' Leaves a gap of 10 units, a tenth of an inch in the page graphics' default units.
            sngPrintedPos = sngPrintedPos + 10.0
            With cstCell
                .CellColumn1 = sngLeft
                .CellColumn2 = sngRight
                .CellWidth = sngRight - sngLeft
                .CellContent = "Unregistered Version - Copyright is belonged to Example Software Ltd."
                .CellContentFont = LanmeTro.LanmeTro.SetupFontClass("Arial", 12)
                .CellContentType = TRPTCellEnum.CellType.TextWithBox
                .CellBackgroundColor = "white"
                .CellForegroundColor = "blue"
                .CellContentFormat = "bold + italic"
                .CellContentJustify = TRPTCellEnum.CellJustify.RowCenter
                .CellID = "RegistrationNotice"
                .CellLineColor = "blue"
                .CellLineWidth = 2
            End With

            Call Me.PrintCell(Sender, ev, cstCell, False, yPos, sngPrintedPos, sngLastPrintedPos)
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "PrintRegistrationNotice")
            End If
        End Try

    End Sub

    '-- Func: Print one page of the report
    '--
    Private Sub PrintPage(ByVal Sender As Object, ByVal ev As PrintPageEventArgs)
        ' Prints one page. It recomputes the page limit, sets orientation, raises the page
        ' counter, reloads sub-queries, prints header, detail header and detail rows. When the
        ' detail stops for a full page, more pages follow; otherwise the closing subtotals and
        ' grand total are printed and the job ends. The footer comes last.
        Dim blnNeedBreak As Boolean, blnShowBreakValue As Boolean
        '-- this is to identify whether printing the first line
        Dim yPos As Single = 0.0, dlMarginLeft As Single = ev.MarginBounds.Left, dlMarginTop As Single = ev.MarginBounds.Top
        ' Running printed y for the page, starting at the top margin and passed ByRef through each
        ' section.
        Dim sngPreviousEndPage As Single = ev.MarginBounds.Top
        Dim sngStartBreakLine As Single = ev.MarginBounds.Top, blnLndScp As Boolean
        '--
        If Not Me.m_ExObj Is Nothing Then
            Exit Sub
        End If

        '--
        Me.m_RptBreak = Me.GetPageBreak()

        '-- Check whether m_rptBreak crosses the bottom margin
        If Me.m_RptBreak = 0 Then
            ' Example: bottom margin 1000 with no page_break, or a page_break of 1200, gives 900.
            Me.m_RptBreak = ev.MarginBounds.Bottom - 100
        ElseIf Me.m_RptBreak > ev.MarginBounds.Bottom Then
            Me.m_RptBreak = ev.MarginBounds.Bottom - 100
        End If

        ' -- If it is not registered then decrease the m_rptbreak at least 100
        If Not Me.m_Registered Then
            ' Recomputed on every page, so this reduction does not build up across pages.
            Me.m_RptBreak -= 100.0
        End If

        ' -- Set page direction if landscape
        blnLndScp = Me.GetReportDirection()

        Try
            ' Changing the event's page settings affects the page being printed; a printer that
            ' refuses landscape gets portrait.
            ev.PageSettings.Landscape = blnLndScp
        Catch ex As Exception
            ev.PageSettings.Landscape = False
            '-- do nothing
        End Try

        Try
            ev.Graphics.SmoothingMode = SmoothingMode.AntiAlias

            '-- Fill Page
            Me.m_Pages = Me.m_Pages + 1

            '-- First Retrieve The Main and Sub- SQL , this should do recursively
            Call Me.GetAllSubSQLDataSet()

            '-- Print Report Header
            Call Me.PrintReportHeader(Sender, ev, yPos, sngPreviousEndPage)

            '-- Print Report Detail Header
            Call Me.PrintReportDetailHeader(Sender, ev, yPos, sngPreviousEndPage)

            '-- Print Report Detail
            Call Me.PrintReportDetail(Sender, ev, yPos, sngPreviousEndPage, blnNeedBreak)

            '-- Here you need to determine whether the report detail value break or not
            If blnNeedBreak Then
                ' The framework calls PrintPage again; row index, page counter and break state
                ' carry over in the fields.
                ev.HasMorePages = True
            Else
                ' this mean the report detail it self ends... then have to do the control break
                sngStartBreakLine = sngPreviousEndPage
                ' Total mode needs no cell, so Nothing is passed; the break line tracker starts at
                ' the current position.
                Call Me.PerformControlBreak(Sender, ev, Nothing, True, yPos, sngPreviousEndPage, _
                                            sngStartBreakLine, blnShowBreakValue, "1")

                ev.HasMorePages = False

            End If

            '-- Print Report Footer
            Call Me.PrintReportFooter(Sender, ev, yPos, sngPreviousEndPage)

            ' The notice appears only from the third page on, and only when unregistered.
            If Me.m_Pages > 2 AndAlso Not Me.m_Registered Then
                Call Me.PrintRegistrationNotice(Sender, ev, yPos, sngPreviousEndPage, sngStartBreakLine)
            End If

        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "pd_PagePrint")
            End If
        End Try
    End Sub

    '-- Func: Finish Print Procedures
    '--
    Private Sub EndPrint(ByVal Sender As Object, ByVal ev As PrintEventArgs)

        If Not Me.m_ExObj Is Nothing Then
            Exit Sub
        End If

        Try
        Catch ex As Exception
            '-- do nothing
        End Try

    End Sub

    '-- func: Get Default Font
    Private Function GetDefaultFont(ByVal RefNode As CListNode) As System.Drawing.Font
        ' Reads the report's default font name and size, storing the name in m_DefaultFontName as
        ' a side effect; GetCellRelevantInfo uses that name for cells giving only a size.
        Dim cfDefaultFont As Font = Nothing, intDefSize As Integer

        Try
            Call Me.GetDefaultFontFromList(RefNode, Me.m_DefaultFontName, intDefSize)
            cfDefaultFont = LanmeTro.LanmeTro.SetupFontClass(Me.m_DefaultFontName, intDefSize)

        Catch ex As System.Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "GetDefaultFont")
            End If
        End Try
        Return cfDefaultFont
    End Function

    '-- Func: Getting The Default Font From List
    Private Sub GetDefaultFontFromList(ByVal CNode As CListNode, ByRef strDefFont As String, _
                                         ByRef intDefSize As Integer)
        ' Starts from Arial at size 10 and keeps those values whenever a lookup step fails. The
        ' size is read only when default_font exists, by changing the last search node to
        ' default_fontsize. A non-numeric size throws before assignment, so the name is kept and
        ' the size stays 10.
        Dim clsSearch As New CSearchList, csnSearch As CSearchNode = Nothing
        Dim clnNode As CListNode = Nothing

        '--
        Try
            strDefFont = "Arial" : intDefSize = 10

            '--
            With clsSearch
                csnSearch = .InsertAtBack(CNode.KeyValue, CListEnum.SearchByWhichItem.KeySearch, _
                                           CListEnum.SearchResultOption.Equal)
                If Not .ErrorException Is Nothing Then
                    Exit Sub
                End If
                csnSearch = .InsertAtBack("report_configuration", _
                               CListEnum.SearchByWhichItem.KeySearch, _
                                CListEnum.SearchResultOption.Equal)
                If Not .ErrorException Is Nothing Then
                    Exit Sub
                End If
                '--
                csnSearch = .InsertAtBack("default_font", CListEnum.SearchByWhichItem.KeySearch, _
                                                CListEnum.SearchResultOption.Equal)


                If Not .ErrorException Is Nothing Then
                    Exit Sub
                End If
                clnNode = Me.m_XMLList.SearchNodeBySearchedList(clsSearch)
                If Not Me.m_XMLList.ErrorException Is Nothing Then
                    Exit Sub
                End If
                If clnNode IsNot Nothing Then
                    strDefFont = CType(clnNode.DataValue, String)
                Else
                    Exit Sub
                End If

                '--
                csnSearch.SearchValue = "default_fontsize"
                clnNode = Me.m_XMLList.SearchNodeBySearchedList(clsSearch)
                If Not Me.m_XMLList.ErrorException Is Nothing Then
                    Exit Sub
                End If
                If clnNode IsNot Nothing Then
                    intDefSize = CType(clnNode.DataValue, Integer)
                Else
                    Exit Sub
                End If
            End With
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                If Me.m_XMLList.ErrorException Is Nothing And clsSearch.ErrorException Is Nothing Then
                    Call Me.ClassErrorHandle(ex, "GetDefaultFontFromList")
                ElseIf clsSearch.ErrorException IsNot Nothing Then
                    Me.m_ExObj = clsSearch.ErrorException
                ElseIf Me.m_XMLList.ErrorException IsNot Nothing Then
                    Me.m_ExObj = Me.m_XMLList.ErrorException
                End If
            End If
        Finally
            If clsSearch IsNot Nothing Then
                clsSearch.Dispose()
            End If
            clsSearch = Nothing
            csnSearch = Nothing
            clnNode = Nothing

        End Try
    End Sub

    '- Func: Error Class handle -- All the Objects should have this running if error occurs, when error
    '   happened, call this private sub
    Private Sub ClassErrorHandle(ByVal ex As System.Exception, _
                                  ByVal strProcName As String)
        ' Stores ex as the class error, overwriting any earlier one, writes it to the log file
        ' when one is set, and shows a message box when enabled. Failures while logging or showing
        ' are swallowed so error handling never throws.
        Dim err As Global.ErrorLogFile.ErrorLogFile = Nothing
        Dim strErr As String = strProcName.Trim & " in " & cstrClassName, strMsg As String = ""

        '--
        Try
            Me.m_ExObj = ex
            '-- if ErrLogFile name is not null then write to the error log file
            If Me.m_ErrLogFile <> "" Then
                err = New Global.ErrorLogFile.ErrorLogFile(Me.m_ErrLogFile)
                With err
                    .ErrModuleName = strErr
                    .ExceptionObject = ex
                    .WriteToErrorLog()
                End With
            End If

            '-- check if show error on the screen
            If Me.m_blnShowErrOnScreen Then
                strMsg = strErr & ControlChars.CrLf & ex.Message
                MessageBox.Show(strMsg, "Critical Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex2 As Exception
            '-- do nothing this is the last step
        Finally
            err = Nothing
        End Try
    End Sub

    '-- Func: Exposed error variable to the server page
    '--
    Public ReadOnly Property ErrorException() As System.Exception
        '--
        Get
            ' First error kept by the class, or Nothing; callers check it after WinPrintStart.
            Return Me.m_ExObj
        End Get
    End Property

    '-- Func: Set Whether to Show Error on screen
    '--
    Public WriteOnly Property ShowErrorOnScreen() As Boolean
        Set(ByVal value As Boolean)
            Me.m_blnShowErrOnScreen = value
        End Set
    End Property

    '-- Func: Allow user to assign the print preview dialog object
    Public WriteOnly Property PrintingPreviewDialog() As PrintPreviewDialog
        '-- 
        Set(ByVal value As PrintPreviewDialog)
            ' Nothing is ignored; assigning a dialog does not switch preview on.
            If Not value Is Nothing Then
                Me.m_pv = value
            End If
        End Set
    End Property

    '--Func: Assign the CList Object 
    '-- Procedure: Allow an external variable assignment to 
    '              m_XMLList
    Public WriteOnly Property XMLLinkedList() As CList
        '--
        Set(ByVal value As CList)
            ' Nothing does not drop the list; it clears the header of the list already held, which
            ' is the caller's object.
            If Not value Is Nothing Then
                '-- the previous session must be cleared out
                Me.m_XMLList = value
            Else
                If Not Me.m_XMLList Is Nothing Then
                    Me.m_XMLList.HeaderNode = Nothing
                End If
            End If
        End Set
    End Property

    '--Func: Assign the error log value
    Public WriteOnly Property ErrorLogFile() As String
        '--
        Set(ByVal value As String)
            ' The value must not be Nothing, since it is trimmed without a check.
            Me.m_ErrLogFile = value.Trim
        End Set
    End Property

    '-- Func: Permit user to decide whether do it as printing preview or just call
    '  the do the print
    Public WriteOnly Property PrintingPreview() As Boolean
        '--
        Set(ByVal value As Boolean)
            Me.m_blnPrintPreview = value
        End Set
    End Property

    '-- Func: Assign registration name to the object
    Public WriteOnly Property RegistrationName() As String
        Set(ByVal value As String)
            ' Nothing keeps the current name; other values are trimmed.
            If value IsNot Nothing Then
                Me.m_RegName = value.Trim
            End If
        End Set
    End Property

    '-- Func: Assign Serial no
    '--
    Public WriteOnly Property SerialNo() As String
        Set(ByVal value As String)
            If value IsNot Nothing Then
                Me.m_SerialNo = value.Trim
            End If
        End Set
    End Property

    '-- Func: Default Value
    '--
    Public Sub New()
        '--
        Me.InitialPropertyValue()
    End Sub

    '-- Func: Alternative Constructor
    '--
    Public Sub New(ByVal ShowErrorOnScreen As Boolean, _
                    ByVal ErrorLogFile As String)
        ' ErrorLogFile must not be Nothing here; this overload has no Try around the Trim.
        Me.New()
        '--
        Me.m_blnShowErrOnScreen = ShowErrorOnScreen
        Me.m_ErrLogFile = ErrorLogFile.Trim
    End Sub

    '-- Func: Alternative Constructor
    '--
    Public Sub New(ByVal RegistrationName As String, ByVal SerialNo As String, _
                        ByVal ShowErrorOnScreen As Boolean, _
                        ByVal ErrorLogFile As String)
        Me.New()
        Try
            '--
            Me.m_blnShowErrOnScreen = ShowErrorOnScreen
            If ErrorLogFile IsNot Nothing Then
                Me.m_ErrLogFile = ErrorLogFile.Trim
            End If
            If RegistrationName IsNot Nothing Then
                Me.m_RegName = RegistrationName.Trim
            End If
            If SerialNo IsNot Nothing Then
                Me.m_SerialNo = SerialNo.Trim
            End If
            '--
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "New - RegistrationName, SerialNo, ShowErrorOnScreen, ErrorLogFile")
            End If
        End Try
    End Sub

    '-- Func: Alternative Constructor
    '--
    Public Sub New(ByVal XMLLinkedList As CList, ByVal ShowErrorOnScreen As Boolean, _
                         ByVal ErrorLogFile As String, ByVal RegistrationName As String, ByVal SerialNo As String)
        ' Me.New() has just set m_XMLList to Nothing, so passing Nothing for the list leaves the
        ' instance without one.
        Me.New()
        Try
            '--
            Me.m_blnShowErrOnScreen = ShowErrorOnScreen
            Me.m_ErrLogFile = ErrorLogFile.Trim
            '-- the previous session must be cleared out
            If XMLLinkedList IsNot Nothing Then
                Me.m_XMLList = XMLLinkedList
            Else
                If Me.m_XMLList IsNot Nothing Then
                    Me.m_XMLList.HeaderNode = Nothing
                End If
            End If
            If RegistrationName IsNot Nothing Then
                Me.m_RegName = RegistrationName.Trim
            End If
            If SerialNo IsNot Nothing Then
                Me.m_SerialNo = SerialNo.Trim
            End If
            '--
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "New - XMLLinkedList, ShowErrorOnScreen, ErrorLogFile, RegistrationName, SerialNo")
            End If
        End Try
    End Sub

    '-- Func: Alternative Constructor
    '--
    Public Sub New(ByVal XMLLinkedList As CList, ByVal ShowErrorOnScreen As Boolean, _
                        ByVal ErrorLogFile As String)
        Me.New()
        Try
            Me.m_blnShowErrOnScreen = ShowErrorOnScreen
            Me.m_ErrLogFile = ErrorLogFile.Trim
            If XMLLinkedList IsNot Nothing Then
                Me.m_XMLList = XMLLinkedList
            Else
                If Me.m_XMLList IsNot Nothing Then
                    Me.m_XMLList.HeaderNode = Nothing
                End If
            End If
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "New - XMLLinkedList")
            End If
        End Try
    End Sub

    '-- Func: Alternative Constructor
    '--
    Public Sub New(ByVal XMLLinkedList As CList, ByVal PrintingPreview As Boolean, _
                        ByVal ShowErrorOnScreen As Boolean, _
                        ByVal ErrorLogFile As String)
        Me.New()
        Try
            Me.m_blnShowErrOnScreen = ShowErrorOnScreen
            Me.m_ErrLogFile = ErrorLogFile.Trim
            If XMLLinkedList IsNot Nothing Then
                Me.m_XMLList = XMLLinkedList
            Else
                If Me.m_XMLList IsNot Nothing Then
                    Me.m_XMLList.HeaderNode = Nothing
                End If
            End If
            Me.m_blnPrintPreview = PrintingPreview
            '--
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "New - XMLLinkedList, PrintingPreview")
            End If
        End Try
    End Sub

    '-- Func: Alternative Constructor
    '--
    Public Sub New(ByVal XMLLinkedList As CList, ByVal PrintingPreview As Boolean, _
                        ByVal ShowErrorOnScreen As Boolean, _
                        ByVal ErrorLogFile As String, ByVal RegistrationName As String, ByVal SerialNo As String)
        Me.New()
        Try
            Me.m_blnShowErrOnScreen = ShowErrorOnScreen
            Me.m_ErrLogFile = ErrorLogFile.Trim
            If XMLLinkedList IsNot Nothing Then
                Me.m_XMLList = XMLLinkedList
            Else
                If Me.m_XMLList IsNot Nothing Then
                    Me.m_XMLList.HeaderNode = Nothing
                End If
            End If
            Me.m_blnPrintPreview = PrintingPreview
            If RegistrationName IsNot Nothing Then
                Me.m_RegName = RegistrationName.Trim
            End If
            If SerialNo IsNot Nothing Then
                Me.m_SerialNo = SerialNo.Trim
            End If
            '--
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "New - XMLLinkedList, PrintingPreview, ShowErrorOnScreen, ErrorLogFile, RegistrationName, SerialNo")
            End If
        End Try
    End Sub

    '-- Func: Alternative Constructor
    '--
    Public Sub New(ByVal XMLLinkedList As CList, ByVal PrintingPreviewDialog As PrintPreviewDialog, _
                                ByVal ShowErrorOnScreen As Boolean, _
                                ByVal ErrorLogFile As String, ByVal RegistrationName As String, ByVal SerialNo As String)
        Me.New()
        Try
            Me.m_blnShowErrOnScreen = ShowErrorOnScreen
            Me.m_ErrLogFile = ErrorLogFile.Trim
            If XMLLinkedList IsNot Nothing Then
                Me.m_XMLList = XMLLinkedList
            Else
                If Me.m_XMLList IsNot Nothing Then
                    Me.m_XMLList.HeaderNode = Nothing
                End If
            End If
            If PrintingPreviewDialog IsNot Nothing Then
                ' Supplying a dialog switches preview on; Nothing keeps the default preview
                ' setting.
                Me.m_blnPrintPreview = True
                Me.m_pv = PrintingPreviewDialog
            End If
            If RegistrationName IsNot Nothing Then
                Me.m_RegName = RegistrationName.Trim
            End If
            If SerialNo IsNot Nothing Then
                Me.m_SerialNo = SerialNo.Trim
            End If
            '--
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "New - XMLLinkedList, PrintingPreview, ShowErrorOnScreen, ErrorLogFile, RegistrationNanme, SerialNo")
            End If
        End Try
    End Sub

    '-- Func: Alternative Constructor
    '--
    Public Sub New(ByVal XMLLinkedList As CList, ByVal PrintingPreviewDialog As PrintPreviewDialog, _
                                ByVal ShowErrorOnScreen As Boolean, _
                                ByVal ErrorLogFile As String)
        Me.New()
        Try

            Me.m_blnShowErrOnScreen = ShowErrorOnScreen
            Me.m_ErrLogFile = ErrorLogFile.Trim
            If XMLLinkedList IsNot Nothing Then
                Me.m_XMLList = XMLLinkedList
            Else
                If Me.m_XMLList IsNot Nothing Then
                    Me.m_XMLList.HeaderNode = Nothing
                End If
            End If
            If PrintingPreviewDialog IsNot Nothing Then
                ' As in the overload above, a supplied dialog switches preview on and becomes
                ' m_pv.
                Me.m_blnPrintPreview = True
                Me.m_pv = PrintingPreviewDialog
            End If
            '--
        Catch ex As Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "New - XMLLinkedList, PrintingPreview")
            End If
        End Try
    End Sub

    '-- Func: External Function Call to start the printig procedures
    '--
    Public Sub WinPrintStart()
        ' Checks registration, creates the first document, then prints each top-level report node
        ' in turn: its key, id and name are stored, its default font built, and the job is
        ' previewed or printed. Each report runs to completion before the next starts.
        Dim ReportRootNode As CListNode

        Try
            '-- first check whether it is registered
            Call Me.CheckWhetherRegistered()
            ' Creates the PrintDocument and wires its three event handlers before the loop.
            ' Each later report gets its own document at the end of the loop.
            Call Me.PerformAddHandler()

            If Not Me.m_XMLList Is Nothing Then
                ReportRootNode = Me.m_XMLList.HeaderNode
                While Not ReportRootNode Is Nothing
                    '--
                    With ReportRootNode
                        Me.m_CurrRptKey = CType(.KeyValue, String)
                        ' Every top-level node must carry an attribute table, since ContainsKey is
                        ' called on it directly.
                        If .AttributeValue.ContainsKey("id") Then
                            Me.m_ReportID = CType(.AttributeValue("id"), String)
                        End If
                        If .AttributeValue.ContainsKey("name") Then
                            Me.m_pd.DocumentName = CType(.AttributeValue("name"), String)
                            Me.m_ReportName = CType(.AttributeValue("name"), String)
                        End If

                        '-- Initialize the printing font using here...
                        Me.m_DefaultFont = Me.GetDefaultFont(ReportRootNode)

                        '--
                        If Me.m_blnPrintPreview Then
                            If Not Me.m_pv Is Nothing Then
                                Me.m_pv.UseAntiAlias = True
                                ' ShowDialog blocks until the user closes the preview; the preview
                                ' builds its pages through the document handlers, and printing
                                ' from it reruns BeginPrint.
                                Me.m_pv.Text = Me.m_pv.Text & " - " & Me.m_ReportName
                                Me.m_pv.ShowDialog()
                            End If
                        Else
                            ' Print runs BeginPrint, PrintPage and EndPrint before returning.
                            Me.m_pd.Print()
                        End If
                    End With
                    '--
                    '-- Move to next sibling of the root source node
                    ReportRootNode = ReportRootNode.NextNode
                    ' Dropping the dialog makes PerformAddHandler create a new one for the next
                    ' report, so a caller-supplied dialog serves only the first report.
                    Me.m_pv = Nothing
                    ' The next report gets a new document, and this one is disposed.
                    If Not ReportRootNode Is Nothing Then
                        Call Me.PerformAddHandler()
                    End If
                End While
            End If
        Catch ex As System.Exception
            If Me.m_ExObj Is Nothing Then
                Call Me.ClassErrorHandle(ex, "WinPrintStart")
            End If
        End Try
    End Sub

    '-- Func: Implicit destructor
    '--
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Releases the control break list and the last default font; errors while releasing are
        ' ignored.
        Try
            If Not Me.m_ControlBreak Is Nothing Then
                Me.m_ControlBreak.Dispose()
                Me.m_ControlBreak = Nothing
            End If

            If Not Me.m_DefaultFont Is Nothing Then
                Me.m_DefaultFont.Dispose()
                Me.m_DefaultFont = Nothing
            End If
        Catch ex As Exception
            '--
        End Try
    End Sub

End Class
