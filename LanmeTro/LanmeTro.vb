Option Explicit On
Option Strict On

Imports System.Drawing
Imports System.Drawing.Text

Public Class LanmeTro

    Public Shared Function CheckFontFamily(ByVal strFontFamily As String) As FontFamily

        'Creates a family by checking if font exists on system
        'If not exists, uses Generic Sans Serif

        Try
            Return New FontFamily(strFontFamily)
        Catch ex As ArgumentException
            ' A family name that is not installed makes the constructor throw ArgumentException.
            Return New FontFamily(GenericFontFamilies.SansSerif)
        End Try

    End Function

    Public Shared Function SetupFontClass(ByVal strFont As String, _
                                          ByVal intFontSize As Integer) As Font

        'Sets up and returns a Font class based on given string font
        '   string and integer font size

        Dim objReturnFont As Font

        objReturnFont = Nothing

        Try
            ' A size of zero or less, or any other failure, is swallowed here, so callers receive
            ' Nothing and must check for it.
            objReturnFont = New Font(CheckFontFamily(strFont), intFontSize)
        Catch objException As Exception

        End Try

        Return objReturnFont

    End Function

End Class
