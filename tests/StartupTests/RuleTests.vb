Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit
Imports CommonUtil
Imports LoadLangText

''' <summary>The rules the screens rest on: language texts, registry, language file paths.</summary>
Public Class RuleTests
    Private Shared Function WriteIni(ByVal strText As String) As String
        ' GetTempFileName creates an empty file with a unique name; its contents are replaced here
        ' and the caller deletes it.
        Dim strFile As String = Path.GetTempFileName()
        File.WriteAllText(strFile, strText)
        Return strFile
    End Function

    <Fact>
    Public Sub LoadControlTextAppliesFormTexts()
        ' The section is named after the form; the keys cover the caption, font size, a label
        ' nested in a panel, the second status bar panel, a button and its tooltip.
        Dim strFile As String = WriteIni("[frmT]" & vbLf & "frmT = Caption" & vbLf & "FORM_FONTSIZE = 12" & vbLf & "lblInner = Inner text" & vbLf &
                                         "sbT.StatusBarPanel(1) = Second" & vbLf & "btnA = Button" & vbLf & "btnA.TOOLTIP = Tip" & vbLf)
        Using frm As New Form With {.Name = "frmT", .Text = "design"}, tip As New ToolTip
            ' The label sits inside a panel so the lookup has to reach nested controls, not only
            ' the form's own.
            Dim lbl As New Label With {.Name = "lblInner"}, pan As New Panel With {.Name = "panA"}, btn As New Button With {.Name = "btnA"}
            Dim sb As New StatusBar With {.Name = "sbT"}
            pan.Controls.Add(lbl)
            ' Panel indexes are zero-based: only index 1 has an entry, so the first panel keeps
            ' "first".
            sb.Panels.AddRange({New StatusBarPanel With {.Text = "first"}, New StatusBarPanel})
            frm.Controls.AddRange({pan, btn, sb})
            ' The tooltip control is supplied so the btnA.TOOLTIP entry has a target.
            Dim lct As New LoadControlText(strFile) With {.FormObject = frm, .ToolTipControl = tip}
            lct.LoadControlResourceText()
            Assert.Null(lct.ErrorException)
            Assert.Equal("Caption|12|Inner text|first|Second|Button|Tip",
                         String.Join("|", frm.Text, frm.Font.Size, lbl.Text, sb.Panels(0).Text, sb.Panels(1).Text, btn.Text, tip.GetToolTip(btn)))

            ' A file that is not there changes nothing; no file given lands in ErrorException.
            frm.Text = "design"
            ' Only the caption is checked for a missing file; ErrorException is not.
            lct = New LoadControlText(strFile & ".missing") With {.FormObject = frm}
            lct.LoadControlResourceText()
            Assert.Equal("design", frm.Text)
            lct = New LoadControlText("") With {.FormObject = frm}
            lct.LoadControlResourceText()
            Assert.Equal("design", frm.Text)
            Assert.Contains("Cannot establish", lct.ErrorException.Message)
        End Using
        File.Delete(strFile)
    End Sub

    <Fact>
    Public Sub LoadResTextReadsTrimmedValue()
        Dim strFile As String = WriteIni("[MESSAGE]" & vbLf & "InfoCap =   Info  " & vbLf)
        ' Section and key match regardless of case, and spaces around the value are trimmed.
        Assert.Equal("Info", LoadResourceText.LoadResText(strFile, "message", "infocap"))
        ' A missing key yields an empty string, not Nothing.
        Assert.Equal("", LoadResourceText.LoadResText(strFile, "MESSAGE", "Missing"))
        File.Delete(strFile)
        ' An unusable file name shows the error in a message box and gives "".
        Using box As New BoxCatcher
            ' BoxCatcher keeps "caption|text", so this checks both the caption and the start of
            ' the text.
            Assert.Equal("", LoadResourceText.LoadResText(Nothing, "MESSAGE", "InfoCap"))
            Assert.Single(box.Shown)
            Assert.StartsWith("Critical Error|Critical Error: ", box.Shown(0))
        End Using
    End Sub

    <Fact>
    Public Sub RegistryAndLangCultureWriteAndRead()
        Const cstrKey As String = "SOFTWARE\StartupTestsKey"
        Dim objValue As Object = "unchanged", intRtn As Integer, strLang As String = "x"
        ' DeleteSubKeyTree with False does not throw when the key is absent, so each run starts
        ' without it.
        Registry.LocalMachine.DeleteSubKeyTree(cstrKey, False)
        ' Missing key: -1 and the value is left as passed; the language comes back empty.
        RegistryUtilityClass.ReadRegistry(Registry.LocalMachine, cstrKey, "LANG", objValue, intRtn)
        Assert.Equal(-1, intRtn)
        Assert.Equal("unchanged", objValue)
        ' strLang starts as "x" so the test can see it replaced by "".
        LangCultureClass.GetLangCulture(Registry.LocalMachine, cstrKey, "LANG", strLang)
        Assert.Equal("", strLang)

        ' Writing creates the key; reading gives the value back; a missing name under it is 0 and Nothing.
        LangCultureClass.SaveLangCulture(Registry.LocalMachine, cstrKey, "LANG", "de-DE", intRtn)
        Assert.Equal(0, intRtn)
        LangCultureClass.GetLangCulture(Registry.LocalMachine, cstrKey, "LANG", strLang)
        Assert.Equal("de-DE", strLang)
        RegistryUtilityClass.WriteRegistry(Registry.LocalMachine, cstrKey, "Reg_Name", "Test User", intRtn)
        RegistryUtilityClass.ReadRegistry(Registry.LocalMachine, cstrKey, "Reg_Name", objValue, intRtn)
        ' Return code and value are joined so one assertion checks both.
        Assert.Equal("0|Test User", intRtn & "|" & CStr(objValue))
        RegistryUtilityClass.ReadRegistry(Registry.LocalMachine, cstrKey, "Nothing_Here", objValue, intRtn)
        Assert.Equal(0, intRtn)
        Assert.Null(objValue)
        ' A failed write is -1.
        RegistryUtilityClass.WriteRegistry(Nothing, cstrKey, "LANG", "x", intRtn)
        Assert.Equal(-1, intRtn)
        ' Removes the test key so a rerun starts clean.
        Registry.LocalMachine.DeleteSubKeyTree(cstrKey, False)
    End Sub

    <Fact>
    Public Sub LangCapFileNameAndFilePathJoinWithBackslash()
        ' A trailing backslash on the first part is not doubled, so both forms give the same path.
        Assert.Equal("C:\App\LANGCAP\de-DE\LANG.INI", LangCultureClass.LangCapFileName("C:\App", "LANGCAP", "de-DE", "LANG.INI"))
        Assert.Equal("C:\App\LANGCAP\de-DE\LANG.INI", LangCultureClass.LangCapFileName("C:\App\", "LANGCAP", "de-DE", "LANG.INI"))
        ' A blank code or a Nothing part gives "" instead of a partial path.
        Assert.Equal("", LangCultureClass.LangCapFileName("C:\App", "LANGCAP", " ", "LANG.INI"))
        Assert.Equal("", LangCultureClass.LangCapFileName("C:\App", Nothing, "de-DE", "LANG.INI"))
        ' FilePath trims spaces around both parts before joining.
        Assert.Equal("C:\App\a.txt", FileUtilityClass.FilePath(" C:\App ", " a.txt "))
        Assert.Equal("C:\App\a.txt", FileUtilityClass.FilePath("C:\App\", "a.txt"))
        ' A Nothing directory gives "".
        Assert.Equal("", FileUtilityClass.FilePath(Nothing, "a.txt"))
    End Sub
End Class
