' Shows an about box with product, version and build labels, the registration status and a
' language choice. On load it fills translated control text and reads the registered name and
' serial from the application's key under HKEY_LOCAL_MACHINE into shared globals. It then checks
' that pair: a valid pair is displayed and the purchase button is disabled, otherwise a translated
' unregistered caption appears. The language list is preselected from the stored culture code, and
' OK writes the chosen code back to the same key. Each step reports its own exceptions in a
' message box instead of passing them on.
Imports CommonUtil.LangCultureClass
Imports CommonUtil.RegistryUtilityClass
Imports LoadLangText.LoadResourceText
Imports Microsoft.Win32

Public Class frmAbout

    ''' <summary>
    ''' Both this character set and the pattern are passed unchanged to IsValidKey; the pattern is
    ''' four hyphen-separated groups of four &amp; characters.
    ''' </summary>
    Private Const cstrKeyChar As String = "XA9EBCDF?UQGHI3J$KM4N~OP7RS6TV2W!Y5L8L"
    Private Const cstrKeyPattern As String = "&&&&-&&&&-&&&&-&&&&"
    ''' <summary>
    ''' Used both to build the decryptor and in the key check, so changing it affects both steps.
    ''' </summary>
    Private Const cstrProjName As String = "TTSCSQLReport"
    Private Const cstrEncryptKey As String = "<ENCRYPT_KEY>"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            GetControlsResourceText()

            With Me
                .lblProduct.Text = gcstrProductName
                .lblVersion.Text = gcstrVersion
                .lblbuildVersion.Text = gcstrBuildVersion

                ' Must run before CheckRegisterValid, which reads the globals this call fills.
                GetRegNameAndSerialNo()
                If CheckRegisterValid() Then
                    .btnPurchase.Enabled = False
                    .lblRegName.Text = gstrRegName
                    .lblSerialNo.Text = gstrSerialNo
                Else
                    .btnPurchase.Enabled = True

                    .lblRegName.Text = LoadResText(gstrLangCapFile, "MESSAGE", "UnRegister")
                    .lblSerialNo.Text = ""
                End If

                CheckLangSelection()

            End With

        Catch eData As Exception
            MessageBox.Show(eData.Message.ToString, LoadResText(gstrLangCapFile, "MESSAGE", "CriticalErr"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Decrypts the stored serial with the project name and key, then asks IsValidKey whether it
    ''' belongs to the registered name; any exception gives False after the error is shown.
    ''' </summary>
    Private Function CheckRegisterValid() As Boolean
        Dim strDecryptSerial As String = ""
        CheckRegisterValid = False
        Dim objStringEncrypt As StringEncodeEncrypt.SixDigitStringEncrypt

        Try
            objStringEncrypt = New StringEncodeEncrypt.SixDigitStringEncrypt(cstrProjName, cstrEncryptKey)
            With objStringEncrypt
                strDecryptSerial = .String6DigitDecrypt(gstrSerialNo)
            End With
            CheckRegisterValid = GenCompAuthorizeKey.CheckAccessKey.IsValidKey(cstrProjName, gstrRegName, strDecryptSerial, cstrKeyPattern, cstrKeyChar)
            Try
                ' Wrapped in its own Try so a failure while releasing the object cannot reach the
                ' outer handler after the result is set.
                If Not objStringEncrypt Is Nothing Then objStringEncrypt = Nothing
            Catch
            End Try

        Catch eData As Exception
            CheckRegisterValid = False
            MessageBox.Show(eData.Message.ToString, LoadResText(gstrLangCapFile, "MESSAGE", "CriticalErr"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Both globals are cleared first, so a value that is missing, or a read with a non-zero return
    ''' code, leaves an empty string rather than a stale one.
    ''' </summary>
    Private Sub GetRegNameAndSerialNo()
        Dim intReturnCode As Integer
        Dim objValue As Object
        Try
            gstrRegName = ""
            gstrSerialNo = ""
            ReadRegistry(Registry.LocalMachine, "SOFTWARE\TranscendSQLReport", "Reg_Name", objValue, intReturnCode)
            If intReturnCode = 0 Then
                If Not objValue Is Nothing Then gstrRegName = CType(objValue, String)
            End If
            ReadRegistry(Registry.LocalMachine, "SOFTWARE\TranscendSQLReport", "Serial", objValue, intReturnCode)
            If intReturnCode = 0 Then
                If Not objValue Is Nothing Then gstrSerialNo = CType(objValue, String)
            End If
        Catch eData As Exception
            MessageBox.Show(eData.Message.ToString, LoadResText(gstrLangCapFile, "MESSAGE", "CriticalErr"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub GetControlsResourceText()
        Dim objLoadResText As LoadLangText.LoadControlText

        Try
            objLoadResText = New LoadLangText.LoadControlText(gstrLangCapFile)
            With objLoadResText
                .FormObject = Me
                .ToolTipControl = ttpfrmAbout
                .LoadControlResourceText()
                ' LoadControlResourceText reports failure through ErrorException instead of
                ' throwing, so it is rethrown here to reach the message box.
                If Not .ErrorException Is Nothing Then Throw .ErrorException
            End With
            objLoadResText = Nothing
        Catch eData As Exception
            MessageBox.Show(eData.Message, LoadResText(gstrLangCapFile, "MESSAGE", "CriticalErr"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
    End Sub

    Private Sub btnPurchase_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPurchase.Click
        Try
            System.Diagnostics.Process.Start("http://www.vendor.example/Order")
        Catch eData As Exception
            MessageBox.Show(eData.Message.ToString, LoadResText(gstrLangCapFile, "MESSAGE", "CriticalErr"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' The language is saved before closing so that its message boxes appear while the form still
    ''' exists.
    ''' </summary>
    Private Sub btnOkay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOkay.Click
        SetLangSelection()
        Me.Close()
    End Sub

    ''' <summary>
    ''' An empty stored code falls back to en-US, and the comparison ignores case and surrounding
    ''' spaces. An unrecognized code selects nothing, and the indexes 0 to 4 must follow the order
    ''' of the lstLang items.
    ''' </summary>
    Private Sub CheckLangSelection()
        Dim strLangCode As String
        Try
            '読出指定言語
            GetLangCulture(Registry.LocalMachine, "SOFTWARE\TranscendSQLReport", "LANG", strLangCode)
            If strLangCode = "" Then strLangCode = "en-US"
            With Me
                Select Case strLangCode.Trim.ToLower
                    Case "en-us"
                        .lstLang.SetSelected(0, True)
                    Case "zh-cht"
                        .lstLang.SetSelected(1, True)
                    Case "zh-chs"
                        .lstLang.SetSelected(2, True)
                    Case "de-de"
                        .lstLang.SetSelected(3, True)
                    Case "fr-fr"
                        .lstLang.SetSelected(4, True)
                End Select
            End With
        Catch eData As Exception
            MessageBox.Show(eData.Message, LoadResText(gstrLangCapFile, "MESSAGE", "CriticalErr"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
    End Sub

    Private Sub SetLangSelection()
        Dim strSelectedItem, strLangCode As String
        Dim intReturnCode, x, y As Integer
        strLangCode = "en-US"
        Try
            ' Throws when nothing is selected, so the handler shows the error and no code is
            ' saved.
            strSelectedItem = lstLang.SelectedItems(0)
            x = strSelectedItem.IndexOf("(")
            y = strSelectedItem.IndexOf(")")
            ' Takes the text between the first "(" and the first ")"; for an item such as "Deutsch
            ' (de-DE)", x is 8 and y is 14, giving Substring(9, 5) = "de-DE". Items without a
            ' bracketed code save en-US.
            If x >= 0 And y >= 0 And y > x Then
                strLangCode = strSelectedItem.Substring(x + 1, y - (x + 1))
            End If
            SaveLangCulture(Registry.LocalMachine, "SOFTWARE\TranscendSQLReport", "LANG", strLangCode, intReturnCode)
            ' The comparison is case-sensitive against the code currently in use, so a difference
            ' only in letter case still asks for a restart.
            If strLangCode <> gstrLangCode Then
                MessageBox.Show(LoadResText(gstrLangCapFile, "MESSAGE", "ReRunApp"), LoadResText(gstrLangCapFile, "MESSAGE", "InfoCap"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch eData As Exception
            MessageBox.Show(eData.Message, LoadResText(gstrLangCapFile, "MESSAGE", "CriticalErr"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
    End Sub

End Class
