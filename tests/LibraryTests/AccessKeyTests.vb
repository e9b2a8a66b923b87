Imports Xunit
Imports GenCompAuthorizeKey
Imports StringEncodeEncrypt

' The application keys and character sets here are made up for the tests; no product name or
' key constant is used, and no made-up key is ever given to the StringEncodeEncrypt classes.
Public Class AccessKeyTests
    Private Const AppKey As String = "UnitTestApp"
    Private Const Chars As String = "QRSTUVWXYZ23456789"

    <Fact>
    Public Sub GenKeyFollowsPatternAndIsValidKeyChecksIt()
        Dim strKey As String = New GenAccessKey("&&&-&&&&", Chars).GenKey(AppKey, "Some User")
        Assert.Matches("^[" & Chars & "]{3}-[" & Chars & "]{4}$", strKey)
        Assert.True(CheckAccessKey.IsValidKey(AppKey, "Some User", strKey.ToLower, "&&&-&&&&", Chars))
        Assert.False(CheckAccessKey.IsValidKey(AppKey, "Other User", strKey, "&&&-&&&&", Chars))
        Assert.False(CheckAccessKey.IsValidKey(AppKey, "", strKey, "&&&-&&&&", Chars))
        Assert.False(CheckAccessKey.IsValidKey(AppKey, Nothing, strKey, "&&&-&&&&", Chars))
        Assert.False(CheckAccessKey.IsValidKey(AppKey, "Some User", Nothing, "&&&-&&&&", Chars))
        ' a pattern without "&" falls back to the default pattern of four groups of five
        Assert.Matches("^(\w|[!@#?$%]){5}(-(\w|[!@#?$%]){5}){3}$", New GenAccessKey("abc").GenKey(AppKey, "Some User"))
        Assert.Equal("", New GenAccessKey().GenKey(AppKey, " "))
    End Sub

    <Fact>
    Public Sub EncryptersRefuseWorkWithoutAccessKey()
        Dim b43 As New Base43Code("", "")
        Assert.Equal("", b43.Base43Encode("abc"))
        Assert.Equal("", b43.Base43Decode("000"))
        Assert.Contains("Access Key", b43.ErrorException.Message)

        Dim four As New FourDigitStringEncrypt(Nothing, Nothing)
        Assert.Equal("", four.String4DigitEncrypt("abc"))
        Assert.NotNull(four.ErrorException)
        four = New FourDigitStringEncrypt("", "")
        Assert.Equal("", four.String4DigitDecrypt("abcd"))
        Assert.Contains("Access Key", four.ErrorException.Message)
        Assert.Equal("", New FourDigitStringEncrypt("", "").String4DigitEncrypt(""))

        Dim six As New SixDigitStringEncrypt("", "")
        Assert.Equal("", six.String6DigitEncrypt("abc"))
        Assert.Contains("Access Key", six.ErrorException.Message)
        six = New SixDigitStringEncrypt("", "")
        Assert.Equal("", six.String6DigitDecrypt("abcdef"))
        Assert.NotNull(six.ErrorException)
        Assert.Equal("", New SixDigitStringEncrypt("", "").String6DigitDecrypt(""))
    End Sub
End Class
