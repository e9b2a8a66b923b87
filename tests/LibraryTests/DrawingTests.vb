Imports Xunit
Imports System.Drawing
Imports WellaTor

''' <summary>
''' SetupFontClass is expected to return the named family at the requested size; the test needs a
''' family that is installed on the machine running it.
''' </summary>
Public Class DrawingTests
    <Fact>
    Public Sub SetupFontClassGivesNamedFontOrSansSerif()
        Dim f As Font = LanmeTro.LanmeTro.SetupFontClass("DejaVu Serif", 12)
        Assert.Equal("DejaVu Serif", f.FontFamily.Name)
        Assert.Equal(12.0F, f.Size)
        ' An unknown family falls back to the generic sans-serif family instead of failing, while
        ' a size of zero yields Nothing rather than a Font, so callers must check for Nothing.
        Assert.Equal(FontFamily.GenericSansSerif.Name, LanmeTro.LanmeTro.SetupFontClass("No Such Font Family", 10).FontFamily.Name)
        Assert.Null(LanmeTro.LanmeTro.SetupFontClass("DejaVu Serif", 0))
    End Sub

    <Fact>
    Public Sub ColorNamesAndAlphaBlends()
        ' Lookup trims the blanks and ignores case, so " steelBlue " is found.
        Assert.True(TColorUtil.ColorNameExist(" steelBlue "))
        Assert.False(TColorUtil.ColorNameExist("no-such-colour"))
        ' ToArgb compares only the channel values, because a Color from a known name and one built
        ' from ARGB are not equal under Color equality.
        Assert.Equal(Color.SteelBlue.ToArgb, TColorUtil.SetColorFromName(" SteelBlue ").ToArgb)
        Assert.Equal(Color.Black.ToArgb, TColorUtil.SetColorFromName("no-such-colour").ToArgb)
        Assert.Equal(Color.FromArgb(128, 255, 0, 0), TColorUtil.SetColorAlphaBlendFromName(128, "Red"))
        Assert.Equal(Color.FromArgb(64, 0, 0, 0), TColorUtil.SetColorAlphaBlendFromName(64, "no-such-colour"))
    End Sub

    ' Alpha from the first colour, red, green and blue from the others; an unknown name is black.
    <Fact>
    Public Sub FourNameAlphaBlendTakesOneChannelFromEachColour()
        ' Worked case: alpha 0 comes from Transparent, red 0 from black (the unknown name), green
        ' 255 from Lime and blue 255 from Blue.
        Assert.Equal(Color.FromArgb(0, 0, 255, 255), TColorUtil.SetColorAlphaBlendFromName("Transparent", "no-such-colour", "Lime", "Blue"))
    End Sub
End Class
