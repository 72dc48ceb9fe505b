' Reads the settings of an installed version from the registry and joins them into one string,
' with "--##--" between the fields: base directory, resource directory, a version number relative
' to the major version's base value, a control-window field, the Scan value and, for 10, 100 and
' 11 to 14, the LastAnl value. Versions 7 to 10 and 100 read every value from one machine-wide
' key, trying the plain SOFTWARE path first and the Wow6432Node path second, so a second read that
' completes overwrites the first result. Versions 11 to 14 take only the directory from the
' machine hive and all other values from the first user hive under HKEY_USERS that holds the
' version's key. Lookups sit in Try blocks with empty Catch parts, so a missing key or value
' leaves the result as it was. Nothing is returned when no lookup completes or the version is not
' one of those handled.
Imports Microsoft.Win32

Partial Public Class IniFileAccess

    ''' <summary>
    ''' Nach einem installierten EEP-Version suchen und listen
    ''' </summary>
    ''' <param name="Version">EEP-Version</param>
    Public Function Starten(ByVal Version As Integer) As String
        ' Machine-wide root (HKEY_LOCAL_MACHINE); every Directory, ResBase and other machine value
        ' is read through it, and the registry view it uses is chosen just below.
        Dim EepRib As RegistryKey = Nothing
        ' Root of HKEY_USERS; versions 11 to 14 search its user hives for the per-user settings
        ' key.
        Dim EepUsr As RegistryKey = Nothing
        Dim EepBasis, RessourcenBasis As String
        Dim CtrlScan As Boolean
        Dim EEPCtrlScan As String
        Dim CtrlWindow As Boolean
        ' Erg holds the result string and changes only when a lookup block reaches its final
        ' concatenation.
        Dim LastAnl, Erg As String

        ' EEPReghku is reused for each machine subkey tried, so it holds whichever was opened
        ' last; EEPReghku_u holds the user-hive key found by versions 11 to 14.
        Dim EEPReghku As RegistryKey = Nothing
        Dim EEPReghku_u As RegistryKey = Nothing
        Dim VersionsNr As Integer
        Dim EepVers As String
        ' Version 8 always uses the 32-bit view; all others use the 64-bit view on a 64-bit system
        ' and the 32-bit view otherwise.
        If Version = 8 Then
            EepRib = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
        Else
            If Environment.Is64BitOperatingSystem Then
                EepRib = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
            Else
                EepRib = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
            End If
        End If

        ' For 11 this root is opened again inside the version 11 branch with a view matched to the
        ' system; the version 100 branch never reads from it.
        If Version = 11 Or Version = 100 Then
            EepUsr = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.Users, Microsoft.Win32.RegistryView.Registry64)
        End If

        EepVers = ""
        EepBasis = ""       'Basis-Verzeichnis 
        RessourcenBasis = ""    'Ressourcen-Verzeichnis
        ' Starting from Nothing lets the caller tell "nothing found" apart from any found string,
        ' because every lookup failure is swallowed.
        Erg = Nothing
        CtrlWindow = False   'ControlWindows
        CtrlScan = False
        EEPCtrlScan = ""        'Auto-Scan der Datei erlauben
        LastAnl = ""
        ' Version 100 reads the version 10 keys, but its first attempt builds the resource path
        ' from Directory and does not read CtrlWindow or Scan.
        If Version = 100 Then
            Try
                Dim pfad1, pfad2 As UInteger
                ' OpenSubKey returns Nothing for a missing key, and a missing value makes GetValue
                ' return Nothing; either way the following ToString throws, the empty Catch runs
                ' and Erg keeps its earlier value.
                EEPReghku = EepRib.OpenSubKey("SOFTWARE\Trend\EEP 10.00\EEXP", False)
                EepVers = EEPReghku.GetValue("Directory").ToString
                LastAnl = EEPReghku.GetValue("LastAnl").ToString
                EepBasis = EEPReghku.GetValue("Directory").ToString()
                ' The resource path is derived, not read: a Directory of C:\Sim gives
                ' C:\Sim\Resourcen.
                RessourcenBasis = EepBasis & "\Resourcen"

                pfad1 = 0
                pfad2 = 0
                ' The default of 0 covers a missing Version value, which then leads to VersionsNr
                ' 0 below.
                pfad2 = EEPReghku.GetValue("Version", 0)
                If pfad2 > 0 Then
                    ' 655360 is 10 × 65536, so a stored 655363 yields 3 and the result carries
                    ' only the part above the major version's base.
                    VersionsNr = pfad2 - 655360
                Else
                    VersionsNr = 0
                End If
                ' CtrlWindow is still False and EEPCtrlScan still empty here, so the fourth and
                ' fifth fields are always "False" and "" for this attempt.
                Erg = EepBasis & "--##--" & RessourcenBasis & "--##--" & VersionsNr & "--##--" & CtrlWindow & "--##--" & EEPCtrlScan & "--##--" & LastAnl
            Catch
            End Try
            ' Second attempt under Wow6432Node; when it completes, its ResBase, CtrlWindow and
            ' Scan values replace the result of the first attempt.
            Try
                Dim pfad1, pfad2 As UInteger
                EEPReghku = EepRib.OpenSubKey("SOFTWARE\Wow6432Node\Trend\EEP 10.00\EEXP", False)
                EepVers = EEPReghku.GetValue("Directory").ToString
                LastAnl = EEPReghku.GetValue("LastAnl").ToString
                RessourcenBasis = EEPReghku.GetValue("ResBase").ToString()
                EepBasis = EEPReghku.GetValue("Directory").ToString()

                pfad1 = 0
                ' The value's text is converted implicitly to UInteger; a missing value or text
                ' that is not a number throws and ends this attempt before Erg is set.
                pfad1 = EEPReghku.GetValue("CtrlWindow").ToString()
                ' Any nonzero number gives True; the Boolean goes into the result as the text
                ' "True" or "False".
                CtrlWindow = Not (pfad1 = 0)

                EEPCtrlScan = EEPReghku.GetValue("Scan").ToString()

                pfad2 = 0
                pfad2 = EEPReghku.GetValue("Version", 0)
                If pfad2 > 0 Then
                    VersionsNr = pfad2 - 655360
                Else
                    VersionsNr = 0
                End If
                Erg = EepBasis & "--##--" & RessourcenBasis & "--##--" & VersionsNr & "--##--" & CtrlWindow & "--##--" & EEPCtrlScan & "--##--" & LastAnl
            Catch
            End Try
        End If

        ' Version 7 returns five fields with no LastAnl, and the resource directory comes from the
        ' ResBase value.
        If Version = 7 Then
            Try
                Dim pfad1, pfad2 As UInteger
                EEPReghku = EepRib.OpenSubKey("SOFTWARE\Trend\EEP 7.00\EEXP", False)
                EepVers = EEPReghku.GetValue("Directory").ToString
                RessourcenBasis = EEPReghku.GetValue("ResBase").ToString()
                EepBasis = EEPReghku.GetValue("Directory").ToString()
                pfad2 = 0
                pfad2 = EEPReghku.GetValue("Version", 0)
                If pfad2 > 0 Then
                    ' 458752 is 7 × 65536, so a stored 458753 gives 1.
                    VersionsNr = pfad2 - 458752
                Else
                    VersionsNr = 0
                End If
                pfad1 = 0
                pfad1 = EEPReghku.GetValue("CtrlWindow").ToString()

                CtrlWindow = Not (pfad1 = 0)
                EEPCtrlScan = EEPReghku.GetValue("Scan").ToString()
                ' Five fields here, not six: callers splitting on "--##--" must allow for the
                ' missing LastAnl.
                Erg = EepBasis & "--##--" & RessourcenBasis & "--##--" & VersionsNr & "--##--" & CtrlWindow & "--##--" & EEPCtrlScan
            Catch
            End Try

            ' Wow6432Node attempt; it overwrites Erg from the attempt above only if every read
            ' succeeds.
            Try
                Dim pfad1, pfad2 As UInteger
                EEPReghku = EepRib.OpenSubKey("SOFTWARE\Wow6432Node\Trend\EEP 7.00\EEXP", False)
                EepVers = EEPReghku.GetValue("Directory").ToString
                RessourcenBasis = EEPReghku.GetValue("ResBase").ToString()
                EepBasis = EEPReghku.GetValue("Directory").ToString()
                pfad2 = 0
                pfad2 = EEPReghku.GetValue("Version", 0)
                If pfad2 > 0 Then
                    VersionsNr = pfad2 - 458752
                Else
                    VersionsNr = 0
                End If
                pfad1 = 0
                pfad1 = EEPReghku.GetValue("CtrlWindow").ToString()
                CtrlWindow = Not (pfad1 = 0)
                EEPCtrlScan = EEPReghku.GetValue("Scan").ToString()
                Erg = EepBasis & "--##--" & RessourcenBasis & "--##--" & VersionsNr & "--##--" & CtrlWindow & "--##--" & EEPCtrlScan
            Catch
            End Try

        End If

        ' Version 8 runs against the 32-bit view chosen at the top, unlike the other versions.
        If Version = 8 Then
            Try
                Dim pfad1, pfad2 As UInteger
                EEPReghku = EepRib.OpenSubKey("SOFTWARE\Trend\EEP 8.00\EEXP", False)
                EepVers = EEPReghku.GetValue("Directory").ToString
                RessourcenBasis = EEPReghku.GetValue("ResBase").ToString()
                EepBasis = EEPReghku.GetValue("Directory").ToString()
                pfad2 = 0
                pfad2 = EEPReghku.GetValue("Version", 0)
                If pfad2 > 0 Then
                    ' 524288 is 8 × 65536, so a stored 524290 gives 2.
                    VersionsNr = pfad2 - 524288
                Else
                    VersionsNr = 0
                End If
                pfad1 = 0
                pfad1 = EEPReghku.GetValue("CtrlWindow").ToString()

                CtrlWindow = Not (pfad1 = 0)
                EEPCtrlScan = EEPReghku.GetValue("Scan").ToString()
                Erg = EepBasis & "--##--" & RessourcenBasis & "--##--" & VersionsNr & "--##--" & CtrlWindow & "--##--" & EEPCtrlScan
            Catch
            End Try
            ' Wow6432Node attempt for version 8, again replacing the earlier result only on full
            ' success.
            Try
                Dim pfad1, pfad2 As UInteger
                EEPReghku = EepRib.OpenSubKey("SOFTWARE\Wow6432Node\Trend\EEP 8.00\EEXP", False)
                EepVers = EEPReghku.GetValue("Directory").ToString
                RessourcenBasis = EEPReghku.GetValue("ResBase").ToString()
                EepBasis = EEPReghku.GetValue("Directory").ToString()
                pfad2 = 0
                pfad2 = EEPReghku.GetValue("Version", 0)
                If pfad2 > 0 Then
                    VersionsNr = pfad2 - 524288
                Else
                    VersionsNr = 0
                End If
                pfad1 = 0
                pfad1 = EEPReghku.GetValue("CtrlWindow").ToString()
                CtrlWindow = Not (pfad1 = 0)
                EEPCtrlScan = EEPReghku.GetValue("Scan").ToString()
                Erg = EepBasis & "--##--" & RessourcenBasis & "--##--" & VersionsNr & "--##--" & CtrlWindow & "--##--" & EEPCtrlScan

            Catch
            End Try
        End If
        ' Version 9 follows the same pattern as 7 and 8, with five fields.
        If Version = 9 Then
            Try
                Dim pfad1, pfad2 As UInteger
                EEPReghku = EepRib.OpenSubKey("SOFTWARE\Trend\EEP 9.00\EEXP", False)
                EepVers = EEPReghku.GetValue("Directory").ToString
                RessourcenBasis = EEPReghku.GetValue("ResBase").ToString()
                EepBasis = EEPReghku.GetValue("Directory").ToString()
                pfad2 = 0
                pfad2 = EEPReghku.GetValue("Version", 0)
                If pfad2 > 0 Then
                    ' 589824 is 9 × 65536, so a stored 589825 gives 1.
                    VersionsNr = pfad2 - 589824
                Else
                    VersionsNr = 0
                End If
                pfad1 = 0
                pfad1 = EEPReghku.GetValue("CtrlWindow").ToString()

                CtrlWindow = Not (pfad1 = 0)
                EEPCtrlScan = EEPReghku.GetValue("Scan").ToString()
                Erg = EepBasis & "--##--" & RessourcenBasis & "--##--" & VersionsNr & "--##--" & CtrlWindow & "--##--" & EEPCtrlScan
            Catch
            End Try

            ' Wow6432Node attempt; when both paths hold complete data, this one decides the
            ' result.
            Try
                Dim pfad1, pfad2 As UInteger
                EEPReghku = EepRib.OpenSubKey("SOFTWARE\Wow6432Node\Trend\EEP 9.00\EEXP", False)
                EepVers = EEPReghku.GetValue("Directory").ToString
                RessourcenBasis = EEPReghku.GetValue("ResBase").ToString()
                EepBasis = EEPReghku.GetValue("Directory").ToString()
                pfad2 = 0
                pfad2 = EEPReghku.GetValue("Version", 0)
                If pfad2 > 0 Then
                    VersionsNr = pfad2 - 589824
                Else
                    VersionsNr = 0
                End If
                pfad1 = 0
                pfad1 = EEPReghku.GetValue("CtrlWindow").ToString()

                CtrlWindow = Not (pfad1 = 0)
                EEPCtrlScan = EEPReghku.GetValue("Scan").ToString()
                Erg = EepBasis & "--##--" & RessourcenBasis & "--##--" & VersionsNr & "--##--" & CtrlWindow & "--##--" & EEPCtrlScan

            Catch
            End Try
        End If

        ' Version 10 returns six fields and, unlike 100, reads the resource directory from
        ' ResBase.
        If Version = 10 Then
            Try
                Dim pfad1, pfad2 As UInteger
                EEPReghku = EepRib.OpenSubKey("SOFTWARE\Trend\EEP 10.00\EEXP", False)
                EepVers = EEPReghku.GetValue("Directory").ToString
                LastAnl = EEPReghku.GetValue("LastAnl").ToString
                RessourcenBasis = EEPReghku.GetValue("ResBase").ToString()
                EepBasis = EEPReghku.GetValue("Directory").ToString()

                pfad1 = 0
                pfad1 = EEPReghku.GetValue("CtrlWindow").ToString()

                CtrlWindow = Not (pfad1 = 0)
                EEPCtrlScan = EEPReghku.GetValue("Scan").ToString()
                pfad2 = 0
                pfad2 = EEPReghku.GetValue("Version", 0)
                If pfad2 > 0 Then
                    ' 655360 is 10 × 65536, the same base that version 100 uses.
                    VersionsNr = pfad2 - 655360
                Else
                    VersionsNr = 0
                End If
                Erg = EepBasis & "--##--" & RessourcenBasis & "--##--" & VersionsNr & "--##--" & CtrlWindow & "--##--" & EEPCtrlScan & "--##--" & LastAnl
            Catch
            End Try

            ' Wow6432Node attempt; it also overwrites LastAnl, so all six fields come from the
            ' same key when it completes.
            Try
                Dim pfad1, pfad2 As UInteger
                EEPReghku = EepRib.OpenSubKey("SOFTWARE\Wow6432Node\Trend\EEP 10.00\EEXP", False)
                EepVers = EEPReghku.GetValue("Directory").ToString
                LastAnl = EEPReghku.GetValue("LastAnl").ToString
                RessourcenBasis = EEPReghku.GetValue("ResBase").ToString()
                EepBasis = EEPReghku.GetValue("Directory").ToString()
                pfad1 = 0
                pfad1 = EEPReghku.GetValue("CtrlWindow").ToString()
                CtrlWindow = Not (pfad1 = 0)
                EEPCtrlScan = EEPReghku.GetValue("Scan").ToString()
                pfad2 = 0
                pfad2 = EEPReghku.GetValue("Version", 0)
                If pfad2 > 0 Then
                    VersionsNr = pfad2 - 655360
                Else
                    VersionsNr = 0
                End If
                Erg = EepBasis & "--##--" & RessourcenBasis & "--##--" & VersionsNr & "--##--" & CtrlWindow & "--##--" & EEPCtrlScan & "--##--" & LastAnl

            Catch
            End Try
        End If

        ' From 11 on, only the install directory comes from the machine hive, and LastAnl,
        ' CtrlWindow, Scan and Version are read from a user hive.
        If Version = 11 Then
            Dim CtrlWin As UInteger
            Dim LastAnlage, EepPfad, ResPfad, ScanWert As String
            Dim VersNr As UInteger
            Dim VersText, tmpName As String

            EepPfad = ""
            ResPfad = "" 'Ressourcen
            VersNr = 0
            CtrlWin = 0
            ScanWert = ""
            LastAnlage = ""
            VersText = ""

            ' Both roots are reopened with the view that matches the system's bitness, replacing
            ' the roots chosen at the top of the function.
            If Environment.Is64BitOperatingSystem Then
                EepRib = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                EepUsr = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.Users, Microsoft.Win32.RegistryView.Registry64)
            Else
                EepRib = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
                EepUsr = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.Users, Microsoft.Win32.RegistryView.Registry32)
            End If

            ' The Wow6432Node path is tried first and the plain path second, so when both exist
            ' the plain path's Directory wins, the reverse of the order for versions 7 to 10.
            Try
                EEPReghku = EepRib.OpenSubKey("SOFTWARE\Wow6432Node\Trend\EEP 11.00\EEXP", False)
                EepPfad = EEPReghku.GetValue("Directory").ToString
            Catch
            End Try

            Try
                EEPReghku = EepRib.OpenSubKey("SOFTWARE\Trend\EEP 11.00\EEXP", False)
                EepPfad = EEPReghku.GetValue("Directory").ToString
            Catch
            End Try

            tmpName = ""
            ' Hives are checked in the order GetSubKeyNames returns them, and the first one
            ' holding the key supplies all per-user values, even if other users also have it.
            For Each VersN As String In EepUsr.GetSubKeyNames   'Nicht bei allen wird als erste die .DEFAULT angezeigt.
                Try
                    EEPReghku_u = EepUsr.OpenSubKey(VersN & "\Software\Trend\EEP 11.00\EEXP", False)
                    ' Reading Name throws when OpenSubKey returned Nothing, which sends the loop
                    ' on to the next hive; tmpName itself is not read afterwards.
                    tmpName = EEPReghku_u.Name
                Catch ex As Exception
                    Continue For
                End Try
                ' Reached only when the key was found, so EEPReghku_u keeps the first match.
                Exit For
            Next
            Try
                ' If no hive held the key, EEPReghku_u is still Nothing here and this read
                ' throws, so the Catch leaves Erg as Nothing.
                LastAnlage = EEPReghku_u.GetValue("LastAnl").ToString
                ' CtrlWin stays numeric, so from version 11 on the fourth field is text such as
                ' "1" or "0" rather than "True" or "False".
                CtrlWin = EEPReghku_u.GetValue("CtrlWindow").ToString
                ScanWert = EEPReghku_u.GetValue("Scan").ToString
                VersNr = EEPReghku_u.GetValue("Version", 0)
                ' If neither machine lookup succeeded, EepPfad is still empty and this gives just
                ' "\Resourcen".
                ResPfad = EepPfad & "\Resourcen"

                If VersNr > 0 Then
                    ' With the base 720896 (11 × 65536), a stored 720898 gives "2"; a missing
                    ' Version value falls to the branch below and gives "0".
                    VersText = VersNr - 720896 'EEP 11 = 720896
                Else
                    VersText = 0
                End If

                ' Six fields in the same order as version 10, built only when all four user values
                ' were read.
                Erg = EepPfad & "--##--" & ResPfad & "--##--" & VersText & "--##--" & CtrlWin & "--##--" & ScanWert & "--##--" & LastAnlage
            Catch
            End Try
        End If
        ' Same lookup as version 11, but the whole branch sits inside one Try, so a failure
        ' anywhere, including the hive enumeration, leaves Erg unchanged.
        If Version = 12 Then
            Try
                Dim CtrlWin As UInteger
                Dim LastAnlage, EepPfad, ResPfad, ScanWert As String
                Dim VersNr As UInteger
                Dim VersText, tmpName As String

                EepPfad = ""
                ResPfad = "" 'Ressourcen
                VersNr = 0
                CtrlWin = 0
                ScanWert = ""
                LastAnlage = ""
                VersText = ""

                If Environment.Is64BitOperatingSystem Then
                    EepRib = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                    EepUsr = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.Users, Microsoft.Win32.RegistryView.Registry64)
                Else
                    EepRib = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
                    EepUsr = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.Users, Microsoft.Win32.RegistryView.Registry32)
                End If

                Try
                    EEPReghku = EepRib.OpenSubKey("SOFTWARE\Wow6432Node\Trend\EEP 12.00\EEXP", False)
                    EepPfad = EEPReghku.GetValue("Directory").ToString
                Catch
                End Try

                Try
                    EEPReghku = EepRib.OpenSubKey("SOFTWARE\Trend\EEP 12.00\EEXP", False)
                    EepPfad = EEPReghku.GetValue("Directory").ToString
                Catch
                End Try

                tmpName = ""
                For Each VersN As String In EepUsr.GetSubKeyNames   'Nicht bei allen wird als erste die .DEFAULT angezeigt.
                    Try
                        ' A Nothing key makes the Name read throw before Exit For, so only a hive
                        ' that has the key stops the search.
                        EEPReghku_u = EepUsr.OpenSubKey(VersN & "\Software\Trend\EEP 12.00\EEXP", False)
                        tmpName = EEPReghku_u.Name
                        Exit For
                    Catch ex As Exception
                    End Try
                Next

                ' If no hive had the key, EEPReghku_u is Nothing and this read throws into the
                ' outer Catch, leaving Erg as Nothing.
                LastAnlage = EEPReghku_u.GetValue("LastAnl").ToString
                CtrlWin = EEPReghku_u.GetValue("CtrlWindow").ToString
                ScanWert = EEPReghku_u.GetValue("Scan").ToString
                VersNr = EEPReghku_u.GetValue("Version", 0)
                ResPfad = EepPfad & "\Resourcen"

                If VersNr > 0 Then
                    ' 786432 is 12 × 65536, so a stored 786433 gives "1".
                    VersText = VersNr - 786432 'EEP 12 = 786432
                Else
                    VersText = 0
                End If
                Erg = EepPfad & "--##--" & ResPfad & "--##--" & VersText & "--##--" & CtrlWin & "--##--" & ScanWert & "--##--" & LastAnlage
            Catch
            End Try
        End If
        ' Version 13 repeats the version 12 flow with its own key names and base value.
        If Version = 13 Then
            Try
                Dim CtrlWin As UInteger
                Dim LastAnlage, EepPfad, ResPfad, ScanWert As String
                Dim VersNr As UInteger
                Dim VersText, tmpName As String

                EepPfad = ""
                ResPfad = "" 'Ressourcen
                VersNr = 0
                CtrlWin = 0
                ScanWert = ""
                LastAnlage = ""
                VersText = ""

                If Environment.Is64BitOperatingSystem Then
                    EepRib = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                    EepUsr = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.Users, Microsoft.Win32.RegistryView.Registry64)
                Else
                    EepRib = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
                    EepUsr = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.Users, Microsoft.Win32.RegistryView.Registry32)
                End If

                Try
                    EEPReghku = EepRib.OpenSubKey("SOFTWARE\Wow6432Node\Trend\EEP 13.00\EEXP", False)
                    EepPfad = EEPReghku.GetValue("Directory").ToString
                Catch
                End Try

                Try
                    EEPReghku = EepRib.OpenSubKey("SOFTWARE\Trend\EEP 13.00\EEXP", False)
                    EepPfad = EEPReghku.GetValue("Directory").ToString
                Catch
                End Try

                tmpName = ""
                For Each VersN As String In EepUsr.GetSubKeyNames   'Nicht bei allen wird als erste die .DEFAULT angezeigt.
                    Try
                        EEPReghku_u = EepUsr.OpenSubKey(VersN & "\Software\Trend\EEP 13.00\EEXP", False)
                        tmpName = EEPReghku_u.Name
                        Exit For
                    Catch ex As Exception
                    End Try
                Next
                ' As for 12, a user-hive search that finds nothing makes this line throw, and the
                ' function returns Nothing.
                LastAnlage = EEPReghku_u.GetValue("LastAnl").ToString
                CtrlWin = EEPReghku_u.GetValue("CtrlWindow").ToString
                ScanWert = EEPReghku_u.GetValue("Scan").ToString
                VersNr = EEPReghku_u.GetValue("Version", 0)
                ResPfad = EepPfad & "\Resourcen"
                If VersNr > 0 Then
                    ' A stored 851970 gives "2" against the base 851968 (13 × 65536).
                    VersText = VersNr - 851968   'EEP 13 = 851968
                Else
                    VersText = 0
                End If
                Erg = EepPfad & "--##--" & ResPfad & "--##--" & VersText & "--##--" & CtrlWin & "--##--" & ScanWert & "--##--" & LastAnlage
            Catch
            End Try
        End If

        ' Version 14 repeats the version 12 flow with its own key names and base value.
        If Version = 14 Then
            Try
                Dim CtrlWin As UInteger
                Dim LastAnlage, EepPfad, ResPfad, ScanWert As String
                Dim VersNr As UInteger
                Dim VersText, tmpName As String

                EepPfad = ""
                ResPfad = "" 'Ressourcen
                VersNr = 0
                CtrlWin = 0
                ScanWert = ""
                LastAnlage = ""
                VersText = ""

                If Environment.Is64BitOperatingSystem Then
                    EepRib = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                    EepUsr = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.Users, Microsoft.Win32.RegistryView.Registry64)
                Else
                    EepRib = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
                    EepUsr = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.Users, Microsoft.Win32.RegistryView.Registry32)
                End If

                Try
                    EEPReghku = EepRib.OpenSubKey("SOFTWARE\Wow6432Node\Trend\EEP 14.00\EEXP", False)
                    EepPfad = EEPReghku.GetValue("Directory").ToString
                Catch
                End Try

                Try
                    EEPReghku = EepRib.OpenSubKey("SOFTWARE\Trend\EEP 14.00\EEXP", False)
                    EepPfad = EEPReghku.GetValue("Directory").ToString
                Catch
                End Try

                tmpName = ""
                For Each VersN As String In EepUsr.GetSubKeyNames   'Nicht bei allen wird als erste die .DEFAULT angezeigt.
                    Try
                        EEPReghku_u = EepUsr.OpenSubKey(VersN & "\Software\Trend\EEP 14.00\EEXP", False)
                        tmpName = EEPReghku_u.Name
                        Exit For
                    Catch ex As Exception
                    End Try
                Next

                ' All four per-user values must exist and CtrlWindow must be numeric, or the outer
                ' Catch skips building the result.
                LastAnlage = EEPReghku_u.GetValue("LastAnl").ToString
                CtrlWin = EEPReghku_u.GetValue("CtrlWindow").ToString
                ScanWert = EEPReghku_u.GetValue("Scan").ToString
                VersNr = EEPReghku_u.GetValue("Version", 0)
                ResPfad = EepPfad & "\Resourcen"

                If VersNr > 0 Then
                    ' A stored 917507 gives "3" against the base 917504 (14 × 65536).
                    VersText = VersNr - 917504  'EEP 14 = 917504
                Else
                    VersText = 0
                End If

                Erg = EepPfad & "--##--" & ResPfad & "--##--" & VersText & "--##--" & CtrlWin & "--##--" & ScanWert & "--##--" & LastAnlage
            Catch
            End Try
        End If
        ' Nothing when the version is not 7 to 14 or 100, or when no lookup for it completed;
        ' otherwise five fields for 7 to 9 and six for the rest.
        Return Erg
    End Function
End Class
