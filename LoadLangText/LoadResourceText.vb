Imports System.Windows.Forms
Imports RWINI

''' <summary>
''' Opens, reads and disposes a reader on every call, so each lookup reopens the file.
''' </summary>
Public Class LoadResourceText
    'Loading variable resource string
    Public Shared Function LoadResText(ByVal strINIFile As String, ByVal strSection As String, ByVal strKey As String) As String
        Dim rwObj As RWINI.RWINI = Nothing  'RWINI object
        Dim strTxt As String = ""   'Resource string text.
        Dim ex As Exception     'Save exception object

        Try
            'Pass parameter to create rwini object
            rwObj = New RWINI.RWINI(strINIFile)
            'Retrieve resource string from resource ini file and trim space for the string.
            strTxt = rwObj.GetINIKeyValue(strSection, strKey).Trim
        Catch ex
            'If there was wrong, so clear strTxt and display the error message.
            strTxt = ""
            ' Any failure shows a modal message box and returns an empty string to the caller.
            MessageBox.Show("Critical Error: " & ex.Message, "Critical Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            'Disposing rwini object
            If rwObj IsNot Nothing Then
                Call rwObj.Dispose()
            End If
            rwObj = Nothing
        End Try
        Return (strTxt)
    End Function
End Class
