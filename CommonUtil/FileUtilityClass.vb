' Joins a directory and a file name with a backslash, trimming both and adding the separator only
' when the directory does not already end in one.
Imports System
Imports Microsoft.VisualBasic
Public Class FileUtilityClass

    Const ccstrPathSign As String = "\"
    Public Shared Function FilePath(ByVal strPath As String, ByVal strFile As String) As String
        FilePath = ""
        Try
            strPath = strPath.Trim
            strFile = strFile.Trim
            ' Example: "C:\App " and " x.txt" give "C:\App\x.txt", and an empty directory gives
            ' "\x.txt".
            If Right(strPath, 1) <> ccstrPathSign Then
                FilePath = strPath + ccstrPathSign + strFile
            Else
                FilePath = strPath + strFile
            End If
        Catch ex As Exception
            ' A Nothing argument fails at Trim and ends up here.
            FilePath = ""
        End Try
    End Function

End Class
