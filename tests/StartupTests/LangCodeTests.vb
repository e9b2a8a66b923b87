Imports Xunit
Imports TranscendSQLReport

Public Class LangCodeTests
    Private Shared Function Mapped(ByVal strCode As String) As String
        TranscendSQL.DetermineLangCode(strCode)
        Return strCode
    End Function

    <Fact>
    Public Sub DetermineLangCodeMapsCultures()
        Assert.Equal("de-DE", Mapped("de-AT"))
        Assert.Equal("zh-CHT", Mapped("zh-TW"))
        Assert.Equal("zh-SG", Mapped("zh-SG"))
        Assert.Equal("en-US", Mapped("ja-JP"))
        ' A one-letter code cannot be mapped: the error is shown and the code is kept.
        Using box As New BoxCatcher
            Assert.Equal("d", Mapped("d"))
            Assert.Single(box.Shown)
            Assert.Contains("GetGeneralSystemInfo", box.Shown(0))
        End Using
    End Sub
End Class
