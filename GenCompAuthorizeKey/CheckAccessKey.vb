Public Class CheckAccessKey
    Public Shared Function IsValidKey(ByVal strAppKey As String, _
            ByVal strUserKey As String, _
            ByVal strKeyCode As String, _
            Optional ByVal strPattern As String = "", _
            Optional ByVal strValidChars As String = "") As Boolean
        Dim objGenKey As New GenAccessKey
        Try
            With objGenKey
                If Not strAppKey Is Nothing And Not strUserKey Is Nothing Then
                    If strUserKey.Trim <> "" And strAppKey.Trim <> "" Then
                        ' if configuration application is set a user key must be pattern
                        ' application and validate characters
                        ' Thus, configuration application must generate the same key value
                        ' for relationship user key value and pattern, validate characters
                        ' so you need user key (userkey - pattern,validate characters)
                        '   Appplication Key
                        '   User key
                        '   <Componenent Name>.Pattern 
                        '   <Componenent Name>.ValidChars
                        ' if pattern is blank and validate characters key are blank
                        ' mean component use key
                        ' default of component

                        If strPattern.Trim <> "" Then .KeyPattern = strPattern.Trim
                        If strValidChars.Trim <> "" Then .KeyContainCharacters = strValidChars.Trim
                        If strKeyCode.Trim.ToLower = .GenKey(strAppKey, strUserKey).Trim.ToLower Then
                            Return True
                        End If
                    End If
                End If
            End With

        Catch
            Return False
        End Try
        Return False
    End Function
End Class
