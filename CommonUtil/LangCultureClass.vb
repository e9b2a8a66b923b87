' Reads and writes a language culture string under a registry key through RegistryUtilityClass,
' and builds the path of a language caption file. None of these methods raises an error to the
' caller: a failed read yields an empty string, a failed write reports -1 in intRtn, and a failed
' path build returns an empty string.
Imports Microsoft.Win32
Public Class LangCultureClass

    Public Shared Sub GetLangCulture(ByVal oReg As Microsoft.Win32.RegistryKey, ByVal strSectName As String, _
                                             ByVal strKeyName As String, ByRef strLang As String)

        Dim intRtn As Int32 = 0
        Dim objValue As Object = Nothing
        Try
            strLang = ""
            Call RegistryUtilityClass.ReadRegistry(oReg, strSectName, strKeyName, objValue, intRtn)
            ' ReadRegistry returns 0 whenever the subkey opens, even if the named value is absent;
            ' objValue is then Nothing and CStr turns it into an empty string.
            If intRtn = 0 Then
                strLang = CStr(objValue)
            Else
                strLang = ""
            End If
        Catch e As Exception
            strLang = ""
        End Try
    End Sub

    Public Shared Sub SaveLangCulture(ByVal oReg As Microsoft.Win32.RegistryKey, ByVal strSectName As String, _
                                      ByVal strKeyName As String, ByVal strVal As String, ByRef intRtn As Int32)
        Try
            RegistryUtilityClass.WriteRegistry(oReg, strSectName, strKeyName, strVal, intRtn)
        Catch e As Exception
            intRtn = -1
        End Try
    End Sub

    Public Shared Function LangCapFileName(ByVal strAppPath As String, ByVal strLangPath As String, ByVal strLangCode As String, ByVal strLangCapName As String) As String

        LangCapFileName = ""
        Try
            ' Any blank part leaves the result empty. Because `And` evaluates every operand, a
            ' Nothing argument throws and is caught below.
            If strAppPath.Trim <> "" And strLangPath.Trim <> "" And strLangCode.Trim <> "" And strLangCapName <> "" Then
                ' Example: "C:\App", "Lang", "en-US" and "cap.txt" give
                ' "C:\App\Lang\en-US\cap.txt".
                LangCapFileName = FileUtilityClass.FilePath(strAppPath, strLangPath)
                LangCapFileName = FileUtilityClass.FilePath(LangCapFileName, strLangCode)
                LangCapFileName = FileUtilityClass.FilePath(LangCapFileName, strLangCapName)

            End If
        Catch e As Exception
            LangCapFileName = ""
        End Try
    End Function


End Class
