Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports TranscendSQLReport

' Forms, registry and the program's globals are shared, so tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Registry and start-up steps the tests share. The registry is Mono's, under MONO_REGISTRY_PATH.</summary>
Friend Module TestEnv
    Public ReadOnly ExeDir As String = Path.GetDirectoryName(GetType(frmMain).Assembly.Location)

    ''' <summary>Removes the program's registry key, then stores the given values (Nothing = not stored).</summary>
    Public Sub ResetRegistry(Optional ByVal strLang As String = Nothing, Optional ByVal strName As String = Nothing, Optional ByVal strSerial As String = Nothing)
        Registry.LocalMachine.DeleteSubKeyTree(TranscendSQL.gcstrAppRegistySection, False)
        If strLang Is Nothing And strName Is Nothing And strSerial Is Nothing Then Return
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(TranscendSQL.gcstrAppRegistySection)
            If strLang IsNot Nothing Then k.SetValue("LANG", strLang)
            If strName IsNot Nothing Then k.SetValue("Reg_Name", strName)
            If strSerial IsNot Nothing Then k.SetValue("Serial", strSerial)
        End Using
    End Sub

    Public Function RegValue(ByVal strName As String) As Object
        Using k As RegistryKey = Registry.LocalMachine.OpenSubKey(TranscendSQL.gcstrAppRegistySection)
            Return If(k Is Nothing, Nothing, k.GetValue(strName))
        End Using
    End Function

    ''' <summary>Runs the program's private GetGeneralSystemInfo and returns its flag.</summary>
    Public Function StartUp() As Boolean
        Dim args As Object() = {False}
        GetType(frmMain).Assembly.GetType("TranscendSQLReport.TranscendSQL").GetMethod("GetGeneralSystemInfo", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, args)
        Return CBool(args(0))
    End Function
End Module

''' <summary>
''' Closes every message box the code under test opens on this thread and keeps "caption|text" of each.
''' </summary>
Friend Class BoxCatcher : Implements IDisposable
    Public ReadOnly Shown As New List(Of String)
    Private ReadOnly m_Seen As New HashSet(Of Form)
    Private WithEvents m_Timer As New Timer With {.Interval = 100, .Enabled = True}

    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType.Name = "MessageBoxForm" AndAlso m_Seen.Add(f) Then
                Shown.Add(f.Text & "|" & CStr(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Timer.Dispose()
    End Sub
End Class
