Imports Xunit
Imports StringFormatPattern
Imports PareseSQLContent

Public Class TextRuleTests
    <Fact>
    Public Sub FillPatternFillsFormatsAndStops()
        Dim objFill As New StringFillPattern
        Dim ci As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Try
            ' x copies, & upper-cases, ! lower-cases, anything else is a literal; leftover input is dropped
            Assert.Equal("Ab-Cd", objFill.FillStringPattern(" aBCdE ", "&!-xx"))
            ' the input runs out first: the literal after it is not written
            Assert.Equal("a-b", objFill.FillStringPattern("ab", "x-x-x"))
            ' numeric and date input take the pattern as a format unless it holds x, & or !
            Assert.Equal("1,234.50", objFill.FillStringPattern("1234.5", "#,##0.00"))
            Assert.Equal("12-34", objFill.FillStringPattern("12345", "xx-xx"))
            Assert.Equal("05/03/2024", objFill.FillStringPattern("2024-03-05", "dd/MM/yyyy"))
            Assert.Equal("abc", objFill.FillStringPattern(" abc ", ""))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = ci
        End Try
    End Sub

    <Fact>
    Public Sub ParseSQLEscapesQuotesAndBars()
        Assert.Equal("it''s a!b" & vbCrLf & "x ""y""", PareseSQLText.ParseSQL(" it's a|b" & vbCrLf & "x ""y"" "))
        Assert.Null(PareseSQLText.ParseSQL(Nothing))
    End Sub
End Class
