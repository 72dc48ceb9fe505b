' Looks up the registry settings of one NOSHOME release (8 to 14) and copies them into a
' MyFunc.Daten_HomeNos record, which the single function returns. The caller passes the release
' number. Releases 8 to 10 are read from the local-machine hive and 11 to 14 from the current-user
' hive, each in the registry view that matches the operating system's bitness. For each release
' two key paths are tried in turn, Wow6432Node first and plain SOFTWARE second, so a successful
' second read overwrites the first. Every read sits in a Try with an empty Catch that hides
' missing keys, missing values and bad conversions, so VersionVorhanden is the caller's only sign
' that something was found.
Imports System.Security.Cryptography
Imports Microsoft.Win32
Partial Public Class IniFileAccess
    ''' <summary>
    ''' The record is returned typed as Object, so callers must cast it back to MyFunc.Daten_HomeNos
    ''' to reach its fields. A Version outside 8 to 14 matches no branch, and the record comes back
    ''' with VersionVorhanden False and every other field as the constructor left it.
    ''' </summary>
    Public Function StartenHomeNos(ByVal Version As Integer) As Object
        Dim H As New MyFunc.Daten_HomeNos
        ' This starts as the "nothing found" flag. A read sets it to True only once it gets past
        ' the Directory value of some key, and no later step resets it.
        H.VersionVorhanden = False

        Dim Category_Main, Category1 As RegistryKey
        ' Both keys start as Nothing. Category_Main is replaced below, and it is reopened for
        ' releases 11 to 14.
        Category_Main = Nothing
        Category1 = Nothing


        Dim BetriebsType As Boolean
        ' The registry view is chosen from the bitness of the operating system, not of the running
        ' process, so a 32-bit build on 64-bit Windows still opens the 64-bit view.
        BetriebsType = Environment.Is64BitOperatingSystem

        ' Begin NOS 8
        If BetriebsType = True Then
            ' In the 64-bit view, the SOFTWARE\Wow6432Node paths used below reach the area where
            ' Windows keeps keys written by 32-bit programs, while plain SOFTWARE paths reach the
            ' native 64-bit area.
            Category_Main = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
        Else
            ' On a 32-bit system the plain SOFTWARE paths are the ones that normally exist. The
            ' Wow6432Node lookups then usually return Nothing and fall into their Catch.
            Category_Main = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
        End If

        ' Releases 8 to 10 read from the local-machine base key opened above. The Version checks
        ' are separate Ifs rather than ElseIf, but each compares against a different number, so at
        ' most one block runs.
        If Version = 8 Then

            Try
                ' The False argument opens the key read-only. OpenSubKey returns Nothing when the
                ' path is absent, and the next GetValue call then throws inside the Try, so a
                ' missing key is skipped before any field of H is touched.
                Category1 = Category_Main.OpenSubKey("SOFTWARE\Wow6432Node\Trend\NOSHOME 8.00", False)

                ' GetValue without a default returns Nothing for a missing value, and calling
                ' ToString on that throws. Directory is read first, so a key that lacks it leaves
                ' H unchanged. A key that has Directory but lacks AppPath, VERSION or Modelle
                ' stops partway, leaving Directory, HNVersion and VersionVorhanden set from this
                ' key.
                H.Directory = Category1.GetValue("Directory").ToString
                H.HNVersion = 8
                H.VersionVorhanden = True
                H.AppPath = Category1.GetValue("AppPath").ToString
                ' VERSION is converted to an Integer through its string form. A value that is not
                ' a whole number raises an exception here, which the Catch swallows, and the
                ' remaining fields keep their earlier values.
                H.Version = CInt(Category1.GetValue("VERSION").ToString)
                H.Modelle = Category1.GetValue("Modelle").ToString
                ' From here on each value has a default of 0, so a missing entry yields 0 instead
                ' of an exception and does not stop the block.
                H.Parallels = Category1.GetValue("Parallels", 0)
                H.PathBG = Category1.GetValue("PathBG", 0)
                H.PathKONL = Category1.GetValue("PathKONL", 0)
                H.PathKONS = Category1.GetValue("PathKONS", 0)
                H.PathMOD2 = Category1.GetValue("PathMOD2", 0)
                H.PathMODL = Category1.GetValue("PathMODL", 0)
                H.PathMODS = Category1.GetValue("PathMODS", 0)
                H.PathMOVL = Category1.GetValue("PathMOVL", 0)
                H.PathMOVS = Category1.GetValue("PathMOVS", 0)
                H.Init = Category1.GetValue("Init", 0)

            Catch
            End Try


            ' The plain SOFTWARE path is tried after the Wow6432Node one, so when both keys exist
            ' its values overwrite the ones just read. Example with Version 8 on a 64-bit system
            ' where only SOFTWARE\Trend\NOSHOME 8.00 exists in the 64-bit view: the first
            ' OpenSubKey returns Nothing and its Try ends at once, this one succeeds, and H
            ' returns with HNVersion 8 and VersionVorhanden True.
            Try
                Category1 = Category_Main.OpenSubKey("SOFTWARE\Trend\NOSHOME 8.00", False)

                H.Directory = Category1.GetValue("Directory").ToString
                ' HNVersion is set from the requested release, while Version a few lines below
                ' comes from the key's own VERSION value, so the two can differ.
                H.HNVersion = 8
                H.VersionVorhanden = True
                H.AppPath = Category1.GetValue("AppPath").ToString
                H.Version = CInt(Category1.GetValue("VERSION").ToString)
                H.Modelle = Category1.GetValue("Modelle").ToString
                H.Parallels = Category1.GetValue("Parallels", 0)
                H.PathBG = Category1.GetValue("PathBG", 0)
                H.PathKONL = Category1.GetValue("PathKONL", 0)
                H.PathKONS = Category1.GetValue("PathKONS", 0)
                H.PathMOD2 = Category1.GetValue("PathMOD2", 0)
                H.PathMODL = Category1.GetValue("PathMODL", 0)
                H.PathMODS = Category1.GetValue("PathMODS", 0)
                H.PathMOVL = Category1.GetValue("PathMOVL", 0)
                H.PathMOVS = Category1.GetValue("PathMOVS", 0)
                H.Init = Category1.GetValue("Init", 0)

            Catch
            End Try

        End If
        'End Of NOS 8

        ' Begin NOS 9
        If Version = 9 Then


            ' Release 9 repeats the release 8 pattern against keys named NOSHOME 9.00, still in
            ' the local-machine hive.
            Try
                Category1 = Category_Main.OpenSubKey("SOFTWARE\Wow6432Node\Trend\NOSHOME 9.00", False)

                H.Directory = Category1.GetValue("Directory").ToString
                H.HNVersion = 9
                H.VersionVorhanden = True
                H.AppPath = Category1.GetValue("AppPath").ToString
                H.Version = CInt(Category1.GetValue("VERSION").ToString)
                H.Modelle = Category1.GetValue("Modelle").ToString
                H.Parallels = Category1.GetValue("Parallels", 0)
                H.PathBG = Category1.GetValue("PathBG", 0)
                H.PathKONL = Category1.GetValue("PathKONL", 0)
                H.PathKONS = Category1.GetValue("PathKONS", 0)
                H.PathMOD2 = Category1.GetValue("PathMOD2", 0)
                H.PathMODL = Category1.GetValue("PathMODL", 0)
                H.PathMODS = Category1.GetValue("PathMODS", 0)
                H.PathMOVL = Category1.GetValue("PathMOVL", 0)
                H.PathMOVS = Category1.GetValue("PathMOVS", 0)
                H.Init = Category1.GetValue("Init", 0)

            Catch
            End Try


            ' This is the second attempt for release 9. As with release 8, success here replaces
            ' whatever the Wow6432Node key supplied, and failure at its first GetValue keeps those
            ' values.
            Try
                Category1 = Category_Main.OpenSubKey("SOFTWARE\Trend\NOSHOME 9.00", False)

                H.Directory = Category1.GetValue("Directory").ToString
                H.HNVersion = 9
                H.VersionVorhanden = True
                H.AppPath = Category1.GetValue("AppPath").ToString
                H.Version = CInt(Category1.GetValue("VERSION").ToString)
                H.Modelle = Category1.GetValue("Modelle").ToString
                H.Parallels = Category1.GetValue("Parallels", 0)
                H.PathBG = Category1.GetValue("PathBG", 0)
                H.PathKONL = Category1.GetValue("PathKONL", 0)
                H.PathKONS = Category1.GetValue("PathKONS", 0)
                H.PathMOD2 = Category1.GetValue("PathMOD2", 0)
                H.PathMODL = Category1.GetValue("PathMODL", 0)
                H.PathMODS = Category1.GetValue("PathMODS", 0)
                H.PathMOVL = Category1.GetValue("PathMOVL", 0)
                H.PathMOVS = Category1.GetValue("PathMOVS", 0)
                H.Init = Category1.GetValue("Init", 0)

            Catch
            End Try
        End If
        'End NOS 9

        ' Begin NOS 10
        If Version = 10 Then


            ' Release 10 is the last release read from the local-machine hive.
            Try
                Category1 = Category_Main.OpenSubKey("SOFTWARE\Wow6432Node\Trend\NOSHOME 10.00", False)

                H.Directory = Category1.GetValue("Directory").ToString
                H.HNVersion = 10
                H.VersionVorhanden = True
                H.AppPath = Category1.GetValue("AppPath").ToString
                H.Version = CInt(Category1.GetValue("VERSION").ToString)
                H.Modelle = Category1.GetValue("Modelle").ToString
                H.Parallels = Category1.GetValue("Parallels", 0)
                H.PathBG = Category1.GetValue("PathBG", 0)
                H.PathKONL = Category1.GetValue("PathKONL", 0)
                H.PathKONS = Category1.GetValue("PathKONS", 0)
                H.PathMOD2 = Category1.GetValue("PathMOD2", 0)
                H.PathMODL = Category1.GetValue("PathMODL", 0)
                H.PathMODS = Category1.GetValue("PathMODS", 0)
                H.PathMOVL = Category1.GetValue("PathMOVL", 0)
                H.PathMOVS = Category1.GetValue("PathMOVS", 0)
                H.Init = Category1.GetValue("Init", 0)

            Catch
            End Try


            ' If neither release 10 key can be opened, H keeps VersionVorhanden False and
            ' HNVersion is never assigned, which is how the caller tells that the release is
            ' absent.
            Try
                Category1 = Category_Main.OpenSubKey("SOFTWARE\Trend\NOSHOME 10.00", False)

                H.Directory = Category1.GetValue("Directory").ToString
                H.HNVersion = 10
                H.VersionVorhanden = True
                H.AppPath = Category1.GetValue("AppPath").ToString
                H.Version = CInt(Category1.GetValue("VERSION").ToString)
                H.Modelle = Category1.GetValue("Modelle").ToString
                H.Parallels = Category1.GetValue("Parallels", 0)
                H.PathBG = Category1.GetValue("PathBG", 0)
                H.PathKONL = Category1.GetValue("PathKONL", 0)
                H.PathKONS = Category1.GetValue("PathKONS", 0)
                H.PathMOD2 = Category1.GetValue("PathMOD2", 0)
                H.PathMODL = Category1.GetValue("PathMODL", 0)
                H.PathMODS = Category1.GetValue("PathMODS", 0)
                H.PathMOVL = Category1.GetValue("PathMOVL", 0)
                H.PathMOVS = Category1.GetValue("PathMOVS", 0)
                H.Init = Category1.GetValue("Init", 0)

            Catch
            End Try

        End If
        'End NOS 10

        ' Begin NOS 11
        If Version = 11 Then
            ' From release 11 on, Category_Main is replaced by the current-user base key in the
            ' same bitness-matched view. These releases are therefore looked up per Windows user,
            ' and the local-machine key opened at the top goes unused for them.
            If BetriebsType = True Then
                Category_Main = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry64)
            Else
                Category_Main = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry32)
            End If

            ' Under the current-user hive, the same two subkey paths are tried in the same order
            ' as for the earlier releases.
            Try
                Category1 = Category_Main.OpenSubKey("SOFTWARE\Wow6432Node\Trend\NOSHOME 11.00", False)

                H.Directory = Category1.GetValue("Directory").ToString
                H.HNVersion = 11
                H.VersionVorhanden = True
                H.AppPath = Category1.GetValue("AppPath").ToString
                H.Version = CInt(Category1.GetValue("VERSION").ToString)
                H.Modelle = Category1.GetValue("Modelle").ToString
                H.Parallels = Category1.GetValue("Parallels", 0)
                H.PathBG = Category1.GetValue("PathBG", 0)
                H.PathKONL = Category1.GetValue("PathKONL", 0)
                H.PathKONS = Category1.GetValue("PathKONS", 0)
                H.PathMOD2 = Category1.GetValue("PathMOD2", 0)
                H.PathMODL = Category1.GetValue("PathMODL", 0)
                H.PathMODS = Category1.GetValue("PathMODS", 0)
                H.PathMOVL = Category1.GetValue("PathMOVL", 0)
                H.PathMOVS = Category1.GetValue("PathMOVS", 0)
                H.Init = Category1.GetValue("Init", 0)

            Catch
            End Try


            ' Example with Version 11 when both current-user keys exist: the first Try fills H,
            ' then this one overwrites Directory, AppPath, Version, Modelle and the path fields,
            ' and HNVersion stays 11.
            Try
                Category1 = Category_Main.OpenSubKey("SOFTWARE\Trend\NOSHOME 11.00", False)

                H.Directory = Category1.GetValue("Directory").ToString
                H.HNVersion = 11
                H.VersionVorhanden = True
                H.AppPath = Category1.GetValue("AppPath").ToString
                H.Version = CInt(Category1.GetValue("VERSION").ToString)
                H.Modelle = Category1.GetValue("Modelle").ToString
                H.Parallels = Category1.GetValue("Parallels", 0)
                H.PathBG = Category1.GetValue("PathBG", 0)
                H.PathKONL = Category1.GetValue("PathKONL", 0)
                H.PathKONS = Category1.GetValue("PathKONS", 0)
                H.PathMOD2 = Category1.GetValue("PathMOD2", 0)
                H.PathMODL = Category1.GetValue("PathMODL", 0)
                H.PathMODS = Category1.GetValue("PathMODS", 0)
                H.PathMOVL = Category1.GetValue("PathMOVL", 0)
                H.PathMOVS = Category1.GetValue("PathMOVS", 0)
                H.Init = Category1.GetValue("Init", 0)

            Catch
            End Try
        End If
        'End Of NOS 11

        ' Begin NOS 12
        If Version = 12 Then
            ' Release 12 reopens the current-user base key just as release 11 does. Each of these
            ' blocks repeats the reopening because only one block runs per call.
            If BetriebsType = True Then
                Category_Main = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry64)
            Else
                Category_Main = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry32)
            End If

            ' This is the same lookup as for release 11, against NOSHOME 12.00.
            Try
                Category1 = Category_Main.OpenSubKey("SOFTWARE\Wow6432Node\Trend\NOSHOME 12.00", False)

                H.Directory = Category1.GetValue("Directory").ToString
                H.HNVersion = 12
                H.VersionVorhanden = True
                H.AppPath = Category1.GetValue("AppPath").ToString
                H.Version = CInt(Category1.GetValue("VERSION").ToString)
                H.Modelle = Category1.GetValue("Modelle").ToString
                H.Parallels = Category1.GetValue("Parallels", 0)
                H.PathBG = Category1.GetValue("PathBG", 0)
                H.PathKONL = Category1.GetValue("PathKONL", 0)
                H.PathKONS = Category1.GetValue("PathKONS", 0)
                H.PathMOD2 = Category1.GetValue("PathMOD2", 0)
                H.PathMODL = Category1.GetValue("PathMODL", 0)
                H.PathMODS = Category1.GetValue("PathMODS", 0)
                H.PathMOVL = Category1.GetValue("PathMOVL", 0)
                H.PathMOVS = Category1.GetValue("PathMOVS", 0)
                H.Init = Category1.GetValue("Init", 0)

            Catch
            End Try


            ' For release 12 too, the plain path wins over Wow6432Node when both are present.
            Try
                Category1 = Category_Main.OpenSubKey("SOFTWARE\Trend\NOSHOME 12.00", False)

                H.Directory = Category1.GetValue("Directory").ToString
                H.HNVersion = 12
                H.VersionVorhanden = True
                H.AppPath = Category1.GetValue("AppPath").ToString
                H.Version = CInt(Category1.GetValue("VERSION").ToString)
                H.Modelle = Category1.GetValue("Modelle").ToString
                H.Parallels = Category1.GetValue("Parallels", 0)
                H.PathBG = Category1.GetValue("PathBG", 0)
                H.PathKONL = Category1.GetValue("PathKONL", 0)
                H.PathKONS = Category1.GetValue("PathKONS", 0)
                H.PathMOD2 = Category1.GetValue("PathMOD2", 0)
                H.PathMODL = Category1.GetValue("PathMODL", 0)
                H.PathMODS = Category1.GetValue("PathMODS", 0)
                H.PathMOVL = Category1.GetValue("PathMOVL", 0)
                H.PathMOVS = Category1.GetValue("PathMOVS", 0)
                H.Init = Category1.GetValue("Init", 0)

            Catch
            End Try
        End If
        'End Of NOS 12

        ' Begin NOS 13
        If Version = 13 Then
            ' Release 13 again switches to the current-user hive before reading.
            If BetriebsType = True Then
                Category_Main = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry64)
            Else
                Category_Main = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry32)
            End If

            ' Any exception in this block, whether from a missing key, a missing string value or a
            ' non-numeric VERSION, is swallowed by the empty Catch. The caller sees no error and
            ' must rely on VersionVorhanden.
            Try
                Category1 = Category_Main.OpenSubKey("SOFTWARE\Wow6432Node\Trend\NOSHOME 13.00", False)

                H.Directory = Category1.GetValue("Directory").ToString
                H.HNVersion = 13
                H.VersionVorhanden = True
                H.AppPath = Category1.GetValue("AppPath").ToString
                H.Version = CInt(Category1.GetValue("VERSION").ToString)
                H.Modelle = Category1.GetValue("Modelle").ToString
                H.Parallels = Category1.GetValue("Parallels", 0)
                H.PathBG = Category1.GetValue("PathBG", 0)
                H.PathKONL = Category1.GetValue("PathKONL", 0)
                H.PathKONS = Category1.GetValue("PathKONS", 0)
                H.PathMOD2 = Category1.GetValue("PathMOD2", 0)
                H.PathMODL = Category1.GetValue("PathMODL", 0)
                H.PathMODS = Category1.GetValue("PathMODS", 0)
                H.PathMOVL = Category1.GetValue("PathMOVL", 0)
                H.PathMOVS = Category1.GetValue("PathMOVS", 0)
                H.Init = Category1.GetValue("Init", 0)

            Catch
            End Try


            ' A partial read here can mix sources. If Directory and AppPath exist but VERSION does
            ' not, Directory and AppPath come from this key, while Version, Modelle and the path
            ' fields keep the Wow6432Node values.
            Try
                Category1 = Category_Main.OpenSubKey("SOFTWARE\Trend\NOSHOME 13.00", False)

                H.Directory = Category1.GetValue("Directory").ToString
                H.HNVersion = 13
                H.VersionVorhanden = True
                H.AppPath = Category1.GetValue("AppPath").ToString
                H.Version = CInt(Category1.GetValue("VERSION").ToString)
                H.Modelle = Category1.GetValue("Modelle").ToString
                H.Parallels = Category1.GetValue("Parallels", 0)
                H.PathBG = Category1.GetValue("PathBG", 0)
                H.PathKONL = Category1.GetValue("PathKONL", 0)
                H.PathKONS = Category1.GetValue("PathKONS", 0)
                H.PathMOD2 = Category1.GetValue("PathMOD2", 0)
                H.PathMODL = Category1.GetValue("PathMODL", 0)
                H.PathMODS = Category1.GetValue("PathMODS", 0)
                H.PathMOVL = Category1.GetValue("PathMOVL", 0)
                H.PathMOVS = Category1.GetValue("PathMOVS", 0)
                H.Init = Category1.GetValue("Init", 0)

            Catch
            End Try
        End If
        'End Of NOS 13

        ' Begin NOS 14
        If Version = 14 Then
            ' Release 14 is the highest release this function recognizes; larger numbers fall
            ' through every branch.
            If BetriebsType = True Then
                Category_Main = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry64)
            Else
                Category_Main = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry32)
            End If

            ' The Wow6432Node key for release 14 is read first, as in every other release block.
            Try
                Category1 = Category_Main.OpenSubKey("SOFTWARE\Wow6432Node\Trend\NOSHOME 14.00", False)

                H.Directory = Category1.GetValue("Directory").ToString
                H.HNVersion = 14
                H.VersionVorhanden = True
                H.AppPath = Category1.GetValue("AppPath").ToString
                H.Version = CInt(Category1.GetValue("VERSION").ToString)
                H.Modelle = Category1.GetValue("Modelle").ToString
                H.Parallels = Category1.GetValue("Parallels", 0)
                H.PathBG = Category1.GetValue("PathBG", 0)
                H.PathKONL = Category1.GetValue("PathKONL", 0)
                H.PathKONS = Category1.GetValue("PathKONS", 0)
                H.PathMOD2 = Category1.GetValue("PathMOD2", 0)
                H.PathMODL = Category1.GetValue("PathMODL", 0)
                H.PathMODS = Category1.GetValue("PathMODS", 0)
                H.PathMOVL = Category1.GetValue("PathMOVL", 0)
                H.PathMOVS = Category1.GetValue("PathMOVS", 0)
                H.Init = Category1.GetValue("Init", 0)

            Catch
            End Try


            ' This is the last lookup before H is returned. The caller receives its values, or the
            ' earlier key's values if this key is absent.
            Try
                Category1 = Category_Main.OpenSubKey("SOFTWARE\Trend\NOSHOME 14.00", False)

                H.Directory = Category1.GetValue("Directory").ToString
                H.HNVersion = 14
                H.VersionVorhanden = True
                H.AppPath = Category1.GetValue("AppPath").ToString
                H.Version = CInt(Category1.GetValue("VERSION").ToString)
                H.Modelle = Category1.GetValue("Modelle").ToString
                ' Parallels and the Path entries are assigned whatever object the registry holds,
                ' or 0 when the entry is absent, and they rely on the field types of Daten_HomeNos
                ' to accept that value.
                H.Parallels = Category1.GetValue("Parallels", 0)
                H.PathBG = Category1.GetValue("PathBG", 0)
                H.PathKONL = Category1.GetValue("PathKONL", 0)
                H.PathKONS = Category1.GetValue("PathKONS", 0)
                H.PathMOD2 = Category1.GetValue("PathMOD2", 0)
                H.PathMODL = Category1.GetValue("PathMODL", 0)
                H.PathMODS = Category1.GetValue("PathMODS", 0)
                H.PathMOVL = Category1.GetValue("PathMOVL", 0)
                H.PathMOVS = Category1.GetValue("PathMOVS", 0)
                ' Init is read last, so when Init comes from the same key as Directory, that key's
                ' block ran to completion.
                H.Init = Category1.GetValue("Init", 0)

            Catch
            End Try
        End If
        'End Of NOS 14

        Return H

    End Function

End Class
