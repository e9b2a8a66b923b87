' Lets a user enter a registered name and serial number, checks them, and stores them under the
' application's section in the machine-wide registry. On load it reads any saved pair into the
' shared globals gstrRegName and gstrSerialNo, and locks the form when both are present.
' Registering runs three steps in order: CheckInputFields copies the trimmed text into those same
' globals, CheckRegisterValid decrypts the serial and tests it against the name, and
' SaveRegisterInfo writes both values back. Each handler catches its own errors and shows them in
' a message box whose caption comes from the language caption file.
Imports CommonUtil
Imports GenCompAuthorizeKey
Imports StringEncodeEncrypt
Imports Microsoft.Win32

Public Class frmRegister
		Inherits System.Windows.Forms.Form

		''' <summary>
		''' Passed with cstrKeyPattern and cstrProjName to CheckAccessKey.IsValidKey. The decrypted
		''' serial must match this character set and layout for the name to register.
		''' </summary>
		Private Const cstrKeyChar As String = "KEY_CHARSET_PLACEHOLDER"
		Private Const cstrKeyPattern As String = "&&&&-&&&&-&&&&-&&&&"
        ''' <summary>
        ''' Used both as the encryptor's project argument and in the key check, so the same value
        ''' drives decryption and validation.
        ''' </summary>
        Private Const cstrProjName As String = "TTSCSQLReport"

        ''''''''''''''''''''''''''''
        ' Define password encrypt/decrypt key
        ''''''''''''''''''''''''''''''''''''''''
        Private Const cstrEncryptKey As String = "ENCRYPT_KEY_PLACEHOLDER"


    ''' <summary>
    ''' Control captions load before the saved registration, so the labels are in place even if the
    ''' registry read reports an error.
    ''' </summary>
    Private Sub frmRegister_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            GetControlsResourceText()

            ' Get previous saved registered information
            '''''''''''''''''''''''''''
            GetRegNameAndSerialNo()

            ' The text boxes are filled from the shared globals, so GetRegNameAndSerialNo must run
            ' before this block.
            With Me
                .txtRegName.Text = gstrRegName.Trim
                .txtSerialNo.Text = gstrSerialNo.Trim

                ' Do not allow to amend the field if registered successfully already
                '''''''''''''''''''''''''''''''''''''''''''''''''''
                If .txtRegName.Text <> "" And .txtSerialNo.Text <> "" Then
                    .txtRegName.Enabled = False
                    .txtSerialNo.Enabled = False
                    .btnRegister.Enabled = False
                    .btnPurchase.Enabled = False
                Else
                    ' Reached when either trimmed value is empty. A lone saved name or serial
                    ' still leaves every field and button enabled for a new registration.
                    .txtRegName.Enabled = True
                    .txtSerialNo.Enabled = True
                    .btnRegister.Enabled = True
                    .btnPurchase.Enabled = True
                End If
            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, LoadLangText.LoadResourceText.LoadResText(gstrLangCapFile, "MESSAGE", "CriticalErr"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub


    ''' <summary>
    ''' Shared, so it can be called without an open form. The globals are cleared first, so a
    ''' missing entry or a failed read leaves them empty rather than holding an earlier value.
    ''' </summary>
    Friend Shared Sub GetRegNameAndSerialNo()
        Dim intRegErr As Integer
        Dim varSerialNo As Object

        Try
            ' Get saved registered information first
            '''''''''''''''''''''''''''''''''
            gstrRegName = ""
            gstrSerialNo = ""
            ' An entry is accepted only when the read reports error code 0 and returns a
            ' non-Nothing value.
            RegistryUtilityClass.ReadRegistry(Registry.LocalMachine, gcstrAppRegistySection, gcstrRegName, varSerialNo, intRegErr)
            If intRegErr = 0 AndAlso varSerialNo IsNot Nothing Then
                gstrRegName = CType(varSerialNo, String)
            End If
            ' varSerialNo is reused for the second read, and the check below uses this read's own
            ' intRegErr.
            RegistryUtilityClass.ReadRegistry(Registry.LocalMachine, gcstrAppRegistySection, gcstrSerialNo, varSerialNo, intRegErr)
            If intRegErr = 0 AndAlso varSerialNo IsNot Nothing Then
                gstrSerialNo = CType(varSerialNo, String)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, LoadLangText.LoadResourceText.LoadResText(gstrLangCapFile, "MESSAGE", "CriticalErr"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Works from the globals, not the text boxes, so CheckInputFields must have filled them. The
    ''' stored serial is decrypted with the project name and encrypt key, then IsValidKey compares
    ''' the result with the name. Any exception yields False after the error message.
    ''' </summary>
    Private Function CheckRegisterValid() As Boolean
        Dim sscSerialNo As StringEncodeEncrypt.SixDigitStringEncrypt
        Dim strSerialNo As String = ""

        CheckRegisterValid = False

        Try
            ' Extract true serial no from registered serial no
            '''''''''''''''''''''''''''''''''''''
            sscSerialNo = New StringEncodeEncrypt.SixDigitStringEncrypt(cstrProjName, cstrEncryptKey)
            With sscSerialNo
                strSerialNo = .String6DigitDecrypt(gstrSerialNo)
            End With

            CheckRegisterValid = CheckAccessKey.IsValidKey(cstrProjName, gstrRegName, strSerialNo, cstrKeyPattern, cstrKeyChar)

            ' Only clears the local reference. Any exception here is swallowed so the validity
            ' result already computed is kept.
            Try
                If Not sscSerialNo Is Nothing Then
                    sscSerialNo = Nothing
                End If
            Catch
            End Try
        Catch ex As Exception
            CheckRegisterValid = False
            MessageBox.Show(ex.Message.ToString, LoadLangText.LoadResourceText.LoadResText(gstrLangCapFile, "MESSAGE", "CriticalErr"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' The name is checked before the serial, so when both are empty only the name error is shown
    ''' and focus goes to the name box. Each throw carries a localized message that the Catch below
    ''' displays. The function then returns False.
    ''' </summary>
    Private Function CheckInputFields() As Boolean
        CheckInputFields = True
        Try
            With Me
                If .txtRegName.Text.Trim <> "" Then
                    gstrRegName = .txtRegName.Text.Trim
                Else
                    CheckInputFields = False
                    .txtRegName.Focus()
                    Throw New Exception(LoadLangText.LoadResourceText.LoadResText(gstrLangCapFile, "MESSAGE", "InvalidRegName"))
                End If

                If .txtSerialNo.Text.Trim <> "" Then
                    gstrSerialNo = .txtSerialNo.Text.Trim
                Else
                    CheckInputFields = False
                    .txtSerialNo.Focus()
                    Throw New Exception(LoadLangText.LoadResourceText.LoadResText(gstrLangCapFile, "MESSAGE", "InvalidSerialNo"))
                End If
            End With

        Catch ex As Exception
            CheckInputFields = False
            MessageBox.Show(ex.Message.ToString, LoadLangText.LoadResourceText.LoadResText(gstrLangCapFile, "MESSAGE", "CriticalErr"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function


    Private Sub btnRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegister.Click
        Try
            ' Check register field and input full register info
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            ' Check register valid
            '''''''''''''''''''''
            If CheckInputFields() Then
                ' Validation runs only after CheckInputFields has put the trimmed entries into the
                ' globals it reads. An invalid pair shows a warning instead of the error dialog.
                If CheckRegisterValid() Then

                    ' Save register info
                    '''''''''''''''''''''
                    If SaveRegisterInfo() Then
                        MessageBox.Show(LoadLangText.LoadResourceText.LoadResText(gstrLangCapFile, "MESSAGE", "RegisterSuccess"), LoadLangText.LoadResourceText.LoadResText(gstrLangCapFile, "MESSAGE", "InfoCap"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ' The form closes only after both registry writes succeed. If a write
                        ' fails, the form stays open for another attempt.
                        Me.Close()
                    End If

                Else
                    MessageBox.Show(LoadLangText.LoadResourceText.LoadResText(gstrLangCapFile, "MESSAGE", "InvalidRegisterInfo"), LoadLangText.LoadResourceText.LoadResText(gstrLangCapFile, "MESSAGE", "RegErrCap"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If ' CheckRegisterValid
            End If ' CheckInputFields

        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, LoadLangText.LoadResourceText.LoadResText(gstrLangCapFile, "MESSAGE", "CriticalErr"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the name first, then the serial. After each write, a non-zero error code becomes a
    ''' localized RegisterError exception. On any failure the result is False and focus returns to
    ''' the name box.
    ''' </summary>
    Private Function SaveRegisterInfo() As Boolean
        Dim intRegErr As Integer

        SaveRegisterInfo = True

        Try
            ' Save register info
            '''''''''''''''''''''
            RegistryUtilityClass.WriteRegistry(Registry.LocalMachine, gcstrAppRegistySection, gcstrRegName, gstrRegName, intRegErr)
            If intRegErr <> 0 Then
                Throw New Exception(LoadLangText.LoadResourceText.LoadResText(gstrLangCapFile, "MESSAGE", "RegisterError"))
            End If

            RegistryUtilityClass.WriteRegistry(Registry.LocalMachine, gcstrAppRegistySection, gcstrSerialNo, gstrSerialNo, intRegErr)
            If intRegErr <> 0 Then
                Throw New Exception(LoadLangText.LoadResourceText.LoadResText(gstrLangCapFile, "MESSAGE", "RegisterError"))
            End If

        Catch ex As Exception
            SaveRegisterInfo = False
            txtRegName.Focus()
            MessageBox.Show(ex.Message.ToString, LoadLangText.LoadResourceText.LoadResText(gstrLangCapFile, "MESSAGE", "CriticalErr"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' LoadControlText gets the form and its tooltip control. It reports failure through its
    ''' ErrorException property rather than by throwing, so the property is rethrown here to reach
    ''' the message box.
    ''' </summary>
    Private Sub GetControlsResourceText()
        Dim lctControlText As LoadLangText.LoadControlText

        Try
            ' Load the control resource text based on the .INI file
            ' This is for register form setup
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            lctControlText = New LoadLangText.LoadControlText(gstrLangCapFile)
            With lctControlText
                .FormObject = Me
                .ToolTipControl = ttpfrmRegister

                .LoadControlResourceText()
                If Not .ErrorException Is Nothing Then Throw .ErrorException

            End With

            ' The reference is cleared only on success; on an exception the Catch skips this line.
            lctControlText = Nothing

        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, LoadLangText.LoadResourceText.LoadResText(gstrLangCapFile, "MESSAGE", "CriticalErr"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Process.Start hands the purchase address to the system's default handler for it. A failure
    ''' to launch is reported like the other errors.
    ''' </summary>
    Private Sub btnPurchase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPurchase.Click
        Try
            System.Diagnostics.Process.Start(gcstrOnlinePurchase)

        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, LoadLangText.LoadResourceText.LoadResText(gstrLangCapFile, "MESSAGE", "CriticalErr"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


End Class
