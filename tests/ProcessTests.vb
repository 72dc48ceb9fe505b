Imports System.Threading

Public Class ProcessTests
    Private ReadOnly Ini As New MyFunc.IniFileAccess

    <Fact>
    Public Sub IstEEPgestartet_And_EEP_Check_SeeOnlyTheRunningVersion()
        Using dir As New Folder
            Dim exe = IO.Path.Combine(dir.Path, "EEP16x64")
            ' A copy of sleep named EEP16x64 runs under that process name for 30 seconds, standing
            ' in for a running version 16.
            IO.File.Copy("/bin/sleep", exe)
            Dim started = Process.Start(New ProcessStartInfo(exe, "30") With {.UseShellExecute = False})
            Try
                ' Waits up to five seconds for the process name to show before asking.
                SpinWait.SpinUntil(Function() Process.GetProcessById(started.Id).ProcessName = "EEP16x64", 5000)
                Assert.True(Ini.IstEEPgestartet(16))
                Assert.True(Ini.EEP_Check(16))
                Assert.False(Ini.IstEEPgestartet(15))
                Assert.False(Ini.EEP_Check(15))
            Finally
                ' Killing in Finally keeps the sleep process from outliving a failed assertion.
                Process.GetProcessById(started.Id).Kill()
                started.WaitForExit()
            End Try
        End Using
    End Sub
End Class
