' Builds a Daten_Start record describing one installed EEP version, read from the Windows registry
' for versions 7 through 13. For versions 7 to 10 every value comes from the machine-wide key,
' tried first under Wow6432Node and then under the plain SOFTWARE path. For versions 11 to 13 only
' the install directory comes from the machine-wide key; the remaining settings come from the
' first user hive under HKEY_USERS that has a matching key. Every registry read sits in an empty
' Catch, so the method never throws. A missing key or value simply leaves the affected fields at
' whatever Daten_Start gives them.
Option Strict On
Imports System.Data.SQLite
Imports System.IO
Imports Microsoft.Win32
Imports System.Security.AccessControl


Partial Public Class IniFileAccess

#Region "EEP Versionen"

    ''' <summary>
    ''' Returns a new Daten_Start on every call. If Version is not one of 7 to 13, no block runs,
    ''' and the only field set is VersionVorhanden = False. The caller should check VersionVorhanden
    ''' before trusting EEPPath, and should expect other fields to be unset even when it is True.
    ''' </summary>
    Public Function StartNeu(ByVal Version As Integer) As Daten_Start
        Dim x As New Daten_Start

        ' Stays False unless some Directory value is read successfully. It can become True even
        ' when later values in the same block fail to read.
        x.VersionVorhanden = False

        ' Versions 7 to 10 share one layout: open both base keys, then run two independent tries
        ' against the machine-wide EEXP key, then turn the raw Version value into EEPSubVersion.
        If Version = 7 Then
            x.EEPVersion = 7
            Try

                Dim RegistryKey_lm As RegistryKey = Nothing
                Dim RegistryKey_users As RegistryKey = Nothing
                Dim RegistryKey_EEP7C As RegistryKey = Nothing

                ' On a 64-bit OS the explicit 64-bit view is used whatever the bitness of this
                ' process. Because of that, the literal Wow6432Node path below reaches the 32-bit
                ' registry branch, while the plain SOFTWARE path reaches the native one.
                If Environment.Is64BitOperatingSystem Then
                    RegistryKey_lm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
                    RegistryKey_users = RegistryKey.OpenBaseKey(RegistryHive.Users, RegistryView.Registry64)
                Else
                    RegistryKey_lm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
                    RegistryKey_users = RegistryKey.OpenBaseKey(RegistryHive.Users, RegistryView.Registry32)
                End If

                Try
                    ' OpenSubKey returns Nothing when the key is absent. The following GetValue
                    ' then throws NullReferenceException, which the empty Catch swallows, so a
                    ' missing key costs nothing but skipped assignments.
                    RegistryKey_EEP7C = RegistryKey_lm.OpenSubKey("SOFTWARE\Wow6432Node\Trend\EEP 7.00\EEXP", False)
                    ' GetValue returns Nothing for a missing value, and ToString on it throws. The
                    ' order of assignments therefore matters: everything before the first missing
                    ' value is kept, and everything after it is skipped.
                    x.EEPPath = RegistryKey_EEP7C.GetValue("Directory").ToString()
                    x.VersionVorhanden = True
                    x.LetzteAnlage = RegistryKey_EEP7C.GetValue("LastAnl").ToString()
                    ' CBool on a string accepts True/False text and numeric text, where any
                    ' nonzero number gives True. Any other text throws, which leaves ExTraWert,
                    ' EEPSubVersion and EEP_ResPath unset from this path.
                    x.FensterFrei = CBool(RegistryKey_EEP7C.GetValue("CtrlWindow").ToString())
                    x.ExTraWert = RegistryKey_EEP7C.GetValue("Scan").ToString()
                    ' Here the default argument means a missing Version value yields 0 instead of
                    ' throwing. That 0 is later kept as 0 by the check below.
                    x.EEPSubVersion = CInt(RegistryKey_EEP7C.GetValue("Version", 0))
                    x.EEP_ResPath = x.EEPPath & "\Resourcen"
                Catch
                End Try

                Try
                    ' This second try runs even when the Wow6432Node read succeeded. Any field it
                    ' manages to read overwrites the first result, so the plain SOFTWARE path wins
                    ' when both keys exist.
                    RegistryKey_EEP7C = RegistryKey_lm.OpenSubKey("SOFTWARE\Trend\EEP 7.00\EEXP", False)
                    x.EEPPath = RegistryKey_EEP7C.GetValue("Directory").ToString()
                    x.VersionVorhanden = True
                    x.LetzteAnlage = RegistryKey_EEP7C.GetValue("LastAnl").ToString()
                    x.FensterFrei = CBool(RegistryKey_EEP7C.GetValue("CtrlWindow").ToString())
                    x.ExTraWert = RegistryKey_EEP7C.GetValue("Scan").ToString()
                    x.EEPSubVersion = CInt(RegistryKey_EEP7C.GetValue("Version", 0))
                    x.EEP_ResPath = x.EEPPath & "\Resourcen"
                Catch
                End Try

                ' Only positive values are offset. A stored value smaller than the constant
                ' therefore produces a negative EEPSubVersion, while zero or a missing value stays
                ' 0.
                If x.EEPSubVersion > 0 Then
                    ' &H70000 Or 5 equals &H70005 (458757). A stored Version of &H70008 (458760)
                    ' therefore gives EEPSubVersion 3.
                    x.EEPSubVersion = x.EEPSubVersion - (&H70000 Or 5)
                Else
                    x.EEPSubVersion = 0
                End If

            Catch
            End Try
        End If

        ' Same layout as version 7, with the "EEP 8.00" keys and a different offset constant.
        If Version = 8 Then
            x.EEPVersion = 8
            Try

                Dim RegistryKey_lm As RegistryKey = Nothing
                Dim RegistryKey_users As RegistryKey = Nothing
                Dim RegistryKey_EEP8C As RegistryKey = Nothing

                If Environment.Is64BitOperatingSystem Then
                    RegistryKey_lm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
                    RegistryKey_users = RegistryKey.OpenBaseKey(RegistryHive.Users, RegistryView.Registry64)
                Else
                    RegistryKey_lm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
                    RegistryKey_users = RegistryKey.OpenBaseKey(RegistryHive.Users, RegistryView.Registry32)
                End If

                Try
                    RegistryKey_EEP8C = RegistryKey_lm.OpenSubKey("SOFTWARE\Wow6432Node\Trend\EEP 8.00\EEXP", False)
                    x.EEPPath = RegistryKey_EEP8C.GetValue("Directory").ToString()
                    x.VersionVorhanden = True
                    x.LetzteAnlage = RegistryKey_EEP8C.GetValue("LastAnl").ToString()
                    x.FensterFrei = CBool(RegistryKey_EEP8C.GetValue("CtrlWindow").ToString())
                    x.ExTraWert = RegistryKey_EEP8C.GetValue("Scan").ToString()
                    x.EEPSubVersion = CInt(RegistryKey_EEP8C.GetValue("Version", 0))
                    x.EEP_ResPath = x.EEPPath & "\Resourcen"
                Catch
                End Try
                Try
                    RegistryKey_EEP8C = RegistryKey_lm.OpenSubKey("SOFTWARE\Trend\EEP 8.00\EEXP", False)
                    x.EEPPath = RegistryKey_EEP8C.GetValue("Directory").ToString()
                    x.VersionVorhanden = True
                    x.LetzteAnlage = RegistryKey_EEP8C.GetValue("LastAnl").ToString()
                    x.FensterFrei = CBool(RegistryKey_EEP8C.GetValue("CtrlWindow").ToString())
                    x.ExTraWert = RegistryKey_EEP8C.GetValue("Scan").ToString()
                    x.EEPSubVersion = CInt(RegistryKey_EEP8C.GetValue("Version", 0))
                    x.EEP_ResPath = x.EEPPath & "\Resourcen"
                Catch
                End Try
                If x.EEPSubVersion > 0 Then
                    ' &H80000 Or 3 equals &H80003 (524291). A stored &H80005 therefore becomes 2.
                    x.EEPSubVersion = x.EEPSubVersion - (&H80000 Or 3)
                Else
                    x.EEPSubVersion = 0
                End If

            Catch
            End Try
        End If

        ' Same layout as version 7, with the "EEP 9.00" keys.
        If Version = 9 Then
            x.EEPVersion = 9
            Try

                Dim RegistryKey_lm As RegistryKey = Nothing
                Dim RegistryKey_users As RegistryKey = Nothing
                Dim RegistryKey_EEP9C As RegistryKey = Nothing

                If Environment.Is64BitOperatingSystem Then
                    RegistryKey_lm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
                    RegistryKey_users = RegistryKey.OpenBaseKey(RegistryHive.Users, RegistryView.Registry64)
                Else
                    RegistryKey_lm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
                    RegistryKey_users = RegistryKey.OpenBaseKey(RegistryHive.Users, RegistryView.Registry32)
                End If

                Try
                    RegistryKey_EEP9C = RegistryKey_lm.OpenSubKey("SOFTWARE\Wow6432Node\Trend\EEP 9.00\EEXP", False)
                    x.EEPPath = RegistryKey_EEP9C.GetValue("Directory").ToString()
                    x.VersionVorhanden = True
                    x.LetzteAnlage = RegistryKey_EEP9C.GetValue("LastAnl").ToString()
                    x.FensterFrei = CBool(RegistryKey_EEP9C.GetValue("CtrlWindow").ToString())
                    x.ExTraWert = RegistryKey_EEP9C.GetValue("Scan").ToString()
                    x.EEPSubVersion = CInt(RegistryKey_EEP9C.GetValue("Version", 0))
                    x.EEP_ResPath = x.EEPPath & "\Resourcen"
                Catch
                End Try
                Try
                    RegistryKey_EEP9C = RegistryKey_lm.OpenSubKey("SOFTWARE\Trend\EEP 9.00\EEXP", False)
                    x.EEPPath = RegistryKey_EEP9C.GetValue("Directory").ToString()
                    x.VersionVorhanden = True
                    x.LetzteAnlage = RegistryKey_EEP9C.GetValue("LastAnl").ToString()
                    x.FensterFrei = CBool(RegistryKey_EEP9C.GetValue("CtrlWindow").ToString())
                    x.ExTraWert = RegistryKey_EEP9C.GetValue("Scan").ToString()
                    x.EEPSubVersion = CInt(RegistryKey_EEP9C.GetValue("Version", 0))
                    x.EEP_ResPath = x.EEPPath & "\Resourcen"
                Catch
                End Try
                If x.EEPSubVersion > 0 Then
                    ' &H90000 Or 1 equals &H90001 (589825). A stored &H90004 therefore gives 3.
                    x.EEPSubVersion = x.EEPSubVersion - (&H90000 Or 1)
                Else
                    x.EEPSubVersion = 0
                End If

            Catch
            End Try
        End If
        ' Same layout as version 7, with the "EEP 10.00" keys.
        If Version = 10 Then
            x.EEPVersion = 10
            Try

                Dim RegistryKey_lm As RegistryKey = Nothing
                Dim RegistryKey_users As RegistryKey = Nothing
                Dim RegistryKey_EEP10C As RegistryKey = Nothing

                If Environment.Is64BitOperatingSystem Then
                    RegistryKey_lm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
                    RegistryKey_users = RegistryKey.OpenBaseKey(RegistryHive.Users, RegistryView.Registry64)
                Else
                    RegistryKey_lm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
                    RegistryKey_users = RegistryKey.OpenBaseKey(RegistryHive.Users, RegistryView.Registry32)
                End If

                Try
                    RegistryKey_EEP10C = RegistryKey_lm.OpenSubKey("SOFTWARE\Wow6432Node\Trend\EEP 10.00\EEXP", False)
                    x.EEPPath = RegistryKey_EEP10C.GetValue("Directory").ToString()
                    x.VersionVorhanden = True
                    x.LetzteAnlage = RegistryKey_EEP10C.GetValue("LastAnl").ToString()
                    x.FensterFrei = CBool(RegistryKey_EEP10C.GetValue("CtrlWindow").ToString())
                    x.ExTraWert = RegistryKey_EEP10C.GetValue("Scan").ToString()
                    x.EEPSubVersion = CInt(RegistryKey_EEP10C.GetValue("Version", 0))
                    x.EEP_ResPath = x.EEPPath & "\Resourcen"
                Catch
                End Try
                Try
                    RegistryKey_EEP10C = RegistryKey_lm.OpenSubKey("SOFTWARE\Trend\EEP 10.00\EEXP", False)
                    x.EEPPath = RegistryKey_EEP10C.GetValue("Directory").ToString()
                    x.VersionVorhanden = True
                    x.LetzteAnlage = RegistryKey_EEP10C.GetValue("LastAnl").ToString()
                    x.FensterFrei = CBool(RegistryKey_EEP10C.GetValue("CtrlWindow").ToString())
                    x.ExTraWert = RegistryKey_EEP10C.GetValue("Scan").ToString()
                    x.EEPSubVersion = CInt(RegistryKey_EEP10C.GetValue("Version", 0))
                    x.EEP_ResPath = x.EEPPath & "\Resourcen"
                Catch
                End Try
                If x.EEPSubVersion > 0 Then
                    ' &HA0000 Or 2 equals &HA0002 (655362). A stored &HA0002 therefore gives 0,
                    ' and &HA0007 gives 5.
                    x.EEPSubVersion = x.EEPSubVersion - (&HA0000 Or 2)
                Else
                    x.EEPSubVersion = 0
                End If

            Catch
            End Try
        End If
        ' From version 11 on, the settings are split. Directory is read from HKEY_LOCAL_MACHINE,
        ' while LastAnl, CtrlWindow, Scan and Version are read from a user hive found under
        ' HKEY_USERS.
        If Version = 11 Then
            x.EEPVersion = 11
            Try

                Dim RegistryKey_lm As RegistryKey = Nothing
                Dim RegistryKey_users As RegistryKey = Nothing
                Dim RegistryKey_EEP11C As RegistryKey = Nothing
                Dim RegistryKey_EEP11L As RegistryKey = Nothing

                If Environment.Is64BitOperatingSystem Then
                    RegistryKey_lm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
                    RegistryKey_users = RegistryKey.OpenBaseKey(RegistryHive.Users, RegistryView.Registry64)
                Else
                    RegistryKey_lm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
                    RegistryKey_users = RegistryKey.OpenBaseKey(RegistryHive.Users, RegistryView.Registry32)
                End If

                ' As in the older versions, the plain SOFTWARE read runs second and overwrites
                ' EEPPath when both keys exist. Only Directory is read here.
                Try
                    RegistryKey_EEP11C = RegistryKey_lm.OpenSubKey("SOFTWARE\Wow6432Node\Trend\EEP 11.00\EEXP", False)
                    x.EEPPath = RegistryKey_EEP11C.GetValue("Directory").ToString()
                    x.VersionVorhanden = True
                Catch
                End Try
                Try
                    RegistryKey_EEP11C = RegistryKey_lm.OpenSubKey("SOFTWARE\Trend\EEP 11.00\EEXP", False)
                    x.EEPPath = RegistryKey_EEP11C.GetValue("Directory").ToString()
                    x.VersionVorhanden = True
                Catch
                End Try
                Dim SchluesselName As String = ""

                ' GetSubKeyNames lists every loaded user hive. The first hive that contains the
                ' EEP 11 key is used, so with several users the choice depends on enumeration
                ' order and not on the current user.
                For Each name As String In RegistryKey_users.GetSubKeyNames

                    Try
                        ' When a hive lacks the key, OpenSubKey returns Nothing and reading .Name
                        ' throws. The Catch then moves on to the next hive. A hive that refuses
                        ' access is skipped the same way.
                        RegistryKey_EEP11L = RegistryKey_users.OpenSubKey(name & "\Software\Trend\EEP 11.00\EEXP", False)
                        SchluesselName = RegistryKey_EEP11L.Name
                        Exit For
                    Catch ex As Exception
                    End Try
                Next

                ' If no hive had the key, RegistryKey_EEP11L is Nothing here. This line then
                ' throws into the outer Catch, keeping EEPPath and VersionVorhanden but leaving
                ' every field below unset.
                x.LetzteAnlage = RegistryKey_EEP11L.GetValue("LastAnl").ToString()
                x.FensterFrei = CBool(RegistryKey_EEP11L.GetValue("CtrlWindow").ToString())
                x.ExTraWert = RegistryKey_EEP11L.GetValue("Scan").ToString()
                x.EEPSubVersion = CInt(RegistryKey_EEP11L.GetValue("Version", 0))
                ' EEP_ResPath is built only after the user-hive reads succeed. If any of them
                ' fails, the path stays unset even though EEPPath was found.
                x.EEP_ResPath = x.EEPPath & "\Resourcen"
                If x.EEPSubVersion > 0 Then
                    ' &HB0000 Or 3 equals &HB0003 (720899). A stored &HB0006 therefore becomes 3.
                    x.EEPSubVersion = x.EEPSubVersion - (&HB0000 Or 3)
                Else
                    x.EEPSubVersion = 0
                End If

            Catch
            End Try
        End If

        ' Same split layout as version 11, with the "EEP 12.00" keys. The same first-matching-hive
        ' rule and the same failure behaviour apply.
        If Version = 12 Then
            x.EEPVersion = 12
            Try

                Dim RegistryKey_lm As RegistryKey = Nothing
                Dim RegistryKey_users As RegistryKey = Nothing
                Dim RegistryKey_EEP12C As RegistryKey = Nothing
                Dim RegistryKey_EEP12L As RegistryKey = Nothing

                If Environment.Is64BitOperatingSystem Then
                    RegistryKey_lm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
                    RegistryKey_users = RegistryKey.OpenBaseKey(RegistryHive.Users, RegistryView.Registry64)
                Else
                    RegistryKey_lm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
                    RegistryKey_users = RegistryKey.OpenBaseKey(RegistryHive.Users, RegistryView.Registry32)
                End If

                Try
                    RegistryKey_EEP12C = RegistryKey_lm.OpenSubKey("SOFTWARE\Wow6432Node\Trend\EEP 12.00\EEXP", False)
                    x.EEPPath = RegistryKey_EEP12C.GetValue("Directory").ToString()
                    x.VersionVorhanden = True
                Catch
                End Try
                Try
                    RegistryKey_EEP12C = RegistryKey_lm.OpenSubKey("SOFTWARE\Trend\EEP 12.00\EEXP", False)
                    x.EEPPath = RegistryKey_EEP12C.GetValue("Directory").ToString()
                    x.VersionVorhanden = True
                Catch
                End Try
                Dim SchluesselName As String = ""
                For Each name As String In RegistryKey_users.GetSubKeyNames

                    Try
                        ' A hive without the EEP 12 key yields Nothing, and the .Name access below
                        ' then throws. The loop therefore continues to the next hive.
                        RegistryKey_EEP12L = RegistryKey_users.OpenSubKey(name & "\Software\Trend\EEP 12.00\EEXP", False)
                        SchluesselName = RegistryKey_EEP12L.Name
                        Exit For
                    Catch ex As Exception
                    End Try
                Next

                ' Throws into the outer Catch when no hive matched, leaving LetzteAnlage,
                ' FensterFrei, ExTraWert, EEPSubVersion and EEP_ResPath unset.
                x.LetzteAnlage = RegistryKey_EEP12L.GetValue("LastAnl").ToString()
                x.FensterFrei = CBool(RegistryKey_EEP12L.GetValue("CtrlWindow").ToString())
                x.ExTraWert = RegistryKey_EEP12L.GetValue("Scan").ToString()
                x.EEPSubVersion = CInt(RegistryKey_EEP12L.GetValue("Version", 0))
                x.EEP_ResPath = x.EEPPath & "\Resourcen"
                If x.EEPSubVersion > 0 Then
                    ' &HC0000 Or 1 equals &HC0001 (786433). A stored &HC0004 therefore becomes 3.
                    x.EEPSubVersion = x.EEPSubVersion - (&HC0000 Or 1)
                Else
                    x.EEPSubVersion = 0
                End If

            Catch
            End Try
        End If


        ' Same split layout as versions 11 and 12, with the "EEP 13.00" keys. The one difference
        ' is the order of the final assignments.
        If Version = 13 Then
            x.EEPVersion = 13
            Try

                Dim RegistryKey_lm As RegistryKey = Nothing
                Dim RegistryKey_users As RegistryKey = Nothing
                Dim RegistryKey_EEP13C As RegistryKey = Nothing
                Dim RegistryKey_EEP13L As RegistryKey = Nothing

                If Environment.Is64BitOperatingSystem Then
                    RegistryKey_lm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
                    RegistryKey_users = RegistryKey.OpenBaseKey(RegistryHive.Users, RegistryView.Registry64)
                Else
                    RegistryKey_lm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
                    RegistryKey_users = RegistryKey.OpenBaseKey(RegistryHive.Users, RegistryView.Registry32)
                End If

                Try
                    RegistryKey_EEP13C = RegistryKey_lm.OpenSubKey("SOFTWARE\Wow6432Node\Trend\EEP 13.00\EEXP", False)
                    x.EEPPath = RegistryKey_EEP13C.GetValue("Directory").ToString()
                    x.VersionVorhanden = True
                Catch
                End Try
                Try
                    RegistryKey_EEP13C = RegistryKey_lm.OpenSubKey("SOFTWARE\Trend\EEP 13.00\EEXP", False)
                    x.EEPPath = RegistryKey_EEP13C.GetValue("Directory").ToString()
                    x.VersionVorhanden = True
                Catch
                End Try
                Dim SchluesselName As String = ""
                For Each name As String In RegistryKey_users.GetSubKeyNames

                    Try
                        ' As in the earlier loops, a missing key makes .Name throw, and the Catch
                        ' moves on to the next user hive.
                        RegistryKey_EEP13L = RegistryKey_users.OpenSubKey(name & "\Software\Trend\EEP 13.00\EEXP", False)
                        SchluesselName = RegistryKey_EEP13L.Name
                        Exit For
                    Catch ex As Exception
                    End Try
                Next

                ' Unlike versions 11 and 12, EEP_ResPath is set before the user-hive reads. It is
                ' therefore filled whenever the machine-wide Directory was found, even if no user
                ' hive has the key. If EEPPath was never read, the result is just "\Resourcen"
                ' appended to whatever EEPPath held.
                x.EEP_ResPath = x.EEPPath & "\Resourcen"
                x.LetzteAnlage = RegistryKey_EEP13L.GetValue("LastAnl").ToString()
                x.FensterFrei = CBool(RegistryKey_EEP13L.GetValue("CtrlWindow").ToString())
                x.ExTraWert = RegistryKey_EEP13L.GetValue("Scan").ToString()
                x.EEPSubVersion = CInt(RegistryKey_EEP13L.GetValue("Version", 0))
                If x.EEPSubVersion > 0 Then
                    ' The Or 0 leaves the constant at &HD0000 (851968). A stored &HD0002 therefore
                    ' becomes 2.
                    x.EEPSubVersion = x.EEPSubVersion - (&HD0000 Or 0)
                Else
                    x.EEPSubVersion = 0
                End If

            Catch
            End Try
        End If

        ' Returns the record however far the reads got. Fields for a failed step keep their
        ' earlier or default values.
        Return x
    End Function


#End Region


End Class
