Imports Xunit
Imports TranscendSQLReport
Imports CommonUtil.LangCultureClass
Imports LoadLangText.LoadResourceText

''' <summary>About and Register as a user runs them, with German stored as the language.</summary>
Public Class FormTests
    <Fact>
    Public Sub AboutShowsProductAndSavesChosenLanguage()
        ' German is stored before StartUp so it becomes the running language the forms load their
        ' texts from.
        ResetRegistry("de-DE")
        Assert.True(StartUp())
        ' BoxCatcher is created first so its timer is already running when the form opens a
        ' message box; Using disposes both even when an assertion fails.
        Using box As New BoxCatcher, frm As New frmAbout
            frm.Show()
            ' All captions are joined by "|" so one assertion shows every mismatch; the serial
            ' label is expected to be empty.
            Assert.Equal("Über TranscendSQL Report|TranscendSQL Report|1.00|1202|Nicht registrierte Version||Sprache:|Online &kaufen",
                         String.Join("|", frm.Text, frm.lblProduct.Text, frm.lblVersion.Text, frm.lblbuildVersion.Text, frm.lblRegName.Text, frm.lblSerialNo.Text, frm.lblLangCap.Text, frm.btnPurchase.Text))
            Assert.Equal("Gewählte Sprache speichern und schließen", frm.ttpfrmAbout.GetToolTip(frm.btnOkay))
            ' Index 3 is the stored de-DE; index 4 is the entry that saves fr-FR below.
            Assert.Equal(3, frm.lstLang.SelectedIndex)
            frm.lstLang.SelectedIndex = 4
            ' PerformClick runs synchronously; the message box's modal loop lets the catcher's
            ' timer fire on this thread, record the box and close it, so the click returns.
            frm.btnOkay.PerformClick()
            Assert.Equal({"Information|Bitte starten Sie TranscendSQL Report neu, um die gewählte Sprache zu verwenden."}, box.Shown)
            Assert.Equal("fr-FR", RegValue("LANG"))
            Assert.False(frm.Visible)
        End Using
        ' The stored language is selected; choosing the running one saves it without a message.
        Using box As New BoxCatcher, frm As New frmAbout
            frm.Show()
            ' The list follows the stored fr-FR, not the running de-DE.
            Assert.Equal(4, frm.lstLang.SelectedIndex)
            frm.lstLang.SelectedIndex = 3
            frm.btnOkay.PerformClick()
            Assert.Empty(box.Shown)
            Assert.Equal("de-DE", RegValue("LANG"))
        End Using
        ' Leaves the key removed so later tests do not inherit German.
        ResetRegistry()
    End Sub

    <Fact>
    Public Sub RegisterChecksInputAndRejectsMadeUpSerial()
        ResetRegistry("de-DE")
        Assert.True(StartUp())
        Using box As New BoxCatcher, frm As New frmRegister
            frm.Show()
            Assert.Equal("TranscendSQL Report registrieren|Registrierungsname|True|True",
                         String.Join("|", frm.Text, frm.lblRegName.Text, frm.txtRegName.Enabled, frm.btnRegister.Enabled))
            Assert.Equal("Die Seriennummer Ihrer Lizenz", frm.ttpfrmRegister.GetToolTip(frm.txtSerialNo))
            ' Three clicks, each with one more field filled: no name, no serial, then a made-up
            ' serial, giving the three messages in that order.
            frm.btnRegister.PerformClick()
            frm.txtRegName.Text = "Test User"
            frm.btnRegister.PerformClick()
            frm.txtSerialNo.Text = "ABCD-EFGH-IJKL-MNOP"
            frm.btnRegister.PerformClick()
            Assert.Equal({"Kritischer Fehler|Bitte geben Sie den Registrierungsnamen ein.",
                          "Kritischer Fehler|Bitte geben Sie die Seriennummer ein.",
                          "Registrierungsfehler|Registrierungsname oder Seriennummer ist ungültig."}, box.Shown)
            ' A rejected registration writes neither value and leaves the form open.
            Assert.Null(RegValue("Reg_Name"))
            Assert.Null(RegValue("Serial"))
            Assert.True(frm.Visible)
        End Using
        ' A stored name and serial are shown and locked; the About box still says unregistered.
        ResetRegistry("de-DE", "Test User", "ABCD-EFGH-IJKL-MNOP")
        Using box As New BoxCatcher, frm As New frmRegister
            frm.Show()
            Assert.Empty(box.Shown)
            Assert.Equal("Test User|ABCD-EFGH-IJKL-MNOP|False|False|False|False",
                         String.Join("|", frm.txtRegName.Text, frm.txtSerialNo.Text, frm.txtRegName.Enabled, frm.txtSerialNo.Enabled, frm.btnRegister.Enabled, frm.btnPurchase.Enabled))
        End Using
        Using frm As New frmAbout
            frm.Show()
            Assert.Equal("Nicht registrierte Version", frm.lblRegName.Text)
        End Using
        ResetRegistry()
    End Sub

    <Fact>
    Public Sub EveryListedLanguageHasItsTexts()
        Using frm As New frmAbout
            ' The code is taken from after the first "(" with the trailing ")" trimmed, e.g. "X
            ' (de-DE)" gives "de-DE".
            For Each strItem As String In frm.lstLang.Items
                Dim strCode As String = strItem.Substring(strItem.IndexOf("(") + 1).TrimEnd(")"c)
                ' The text file is looked up beside the program, under that code's language
                ' folder.
                Dim strFile As String = LangCapFileName(ExeDir, TranscendSQL.gcstrLangCapPath, strCode, TranscendSQL.gcstrLangFileName)
                For Each strKey As String In {"CriticalErr", "UnRegister", "ReRunApp", "InfoCap", "InvalidRegName", "InvalidSerialNo", "RegisterSuccess", "InvalidRegisterInfo", "RegErrCap", "RegisterError"}
                    ' The failure message names the code and key, so a missing text points
                    ' straight at its entry.
                    Assert.True(LoadResText(strFile, "MESSAGE", strKey) <> "", strCode & " " & strKey)
                Next
                For Each strForm As String In {"frmMain", "frmAbout", "frmRegister"}
                    ' Each form's caption sits under a key with the form's own name in the form's
                    ' section.
                    Assert.True(LoadResText(strFile, strForm, strForm) <> "", strCode & " " & strForm)
                Next
            Next
        End Using
    End Sub
End Class
