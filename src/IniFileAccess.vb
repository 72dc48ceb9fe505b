' Copies settings from a list of Daten_HomeNos records into the Windows registry for one chosen
' version, and also declares Win32 INI-profile functions and the external Kreis function, none of
' which the shown method calls. HomeNosRegSchreiben filters the list by version, opens the
' registry key that version uses and writes ten named values from each matching record. Versions 8
' to 10 go under LocalMachine and version 11 goes under CurrentUser. A version outside 8 to 11
' matches no branch, so nothing is written for it.
Imports Microsoft.Win32
Partial Public Class IniFileAccess


    ''' <summary>
    ''' The ANSI entry point is chosen by the alias and the LPStr marshaling. The API copies the
    ''' result into lpReturnedString, which must already hold at least nSize characters.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32" _
    Alias "GetPrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpApplicationName As String, _
    <MarshalAs(UnmanagedType.LPStr)> ByVal lpSchlüsselName As String, _
    <MarshalAs(UnmanagedType.LPStr)> ByVal lpDefault As String, _
    ByVal lpReturnedString As String, _
    ByVal nSize As Integer, _
    <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) _
    As Integer


    ''' <summary>
    ''' Writes one key=value pair into a section of an INI file through the ANSI entry point. It
    ''' returns nonzero on success.
    ''' </summary>
    Public Declare Function WritePrivateProfileString Lib "kernel32" _
    Alias "WritePrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpApplicationName As String, _
    <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, _
    <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As String, _
    <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) _
    As Integer


    Declare Function Kreis Lib "Read_P" Alias "KreisA" (r As Double) As Double

      Public Sub HomeNosRegSchreiben(_Liste As List(Of Daten_HomeNos), _Version As Integer)


        ' This base key is later reused by the version 8 to 10 branches. The version 11 branch
        ' replaces it with the CurrentUser hive.
        Dim rKey1 As RegistryKey = Nothing

        If Environment.Is64BitOperatingSystem = True Then
            rkey1 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
        Else
            rkey1 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
        End If

        ' Keeps only records whose HNVersion equals _Version, so every loop pass takes the same
        ' branch. For example, _Version 9 with records of versions 8, 9 and 9 writes twice to
        ' NOSHOME 9.00, and the second record's values overwrite the first.
        Dim results = From _h As Daten_HomeNos In _Liste
        Where _h.HNVersion = _Version
        Select _h

        Dim rKey2 As RegistryKey = Nothing
        For Each _zeile In results

            If _zeile.HNVersion = 8 Then

                If Environment.Is64BitOperatingSystem = True Then
                    ' The Registry64 view is opened here, so the explicit Wow6432Node path is
                    ' needed to reach the 32-bit software area.
                    rKey2 = rkey1.OpenSubKey("SOFTWARE\Wow6432Node\Trend\NOSHOME 8.00", True)
                Else
                    rKey2 = rkey1.OpenSubKey("SOFTWARE\Trend\NOSHOME 8.00", True)
                End If

                ' If the subkey does not exist, OpenSubKey returns Nothing and this SetValue call
                ' throws. Each value is stored under its property name.
                rKey2.SetValue("Modelle", _zeile.Modelle)
                rKey2.SetValue("Parallels", _zeile.Parallels)
                rKey2.SetValue("PathBG", _zeile.PathBG)
                rKey2.SetValue("PathKONL", _zeile.PathKONL)
                rKey2.SetValue("PathKONS", _zeile.PathKONS)
                rKey2.SetValue("PathMOD2", _zeile.PathMOD2)
                rKey2.SetValue("PathMODL", _zeile.PathMODL)
                rKey2.SetValue("PathMODS", _zeile.PathMODS)
                rKey2.SetValue("PathMOVL", _zeile.PathMOVL)
                rKey2.SetValue("PathMOVS", _zeile.PathMOVS)
                ' The subkey is closed after each record, so the next pass opens it again.
                rKey2.Close()
            End If

            If _zeile.HNVersion = 9 Then

                If Environment.Is64BitOperatingSystem = True Then
                    rKey2 = rkey1.OpenSubKey("SOFTWARE\Wow6432Node\Trend\NOSHOME 9.00", True)
                Else
                    rKey2 = rkey1.OpenSubKey("SOFTWARE\Trend\NOSHOME 9.00", True)
                End If

                rKey2.SetValue("Modelle", _zeile.Modelle)
                rKey2.SetValue("Parallels", _zeile.Parallels)
                rKey2.SetValue("PathBG", _zeile.PathBG)
                rKey2.SetValue("PathKONL", _zeile.PathKONL)
                rKey2.SetValue("PathKONS", _zeile.PathKONS)
                rKey2.SetValue("PathMOD2", _zeile.PathMOD2)
                rKey2.SetValue("PathMODL", _zeile.PathMODL)
                rKey2.SetValue("PathMODS", _zeile.PathMODS)
                rKey2.SetValue("PathMOVL", _zeile.PathMOVL)
                rKey2.SetValue("PathMOVS", _zeile.PathMOVS)
                rKey2.Close()
            End If

            If _zeile.HNVersion = 10 Then

                If Environment.Is64BitOperatingSystem = True Then
                    rKey2 = rkey1.OpenSubKey("SOFTWARE\Wow6432Node\Trend\NOSHOME 10.00", True)
                Else
                    rKey2 = rkey1.OpenSubKey("SOFTWARE\Trend\NOSHOME 10.00", True)
                End If

                rKey2.SetValue("Modelle", _zeile.Modelle)
                rKey2.SetValue("Parallels", _zeile.Parallels)
                rKey2.SetValue("PathBG", _zeile.PathBG)
                rKey2.SetValue("PathKONL", _zeile.PathKONL)
                rKey2.SetValue("PathKONS", _zeile.PathKONS)
                rKey2.SetValue("PathMOD2", _zeile.PathMOD2)
                rKey2.SetValue("PathMODL", _zeile.PathMODL)
                rKey2.SetValue("PathMODS", _zeile.PathMODS)
                rKey2.SetValue("PathMOVL", _zeile.PathMOVL)
                rKey2.SetValue("PathMOVS", _zeile.PathMOVS)
                rKey2.Close()
            End If

            If _zeile.HNVersion = 11 Then

                If Environment.Is64BitOperatingSystem = True Then
                    ' Version 11 settings are per user, so the base key switches to CurrentUser.
                    ' There is no Wow6432Node in either view. Because of the filter above, this
                    ' reassignment never affects a branch for versions 8 to 10 in the same call.
                    rkey1 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry64)
                    rKey2 = rkey1.OpenSubKey("SOFTWARE\Trend\NOSHOME 11.00", True)
                Else
                    rkey1 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32)
                    rKey2 = rkey1.OpenSubKey("SOFTWARE\Trend\NOSHOME 11.00", True)
                End If


                rKey2.SetValue("Modelle", _zeile.Modelle)
                rKey2.SetValue("Parallels", _zeile.Parallels)
                rKey2.SetValue("PathBG", _zeile.PathBG)
                rKey2.SetValue("PathKONL", _zeile.PathKONL)
                rKey2.SetValue("PathKONS", _zeile.PathKONS)
                rKey2.SetValue("PathMOD2", _zeile.PathMOD2)
                rKey2.SetValue("PathMODL", _zeile.PathMODL)
                rKey2.SetValue("PathMODS", _zeile.PathMODS)
                rKey2.SetValue("PathMOVL", _zeile.PathMOVL)
                rKey2.SetValue("PathMOVS", _zeile.PathMOVS)
                ' Only rKey2 is closed. The base key opened for the hive is left open when the
                ' method ends.
                rKey2.Close()

            End If


        Next


    End Sub

End Class
