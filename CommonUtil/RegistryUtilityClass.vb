' Writes and reads one named value under a subkey of a caller-supplied registry key, reporting the
' outcome through intRtn as 0 on success or -1 on any exception instead of throwing. Writing opens
' the subkey as writable, creates it when it is absent, and closes it in Finally. Reading opens
' the subkey read-only and treats a missing subkey as a failure, which leaves Value unchanged.
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Public Class RegistryUtilityClass

    Public Shared Sub WriteRegistry(ByVal ParentKey As Microsoft.Win32.RegistryKey, ByVal SubKey As String, ByVal ValueName As String, _
        ByVal Value As Object, ByRef intRtn As Integer)

        Dim tmpSubKey As RegistryKey = Nothing
        Try
            '
            '1. Initial
            '
            intRtn = 0

            '
            '2. Open SubKey;
            '   if it is not existed then create it
            '
            tmpSubKey = ParentKey.OpenSubKey(SubKey, True)
            If tmpSubKey Is Nothing Then
                tmpSubKey = ParentKey.CreateSubKey(SubKey)
            End If

            '
            '3. Write Value
            '
            tmpSubKey.SetValue(ValueName, Value)


        Catch e As Exception

            intRtn = -1
        Finally
            ' Closing here releases the subkey handle even when SetValue throws. The caller's
            ' ParentKey stays open.
            If tmpSubKey IsNot Nothing Then tmpSubKey.Close()
        End Try
    End Sub

    Public Shared Sub ReadRegistry(ByVal ParentKey As Microsoft.Win32.RegistryKey, ByVal SubKey As String, ByVal ValueName As String, _
        ByRef Value As Object, ByRef intRtn As Integer)

        Try
            '
            '1. Initial
            '
            intRtn = 0

            '
            '2. Open SubKey;
            '   if it does not exist then fail
            '
            Dim tmpSubKey As RegistryKey = ParentKey.OpenSubKey(SubKey, False)
            If tmpSubKey Is Nothing Then
                ' This exception only exists to reach the shared Catch, which turns it into intRtn
                ' = -1.
                Throw New Exception("The registry key doesn't exist")
            End If

            '
            '3. Read Value
            '
            Value = tmpSubKey.GetValue(ValueName)
            ' A missing value name returns Nothing from GetValue while intRtn stays 0.
            tmpSubKey.Close()


        Catch e As Exception

            intRtn = -1
        End Try
    End Sub


End Class
