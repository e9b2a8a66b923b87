Imports System.Drawing
Imports System.Windows.Forms
Imports RWINI

''' <summary>
''' Applies texts from a language ini file to one form. Every key is read from the section named
''' after the trimmed form name. Errors caught here are not rethrown; only the first is kept in
''' ErrorException, later ones are dropped, and nothing here clears it after construction.
''' </summary>
Public Class LoadControlText : Implements IDisposable
#Region "Private Const"
    ''' <summary>
    ''' Appended to a control key to build its tooltip key, e.g. a control named btnOK reads
    ''' btnOK.TOOLTIP.
    ''' </summary>
    Private Const cstrToolTipKey As String = ".TOOLTIP"
    Private Const cstrNameSpaceSplit As String = "."
    ''' <summary>
    ''' Panel keys look like sbMain.StatusBarPanel(0), using the zero-based panel index.
    ''' </summary>
    Private Const cstrStatusBarPanelKey As String = "StatusBarPanel"
#End Region
#Region "Private variable"
    Private m_ExObj As Exception    'Save error exception
    Private m_strINIFile As String  'Save name of resouce ini file
    Private m_FrmObj As Form        'Form object which processing
    Private m_rwObj As RWINI.RWINI  ' RWINI's object
    Private m_ToolTipCtl As ToolTip 'tool tip for an object
#End Region
    'Read only attribute to return Exception object
    Public ReadOnly Property ErrorException() As Exception
        Get
            ErrorException = m_ExObj
        End Get
    End Property
    'Setting resource ini file
    Public WriteOnly Property LanguageINIFile() As String
        Set(ByVal Value As String)
            m_strINIFile = Value
            ' A blank path returns before CreateRWINIObject, so any reader opened earlier
            ' stays in use.
            If m_strINIFile.Trim = "" Then Return
            'Call private function to read resource ini file
            CreateRWINIObject()
        End Set
    End Property
    'Setting form control which need to set the text from resource ini file
    Public WriteOnly Property FormObject() As Form
        Set(ByVal Value As Form)
            m_FrmObj = Value
        End Set
    End Property
    'Setting tool tip control for all control in form
    Public WriteOnly Property ToolTipControl() As ToolTip
        Set(ByVal Value As ToolTip)
            m_ToolTipCtl = Value
        End Set
    End Property
    'public method : LoadControlResourceText 
    'You can use it to retrieve all control text from .ini file
    Public Sub LoadControlResourceText()
        'Calling private routine 
        PerformLoadResourceText()
    End Sub
    'private routine
    Private Sub PerformLoadResourceText()
        Dim strFrmName As String    'Save form name
        Dim strFontSize As String   'Setting form text font size

        ' This read is outside the Try. FormObject must be set first, or the
        ' NullReferenceException reaches the caller instead of ErrorException.
        strFrmName = m_FrmObj.Name.Trim
        Try
            If m_rwObj IsNot Nothing Then
                'Setting form font size
                strFontSize = m_rwObj.GetINIKeyValue(strFrmName, "FORM_FONTSIZE")
                strFontSize = strFontSize.Trim
                If strFontSize <> "" Then
                    If IsNumeric(strFontSize) Then
                        Call SetUpFormFont(strFontSize)
                        ' Rethrowing jumps to the Catch, which keeps the stored error because
                        ' m_ExObj is already set, so the remaining steps are skipped.
                        If m_ExObj IsNot Nothing Then
                            Throw m_ExObj
                        End If
                    End If
                End If
                'Loading form text object
                GetFormResourceText()
                ' An error left from an earlier call also stops the load here, because m_ExObj
                ' is not reset between calls.
                If m_ExObj IsNot Nothing Then
                    Throw m_ExObj
                End If
                'Loading all controls' text in the form
                PerformLoadResourceControlText(strFrmName)
                If m_ExObj IsNot Nothing Then
                    Throw m_ExObj
                End If
            Else
                ' Reached when no file was given, the path was blank, or Dispose has run.
                Throw New Exception("Cannot establish to read language resource ini file !")
            End If
        Catch ex As Exception
            If m_ExObj Is Nothing Then
                m_ExObj = ex
            End If
        End Try
    End Sub
    'Setting up form object's text
    Private Sub GetFormResourceText()
        Dim strTxt As String    'Save text from resource
        Dim strFrmName As String    'Save form name

        Try
            ' The caption key is the form name itself, so section frmMain holds key frmMain
            ' for the title.
            If m_rwObj IsNot Nothing AndAlso m_FrmObj IsNot Nothing Then
                'Retrieve form name
                strFrmName = m_FrmObj.Name.Trim
                'Get text from resource file
                strTxt = m_rwObj.GetINIKeyValue(strFrmName, strFrmName)
                ' A blank value keeps the designer caption. A non-blank one is applied
                ' untrimmed.
                If strTxt.Trim = "" Then
                    'If can't get the value from resource file, then exit routine
                    Exit Sub
                End If

                'Setting the form caption
                m_FrmObj.Text = strTxt
            End If
        Catch ex As Exception
            If m_ExObj Is Nothing Then
                m_ExObj = ex
            End If
        End Try
    End Sub
    'Processing all control object inside of the panle object and show it's resource text 
    'on each control object.
    Private Sub PerformPanelControlResources(ByVal strSect As String, ByVal panObj As Panel)
        ' Recurses through nested Panels only. Children of any other container, tab pages
        ' included, keep their designer text. strSect is the form's section at every level, so
        ' control names must be unique across the whole form.
        Dim ctlObj As Control
        Dim strTxt As String    'Save text from resource file.
        Dim strType As String   'Get type object

        Try
            'Processing indivdual control object
            For Each ctlObj In panObj.Controls
                'Getting control type and check is it legal type in the loaderControlText object
                strType = ctlObj.GetType.Name.ToUpper
                ' Matching uses the exact runtime type name, so classes derived from
                ' TabControl, StatusBar or Panel take Case Else and are not expanded.
                Select Case strType
                    Case "TABCONTROL"   'Tab control object
                        'Calling tab control object resource 
                        LoadResourceTabControl(strSect, ctlObj)
                    Case "STATUSBAR" 'Status bar control object
                        'Calling status bar control
                        LoadResourceStatusBarControl(strSect, ctlObj)
                    Case "PANEL"
                        'Retrieve control object text from ini file
                        strTxt = m_rwObj.GetINIKeyValue(strSect, ctlObj.Name)
                        If strTxt.Trim <> "" Then
                            ' Text for ordinary controls and panels is trimmed; tab page and
                            ' status bar texts are stored as read.
                            ctlObj.Text = strTxt.Trim
                        End If
                        ' Tooltips for ordinary controls and panels are looked up only when a
                        ' ToolTip was supplied.
                        If m_ToolTipCtl IsNot Nothing Then
                            Call GetControlToolTip(ctlObj)
                            If m_ExObj IsNot Nothing Then
                                Throw m_ExObj
                            End If
                        End If
                        ' The cast cannot fail because the type name matched Panel exactly.
                        Call PerformPanelControlResources(strSect, CType(ctlObj, Panel))
                    Case Else
                        'Retrieve control object text from ini file
                        strTxt = m_rwObj.GetINIKeyValue(strSect, ctlObj.Name)
                        If strTxt.Trim <> "" Then
                            ctlObj.Text = strTxt.Trim
                        End If
                        If m_ToolTipCtl IsNot Nothing Then
                            Call GetControlToolTip(ctlObj)
                            If m_ExObj IsNot Nothing Then
                                Throw m_ExObj
                            End If
                        End If
                End Select
            Next
        Catch ex As Exception
            If m_ExObj Is Nothing Then
                m_ExObj = ex
            End If
        End Try
    End Sub
    'Processing all control inside of the form object
    'Get all to name of the control and using control name giving it text which
    'get from resource file and setting what tooltip string for a control.
    Private Sub PerformLoadResourceControlText(ByVal strSect As String)
        ' Same rules as PerformPanelControlResources, applied to the form's top-level
        ' controls.
        Dim ctlObj As Control
        Dim strTxt As String    'Save text from resource file.
        Dim strType As String   'Get type object

        Try
            'Processing indivdual control object
            For Each ctlObj In m_FrmObj.Controls
                'Getting control type and check is it legal type in the loaderControlText object
                strType = ctlObj.GetType.Name.ToUpper
                Select Case strType
                    Case "TABCONTROL"   'Tab control object
                        'Calling tab control object resource 
                        LoadResourceTabControl(strSect, ctlObj)
                    Case "STATUSBAR" 'Status bar control object
                        'Calling status bar control
                        LoadResourceStatusBarControl(strSect, ctlObj)
                    Case "PANEL"
                        'Retrieve control object text from ini file
                        strTxt = m_rwObj.GetINIKeyValue(strSect, ctlObj.Name)
                        If strTxt.Trim <> "" Then
                            ctlObj.Text = strTxt.Trim
                        End If
                        If m_ToolTipCtl IsNot Nothing Then
                            Call GetControlToolTip(ctlObj)
                            If m_ExObj IsNot Nothing Then
                                Throw m_ExObj
                            End If
                        End If
                        Call PerformPanelControlResources(strSect, CType(ctlObj, Panel))
                    Case Else
                        'Retrieve control object text from ini file
                        strTxt = m_rwObj.GetINIKeyValue(strSect, ctlObj.Name)
                        If strTxt.Trim <> "" Then
                            ctlObj.Text = strTxt.Trim
                        End If
                        If m_ToolTipCtl IsNot Nothing Then
                            Call GetControlToolTip(ctlObj)
                            If m_ExObj IsNot Nothing Then
                                Throw m_ExObj
                            End If
                        End If
                End Select
            Next
        Catch ex As Exception
            If m_ExObj Is Nothing Then
                m_ExObj = ex
            End If
        End Try
    End Sub
    'For Tab control object retrieve text from resource
    Private Sub LoadResourceTabControl(ByVal strSect As String, ByRef ctl As Control)
        ' Each page key is the tab control name, a dot and the page name, e.g.
        ' tabMain.pgGeneral.
        Dim strTab As String    'Build resource tag
        Dim strTxt As String    'Get gettext from resource file
        Dim tctlObj As TabControl
        Dim tbObj As TabPage    'Tabpage object

        Try
            tctlObj = CType(ctl, TabControl)
            If m_rwObj Is Nothing Then Exit Sub
            'Retrieve text from resource for each page of the tab object
            For Each tbObj In tctlObj.TabPages
                strTab = tctlObj.Name.Trim & cstrNameSpaceSplit & tbObj.Name.Trim
                strTxt = m_rwObj.GetINIKeyValue(strSect, strTab)
                If strTxt.Trim <> "" Then
                    tbObj.Text = strTxt
                End If
            Next
            ' Called whether or not m_ToolTipCtl is set; GetControlToolTip does nothing when
            ' it is Nothing.
            Call GetControlToolTip(ctl)
        Catch ex As Exception
            If m_ExObj Is Nothing Then
                m_ExObj = ex
            End If
        End Try
    End Sub
    'For Status Bar control object retrieve text from resource
    Private Sub LoadResourceStatusBarControl(ByVal strSect As String, ByRef ctl As Control)
        Dim sbpObj As StatusBarPanel
        Dim sbCtlObj As StatusBar   'Status bar control
        Dim strKey As String    'For build sub key
        Dim strTxt As String    'Get text from resource
        Dim ex As Exception

        Try
            'Load status bar main object text from resource
            'And then process for each panel object
            sbCtlObj = CType(ctl, StatusBar)
            If m_rwObj Is Nothing Then Exit Sub
            'Load status bar's main control object text
            'It's status bar object text should equal to ini section key.
            strKey = sbCtlObj.Name
            ' The status bar's own text uses its untrimmed name as key, while panel keys use
            ' the trimmed name.
            strTxt = m_rwObj.GetINIKeyValue(strSect, strKey)
            If strTxt.Trim <> "" Then
                sbCtlObj.Text = strTxt
            End If
            For Each sbpObj In sbCtlObj.Panels
                'Retrieve text from resource and setting it to 
                'status bar panel
                strKey = sbCtlObj.Name.Trim & cstrNameSpaceSplit & cstrStatusBarPanelKey & "(" & sbCtlObj.Panels.IndexOf(sbpObj).ToString.Trim & ")"
                strTxt = m_rwObj.GetINIKeyValue(strSect, strKey)
                If strTxt.Trim <> "" Then
                    sbpObj.Text = strTxt
                End If
            Next
            'Loading tool tip for control
            Call GetControlToolTip(ctl)
        Catch ex
            If m_ExObj Is Nothing Then
                m_ExObj = ex
            End If
        End Try
    End Sub
    'Setting tool tip for a control
    Public Sub GetControlToolTip(ByVal ctl As Control)
        ' Public so a single control can be refreshed. Does nothing unless reader, form and
        ' ToolTip are all set. For tab controls and status bars it also sets the page and
        ' panel tooltips.
        Dim strKey As String    'Save string key's value
        Dim strFrmName As String    'Save form name
        Dim strTxt As String    'Save control tool tip text string
        Dim strType As String   'Save control type name

        Try
            'Making sure resource file, tool tip and form object are not being clear
            If m_rwObj IsNot Nothing AndAlso m_FrmObj IsNot Nothing AndAlso m_ToolTipCtl IsNot Nothing Then
                strFrmName = m_FrmObj.Name.Trim
                strKey = ctl.Name.Trim & cstrToolTipKey
                'Loading tool tip from resource file
                strTxt = m_rwObj.GetINIKeyValue(strFrmName, strKey)
                If strTxt.Trim <> "" Then
                    'If loading form resouuorce file, get despcriptio of tool tip, then
                    'setting it for a control
                    m_ToolTipCtl.SetToolTip(ctl, strTxt)
                End If
                'Procession for special control
                strType = ctl.GetType.Name.ToUpper
                Select Case strType
                    Case "TABCONTROL"
                        'For tab page retrieve it's tool tip from resource file
                        Call GetTabControlToolTip(ctl)
                    Case "STATUSBAR" 'Status bar control object
                        'For status bar object, retrieve it's panel's tool tip
                        'from resource file and setting to the control
                        Call GetStatusBarControlToolTip(ctl)
                End Select
            End If
        Catch ex As Exception
            If m_ExObj Is Nothing Then
                m_ExObj = ex
            End If
        End Try
    End Sub
    'For tab control retreive it's tool tip string from resouce file
    Private Sub GetTabControlToolTip(ByVal ctl As Control)
        Dim strKey, strFrmName, strTxt As String    'Working local varible
        Dim tbctlObj As TabControl  'Tab control object
        Dim tbObj As TabPage        'Tab page object
        Dim ex As Exception

        Try
            'Making sure resource file, tool tip and form object are not being clear
            If m_rwObj IsNot Nothing AndAlso m_FrmObj IsNot Nothing AndAlso m_ToolTipCtl IsNot Nothing Then
                'Getting tab control object
                strFrmName = m_FrmObj.Name.Trim
                tbctlObj = CType(ctl, TabControl)
                'Extract each tab page tool tip string, finally setting in to the
                'assoicate object.
                For Each tbObj In tbctlObj.TabPages
                    ' E.g. page pgGeneral of tabMain reads tabMain.pgGeneral.TOOLTIP.
                    strKey = tbctlObj.Name.Trim & cstrNameSpaceSplit & tbObj.Name.Trim & cstrToolTipKey
                    strTxt = m_rwObj.GetINIKeyValue(strFrmName, strKey)
                    If strTxt.Trim <> "" Then
                        m_ToolTipCtl.SetToolTip(tbObj, strTxt)
                    End If
                Next
            End If
        Catch ex
            If m_ExObj Is Nothing Then
                m_ExObj = ex
            End If
        End Try
    End Sub
    'For Status bar control, retrieve string resource from resource file 
    'and setting what status bar object
    Private Sub GetStatusBarControlToolTip(ByVal ctl As Control)
        Dim strKey, strFrmName, strTxt As String    'Working local varible
        Dim sbctlObj As StatusBar                   'Status bar control object
        Dim sbpObj As StatusBarPanel                'Status bar panel object
        Dim ex As Exception

        Try
            'Making sure resource file, tool tip and form object are not being clear
            If m_rwObj IsNot Nothing AndAlso m_FrmObj IsNot Nothing Then
                strFrmName = m_FrmObj.Name.Trim
                sbctlObj = CType(ctl, StatusBar)
                'Assignment tooltip for each status bar panel objecct
                For Each sbpObj In sbctlObj.Panels
                    'setting sub key and getting string resource from resource file
                    strKey = sbctlObj.Name.Trim & cstrNameSpaceSplit & cstrStatusBarPanelKey & "(" & sbctlObj.Panels.IndexOf(sbpObj).ToString.Trim & ")"
                    ' E.g. panel 0 of sbMain reads sbMain.StatusBarPanel(0).TOOLTIP.
                    strKey += cstrToolTipKey
                    strTxt = m_rwObj.GetINIKeyValue(strFrmName, strKey)
                    If strTxt.Trim <> "" Then
                        'set tool tipto status bar panel object
                        sbpObj.ToolTipText = strTxt
                    End If
                Next
            End If
        Catch ex
            If m_ExObj Is Nothing Then
                m_ExObj = ex
            End If
        End Try
    End Sub
    'Changing form's font size
    Private Sub SetUpFormFont(ByVal strFontSize As String)
        Dim fontObj As Font = m_FrmObj.Font
        Try
            ' Family and style are kept and only the size changes, e.g. "9.75" gives a 9.75
            ' point font. A size of zero or less passes IsNumeric but Font rejects it, and
            ' that error lands in ErrorException.
            m_FrmObj.Font = New Font(fontObj.FontFamily, CType(strFontSize, Single), fontObj.Style)
        Catch ex As Exception
            If m_ExObj Is Nothing Then
                m_ExObj = ex
            End If
        End Try
    End Sub
    'Dispose memory object
    Public Sub Dispose() Implements IDisposable.Dispose
        'Disposing rwini object
        If m_rwObj IsNot Nothing Then
            Call m_rwObj.Dispose()
        End If
        ' Clearing the field makes a second Dispose do nothing. Later loads record the
        ' no-reader error until LanguageINIFile is set again.
        m_rwObj = Nothing
    End Sub
    'new...
    Public Sub New()
        MyBase.New()
        InitialLocalVar()
    End Sub
    'new...
    Public Sub New(ByVal strINIfile As String)
        Me.New()
        Me.m_strINIFile = strINIfile
        ' With a blank path no reader is created, and LoadControlResourceText records that in
        ' ErrorException instead of throwing.
        If Me.m_strINIFile.Trim = "" Then
            Return
        End If
        'Creating rwini object
        Call CreateRWINIObject()
    End Sub
    'Initial local variable
    Private Sub InitialLocalVar()
        m_strINIFile = ""
        m_FrmObj = Nothing
        m_rwObj = Nothing
        m_ToolTipCtl = Nothing
        m_ExObj = Nothing
    End Sub
    'creating rw ini object
    Private Sub CreateRWINIObject()
        'Make sure memory variable empty or not
        If m_rwObj IsNot Nothing Then
            ' The previous reader is disposed before the new file replaces it, so only one
            ' reader is held at a time.
            Call m_rwObj.Dispose()
            m_rwObj = Nothing
        End If
        'Creating rwini object
        m_rwObj = New RWINI.RWINI(m_strINIFile)
    End Sub
End Class
