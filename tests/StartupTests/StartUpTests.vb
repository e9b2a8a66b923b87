Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports TranscendSQLReport

Public Class StartUpTests
    <Fact>
    Public Sub StartUpReadsLanguageDeletesOldLogAndShowsMainForm()
        ' No language stored: en-US and its file beside the exe.
        ResetRegistry()
        Assert.True(StartUp())
        Assert.Equal("en-US", TranscendSQL.gstrLangCode)
        Assert.Equal(ExeDir & "\LANGCAP\en-US\LANG.INI", TranscendSQL.gstrLangCapFile)
        Assert.True(File.Exists(TranscendSQL.gstrLangCapFile))

        ' A stored code is used as stored; Main shows frmMain with the texts of that code's file.
        Dim strLangDir As String = Path.Combine(ExeDir, "LANGCAP", "xx-XX")
        ' xx-XX is not a real culture, so the texts checked below can only come from this file.
        Directory.CreateDirectory(strLangDir)
        File.WriteAllText(Path.Combine(strLangDir, "LANG.INI"), "[frmMain]" & vbLf & "frmMain = Test Main" & vbLf &
                          "mnuHelpAbout = Test About" & vbLf & "sbMain.StatusBarPanel(0) = Test Ready" & vbLf)
        Dim strLog As String = Path.Combine(ExeDir, TranscendSQL.gcstrErrLogFileName)
        ' An old error log is planted so the run can show that start-up deletes it.
        File.WriteAllText(strLog, "old error")
        ResetRegistry("xx-XX")
        Dim strSeen As String = ""
        Try
            ' Main blocks in frmMain's message loop; this timer ticks on the same thread, waits
            ' until the form exists, records its state, stops itself and closes the form so Main
            ' returns.
            Using tmr As New Timer With {.Interval = 200}
                AddHandler tmr.Tick, Sub()
                                         Dim frm As frmMain = Application.OpenForms.OfType(Of frmMain).FirstOrDefault
                                         If frm Is Nothing Then Return
                                         tmr.Stop()
                                         ' mnuHelpRegister has no entry in the file, so its design
                                         ' text "&Register..." is expected.
                                         strSeen = String.Join("|", frm.Visible, frm.Text, frm.mnuHelpAbout.Text, frm.mnuHelpRegister.Text, frm.sbpMessage.Text)
                                         frm.Close()
                                     End Sub
                tmr.Start()
                TranscendSQL.Main()
            End Using
        Finally
            ' Cleanup runs even when Main throws, so the folder and the xx-XX setting do not leak
            ' into other tests.
            Directory.Delete(strLangDir, True)
            ResetRegistry()
        End Try
        Assert.Equal("True|Test Main|Test About|&Register...|Test Ready", strSeen)
        Assert.Equal("xx-XX", TranscendSQL.gstrLangCode)
        Assert.False(File.Exists(strLog))
    End Sub
End Class
