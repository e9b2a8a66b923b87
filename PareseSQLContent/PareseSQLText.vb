''' <summary>
''' Trims the SQL text, then copies it one character at a time, doubling each single quote and
''' turning each pipe into an exclamation mark, so "it's|x" becomes "it''s!x".
''' </summary>
Public Class PareseSQLText
    Public Shared Function ParseSQL(ByVal strSQL As String) As String
        Dim tmpstr As String = Nothing
        Dim i As Integer
        Dim strResult As String = ""
        Try
            tmpstr = strSQL.Trim
            If tmpstr.Length > 0 Then
                For i = 0 To tmpstr.Length - 1
                    Dim charCode As Integer = AscW(tmpstr.Substring(i, 1))
                    If charCode = 10 OrElse charCode = 13 Then
                        strResult = strResult & tmpstr.Substring(i, 1)
                    ElseIf charCode = 124 Then
                        strResult = strResult & "!"
                    ElseIf charCode = 39 Then
                        strResult = strResult & "''"
                    ElseIf charCode = 34 Then
                        ' This literal is one double quote, so double quotes pass through
                        ' unchanged.
                        strResult = strResult & """"
                    Else
                        strResult = strResult & tmpstr.Substring(i, 1)
                    End If
                Next
            Else
                strResult = tmpstr
            End If
        Catch ex As Exception
            ' A Nothing input makes Trim throw before tmpstr is set, so Nothing is returned.
            strResult = tmpstr
        End Try
        Return strResult
    End Function
End Class
