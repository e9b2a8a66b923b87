Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileOpen As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFilePreview As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFilePrint As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSep As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelpRegister As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.MenuItem
    Friend WithEvents sbMain As System.Windows.Forms.StatusBar
    Friend WithEvents sbpMessage As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpReport As System.Windows.Forms.StatusBarPanel
    Friend WithEvents ttpfrmMain As System.Windows.Forms.ToolTip
    Friend WithEvents dlgOpenReport As System.Windows.Forms.OpenFileDialog

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.mnuMain = New System.Windows.Forms.MainMenu(Me.components)
        Me.mnuFile = New System.Windows.Forms.MenuItem()
        Me.mnuFileOpen = New System.Windows.Forms.MenuItem()
        Me.mnuFilePreview = New System.Windows.Forms.MenuItem()
        Me.mnuFilePrint = New System.Windows.Forms.MenuItem()
        Me.mnuFileSep = New System.Windows.Forms.MenuItem()
        Me.mnuFileExit = New System.Windows.Forms.MenuItem()
        Me.mnuHelp = New System.Windows.Forms.MenuItem()
        Me.mnuHelpRegister = New System.Windows.Forms.MenuItem()
        Me.mnuHelpAbout = New System.Windows.Forms.MenuItem()
        Me.sbMain = New System.Windows.Forms.StatusBar()
        Me.sbpMessage = New System.Windows.Forms.StatusBarPanel()
        Me.sbpReport = New System.Windows.Forms.StatusBarPanel()
        Me.ttpfrmMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.dlgOpenReport = New System.Windows.Forms.OpenFileDialog()
        CType(Me.sbpMessage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpReport, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuHelp})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileOpen, Me.mnuFilePreview, Me.mnuFilePrint, Me.mnuFileSep, Me.mnuFileExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Text = "&File"
        '
        'mnuFileOpen
        '
        Me.mnuFileOpen.Index = 0
        Me.mnuFileOpen.Name = "mnuFileOpen"
        Me.mnuFileOpen.Text = "&Open report..."
        '
        'mnuFilePreview
        '
        Me.mnuFilePreview.Index = 1
        Me.mnuFilePreview.Name = "mnuFilePreview"
        Me.mnuFilePreview.Text = "Print Pre&view"
        '
        'mnuFilePrint
        '
        Me.mnuFilePrint.Index = 2
        Me.mnuFilePrint.Name = "mnuFilePrint"
        Me.mnuFilePrint.Text = "&Print"
        '
        'mnuFileSep
        '
        Me.mnuFileSep.Index = 3
        Me.mnuFileSep.Name = "mnuFileSep"
        Me.mnuFileSep.Text = "-"
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Index = 4
        Me.mnuFileExit.Name = "mnuFileExit"
        Me.mnuFileExit.Text = "E&xit"
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 1
        Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHelpRegister, Me.mnuHelpAbout})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Text = "&Help"
        '
        'mnuHelpRegister
        '
        Me.mnuHelpRegister.Index = 0
        Me.mnuHelpRegister.Name = "mnuHelpRegister"
        Me.mnuHelpRegister.Text = "&Register..."
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Index = 1
        Me.mnuHelpAbout.Name = "mnuHelpAbout"
        Me.mnuHelpAbout.Text = "&About..."
        '
        'sbMain
        '
        Me.sbMain.Location = New System.Drawing.Point(0, 339)
        Me.sbMain.Name = "sbMain"
        Me.sbMain.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpMessage, Me.sbpReport})
        Me.sbMain.ShowPanels = True
        Me.sbMain.Size = New System.Drawing.Size(592, 22)
        Me.sbMain.TabIndex = 0
        '
        'sbpMessage
        '
        Me.sbpMessage.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMessage.Name = "sbpMessage"
        Me.sbpMessage.Text = "Ready"
        '
        'sbpReport
        '
        Me.sbpReport.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpReport.Name = "sbpReport"
        '
        'dlgOpenReport
        '
        Me.dlgOpenReport.Filter = "Report definition (*.xml)|*.xml|All files (*.*)|*.*"
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 15)
        Me.ClientSize = New System.Drawing.Size(592, 361)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.sbMain})
        Me.Menu = Me.mnuMain
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "TranscendSQL Report"
        CType(Me.sbpMessage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpReport, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
