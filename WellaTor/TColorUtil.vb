' Turns color names into System.Drawing.Color values, falling back to black for any name that is
' not one of the known colors. ColorNameExist checks a name against the known colors listed by the
' Color type converter, and each Set method calls it before parsing a name, so unknown names are
' replaced by "black". Both Set overloads retry with black if parsing fails. The four-name
' overload builds one color from the alpha, red, green and blue channels of four separate named
' colors.
Imports System.Drawing

Public Class TColorUtil

    ' Returns True if a known color has the given name.
    Public Shared Function ColorNameExist(ByVal strColorName As String) As Boolean

        Dim blnSuccess As Boolean
        Dim objColorProperty As System.Type
        Dim objColor As System.Drawing.Color
        Dim objConverter As System.ComponentModel.TypeConverter
        Dim objStandardValues As System.Collections.IEnumerable

        blnSuccess = False
        Try
            ' A blank or whitespace-only name jumps to the label at the end of the Try and returns
            ' False. A Nothing name throws on Trim and is caught, which also gives False.
            If strColorName.Trim = "" Then
                GoTo ErrorHandler
            Else
                ' Enumerate all color names.
                objColorProperty = GetType(System.Drawing.Color)
                ' The Color type converter's standard values are the known colors, so the loop
                ' below is a linear scan over the whole list.
                objConverter = System.ComponentModel.TypeDescriptor.GetConverter(objColorProperty)
                objStandardValues = objConverter.GetStandardValues()
                ' Both sides are trimmed and lowercased, so " RED " matches "Red". A string such
                ' as "#FF0000" is not any known color's name and gives False, even though the
                ' converter could parse it.
                For Each objColor In objStandardValues
                    ' If the color has the specified name, 
                    ' return True.
                    If System.ComponentModel.TypeDescriptor.GetConverter(objColor).ConvertToString(objColor).ToLower.Trim = strColorName.ToLower.Trim Then
                        blnSuccess = True
                        ' The label sits at the end of the Try block, so this jump leaves the loop
                        ' and reaches the Return with True still set.
                        GoTo ErrorHandler
                    End If
                Next
            End If
ErrorHandler:
        Catch ExceptionError As Exception
            blnSuccess = False
        End Try

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Trims the name and parses it when it is a known color; any other name gives opaque black.
    ''' </summary>
    Public Shared Function SetColorFromName(ByVal strColorName As String) As Color

        Dim objColor As Color
        Dim strColorNameTemp As String

        strColorNameTemp = "black"
        Try
            If ColorNameExist(strColorName) Then
                strColorNameTemp = strColorName.Trim
            End If
            ' The name reaching the converter is either "black" or a name ColorNameExist already
            ' matched, so this parse normally succeeds.
            objColor = CType(System.ComponentModel.TypeDescriptor.GetConverter( _
                                GetType(System.Drawing.Color)). _
                                ConvertFromString(strColorNameTemp), System.Drawing.Color)
        Catch ExceptionError As Exception
            ' This second attempt parses "black" on its own, so an unexpected failure above still
            ' yields black.
            Try
                strColorNameTemp = "black"
                objColor = CType(System.ComponentModel.TypeDescriptor.GetConverter( _
                                    GetType(System.Drawing.Color)). _
                                    ConvertFromString(strColorNameTemp), System.Drawing.Color)
            Catch
            End Try
        End Try
        ' If the fallback also fails, objColor keeps the default Color value.
        Return objColor

    End Function

    ''' <summary>
    ''' Builds a color from four sources: alpha from the first name, red from the second, green from
    ''' the third and blue from the fourth. Each unknown name counts as black, whose channels are
    ''' A=255 and R=G=B=0.
    ''' </summary>
    Public Shared Function SetColorAlphaBlendFromName(ByVal strColor1 As String,
                                                     ByVal strColor2 As String,
                                                     ByVal strColor3 As String,
                                                     ByVal strColor4 As String) As Color

        Dim objColor1, objColor2, objColor3, objColor4 As Color
        Dim strColorNameTemp1, strColorNameTemp2, strColorNameTemp3, strColorNameTemp4 As String

        strColorNameTemp1 = "black"
        strColorNameTemp2 = "black"
        strColorNameTemp3 = "black"
        strColorNameTemp4 = "black"

        Try
            If ColorNameExist(strColor1) Then
                strColorNameTemp1 = strColor1.Trim
            End If
            If ColorNameExist(strColor2) Then
                strColorNameTemp2 = strColor2.Trim
            End If
            If ColorNameExist(strColor3) Then
                strColorNameTemp3 = strColor3.Trim
            End If
            If ColorNameExist(strColor4) Then
                strColorNameTemp4 = strColor4.Trim
            End If

            ' Only one channel is kept from each parsed color. The three other channels of each
            ' source color have no effect on the result.
            Dim intA As Integer = CType(System.ComponentModel.TypeDescriptor.GetConverter(
                                    GetType(System.Drawing.Color)).
                                    ConvertFromString(strColorNameTemp1), System.Drawing.Color).A
            objColor2 = CType(System.ComponentModel.TypeDescriptor.GetConverter(
                                    GetType(System.Drawing.Color)).
                                    ConvertFromString(strColorNameTemp2), System.Drawing.Color)
            Dim intR As Integer = objColor2.R
            objColor3 = CType(System.ComponentModel.TypeDescriptor.GetConverter(
                                    GetType(System.Drawing.Color)).
                                    ConvertFromString(strColorNameTemp3), System.Drawing.Color)
            Dim intG As Integer = objColor3.G
            objColor4 = CType(System.ComponentModel.TypeDescriptor.GetConverter(
                                    GetType(System.Drawing.Color)).
                                    ConvertFromString(strColorNameTemp4), System.Drawing.Color)
            Dim intB As Integer = objColor4.B
            ' With the inputs "Red", "Red", "Lime" and "Blue", the channels are A=255, R=255,
            ' G=255 and B=255, so the result is opaque white.
            objColor1 = Color.FromArgb(intA, intR, intG, intB)
        Catch ExceptionError As Exception
            Try
                ' Every channel in the recovery path comes from black, so the result is opaque
                ' black (255, 0, 0, 0).
                strColorNameTemp1 = "black"

                objColor4 = CType(System.ComponentModel.TypeDescriptor.GetConverter(
                                        GetType(System.Drawing.Color)).
                                        ConvertFromString(strColorNameTemp1), System.Drawing.Color)
                Dim intA As Integer = objColor4.A
                objColor3 = CType(System.ComponentModel.TypeDescriptor.GetConverter(
                                        GetType(System.Drawing.Color)).
                                        ConvertFromString(strColorNameTemp1), System.Drawing.Color)
                Dim intR As Integer = objColor3.R
                objColor2 = CType(System.ComponentModel.TypeDescriptor.GetConverter(
                                        GetType(System.Drawing.Color)).
                                        ConvertFromString(strColorNameTemp1), System.Drawing.Color)
                Dim intG As Integer = objColor2.G
                Dim intB As Integer = CType(System.ComponentModel.TypeDescriptor.GetConverter(
                                    GetType(System.Drawing.Color)).
                                    ConvertFromString(strColorNameTemp1), System.Drawing.Color).B
                objColor1 = Color.FromArgb(intA, intR, intG, intB)
            Catch
            End Try
        End Try

        Return objColor1

    End Function

    ''' <summary>
    ''' Returns the named color (black if the name is unknown) with its alpha replaced by intAlpha,
    ''' keeping its red, green and blue channels.
    ''' </summary>
    Public Shared Function SetColorAlphaBlendFromName(ByVal intAlpha As Integer,
                                                     ByVal strColorName As String) As Color

        Dim objColor As Color
        Dim strColorNameTemp As String

        strColorNameTemp = "black"
        Try
            If ColorNameExist(strColorName) Then
                strColorNameTemp = strColorName.Trim
            End If
            ' With intAlpha 128 and "Red", the result is ARGB (128, 255, 0, 0). FromArgb throws
            ' when the alpha is outside 0 to 255.
            objColor = Color.FromArgb(intAlpha, CType(System.ComponentModel.TypeDescriptor.GetConverter(
                                        GetType(System.Drawing.Color)).
                                        ConvertFromString(strColorNameTemp), System.Drawing.Color))
        Catch ExceptionError As Exception
            Try
                strColorNameTemp = "black"
                ' The same intAlpha is reused here, so an out-of-range alpha throws again. That
                ' exception is swallowed, and objColor keeps the default Color value.
                objColor = Color.FromArgb(intAlpha, CType(System.ComponentModel.TypeDescriptor.GetConverter(
                                        GetType(System.Drawing.Color)).
                                        ConvertFromString(strColorNameTemp), System.Drawing.Color))
            Catch
            End Try
        End Try

        Return objColor

    End Function

End Class
