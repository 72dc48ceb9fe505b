Imports System.Reflection
Imports Microsoft.Win32

''' <summary>
''' A registry store of the tests' own in a temporary folder, deleted at the end. Mono keeps its
''' registry in files: LocalMachine and Users under MONO_REGISTRY_PATH, CurrentUser under the
''' home's .mono/registry. It reads both places once a process, when it starts, and keeps them in
''' KeyHandler; the store points those two at its own folder and home before any key is opened.
''' </summary>
Public Class RegistryStore
    Implements IDisposable

    Private ReadOnly Dir As New Folder

    Public Sub New()
        Dim handler = GetType(Object).Assembly.GetType("Microsoft.Win32.KeyHandler")
        Dim store = Sub(name As String, path As String) handler.GetField(name, BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, path)
        store("machine_store", IO.Path.Combine(Dir.Path, "machine"))
        store("user_store", IO.Path.Combine(Dir.Path, "home", ".mono", "registry"))
    End Sub

    ''' <summary>Deletes every key that a test wrote.</summary>
    Public Shared Sub Clean()
        For Each hive In {RegistryHive.LocalMachine, RegistryHive.Users, RegistryHive.CurrentUser}
            Dim root = RegistryKey.OpenBaseKey(hive, RegistryView.Registry64)
            For Each name In root.GetSubKeyNames()
                root.DeleteSubKeyTree(name)
            Next
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clean()
        Dir.Dispose()
    End Sub
End Class
