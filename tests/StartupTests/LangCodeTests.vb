Imports Xunit

Public Class LangCodeTests
    Private Shared Function Mapped(ByVal strCode As String) As String
        Dim t As Type = GetType(TranscendSQLReport.frmMain).Assembly.GetType("TranscendSQLReport.TranscendSQL")
        Dim args As Object() = {strCode}
        t.GetMethod("DetermineLangCode").Invoke(Nothing, args)
        Return CStr(args(0))
    End Function

    <Fact>
    Public Sub DetermineLangCodeMapsCultures()
        Assert.Equal("de-DE", Mapped("de-AT"))
        Assert.Equal("zh-CHT", Mapped("zh-TW"))
        Assert.Equal("zh-SG", Mapped("zh-SG"))
        Assert.Equal("en-US", Mapped("ja-JP"))
    End Sub
End Class
