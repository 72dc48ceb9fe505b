Imports Microsoft.Win32

''' <summary>
''' The class fixture redirects the registry once before the first test and removes it after the
''' last; Dispose runs after every test, so each test starts with empty hives.
''' </summary>
Public Class RegistryTests
    Implements IClassFixture(Of RegistryStore), IDisposable

    Private ReadOnly Ini As New MyFunc.IniFileAccess
    Private Const LM = RegistryHive.LocalMachine

    Public Sub Dispose() Implements IDisposable.Dispose
        RegistryStore.Clean()
    End Sub

    ''' <summary>Creates the key with the given name and value pairs.</summary>
    Private Shared Sub Keys(hive As RegistryHive, path As String, ParamArray values As Object())
        ' Values come in name and value pairs; each value's own type decides the registry kind, so
        ' an Integer and the String "1" are stored differently.
        Using key = RegistryKey.OpenBaseKey(hive, RegistryView.Registry64).CreateSubKey(path)
            For i = 0 To values.Length - 1 Step 2
                key.SetValue(values(i), values(i + 1))
            Next
        End Using
    End Sub

    Private Shared Function Value(hive As RegistryHive, path As String, name As String) As Object
        Return RegistryKey.OpenBaseKey(hive, RegistryView.Registry64).OpenSubKey(path).GetValue(name)
    End Function

    Private Shared Function Fields(x As MyFunc.Daten_Start) As Object()
        ' Lays out the start data in a fixed order so one Assert.Equal compares all eight fields.
        Return {x.EEPVersion, x.VersionVorhanden, x.EEPPath, x.EEP_ResPath, x.LetzteAnlage, x.FensterFrei, x.ExTraWert, x.EEPSubVersion}
    End Function

    <Fact>
    Public Sub StartNeu_ReadsTheMachineKeyWherePlainSoftwareWins()
        Keys(LM, "SOFTWARE\Wow6432Node\Trend\EEP 8.00\EEXP", "Directory", "C:\Wow", "LastAnl", "a.anl", "CtrlWindow", "0", "Scan", "1", "Version", 524290)
        Keys(LM, "SOFTWARE\Trend\EEP 8.00\EEXP", "Directory", "C:\EEP8", "LastAnl", "b.anl", "CtrlWindow", "1", "Scan", "2", "Version", 524293)
        ' Both the plain and the Wow6432Node key exist for version 8; directory, layout, window
        ' flag and scan all come from the plain key, and the resource path is the directory plus
        ' "\Resourcen".
        Assert.Equal({8, True, "C:\EEP8", "C:\EEP8\Resourcen", "b.anl", True, "2", 2}, Fields(Ini.StartNeu(8)))
    End Sub

    <Fact>
    Public Sub StartNeu_StopsAtAMissingValueAndKnowsNoMissingKey()
        Keys(LM, "SOFTWARE\Wow6432Node\Trend\EEP 7.00\EEXP", "Directory", "C:\EEP7", "LastAnl", "a.anl", "Scan", "1", "Version", 458760)
        ' CtrlWindow is missing, so reading stops there: LastAnl is already read, but resource
        ' path, window flag, scan value and sub version keep their defaults.
        Assert.Equal({7, True, "C:\EEP7", Nothing, "a.anl", False, Nothing, 0}, Fields(Ini.StartNeu(7)))
        ' Version 9 has no key and is reported as absent while keeping its number; version 6 comes
        ' back with version 0.
        Assert.Equal({9, False, Nothing, Nothing, Nothing, False, Nothing, 0}, Fields(Ini.StartNeu(9)))
        Assert.Equal({0, False, Nothing, Nothing, Nothing, False, Nothing, 0}, Fields(Ini.StartNeu(6)))
    End Sub

    <Theory>
    <InlineData(11, 720901)>
    <InlineData(13, 851970)>
    Public Sub StartNeu_FromElevenTakesTheSettingsFromTheFirstUserHiveHoldingThem(version As Integer, stored As Integer)
        Dim key = $"Trend\EEP {version}.00\EEXP"
        ' The machine key holds only the directory, and the settings sit under a user hive;
        ' .DEFAULT, which holds other software only, is passed over.
        Keys(LM, "SOFTWARE\" & key, "Directory", "C:\EEP")
        Keys(RegistryHive.Users, ".DEFAULT\Software\Andere", "x", 1)
        Keys(RegistryHive.Users, "S-1-5-21-7\Software\" & key, "LastAnl", "c.anl", "CtrlWindow", "1", "Scan", "3", "Version", stored)
        Assert.Equal({version, True, "C:\EEP", "C:\EEP\Resourcen", "c.anl", True, "3", 2}, Fields(Ini.StartNeu(version)))
    End Sub

    <Fact>
    Public Sub Starten_JoinsFiveFieldsUpToNineWhereWow6432NodeWins()
        Keys(LM, "SOFTWARE\Trend\EEP 9.00\EEXP", "Directory", "C:\P", "ResBase", "C:\P\R", "Version", 589826, "CtrlWindow", "0", "Scan", "0")
        Keys(LM, "SOFTWARE\Wow6432Node\Trend\EEP 9.00\EEXP", "Directory", "C:\W", "ResBase", "C:\W\R", "Version", 589827, "CtrlWindow", "1", "Scan", "1")
        ' Below ten the Wow6432Node key wins, unlike StartNeu. The fields are directory, ResBase,
        ' a number, CtrlWindow as Boolean, and Scan. In every case here the number equals Version
        ' less the major version times 65536, e.g. 589827 − 9·65536 = 3.
        Assert.Equal("C:\W--##--C:\W\R--##--3--##--True--##--1", Ini.Starten(9))
        Assert.Null(Ini.Starten(15))
    End Sub

    <Fact>
    Public Sub Starten_AddsTheLastLayoutFromTen()
        Keys(LM, "SOFTWARE\Trend\EEP 10.00\EEXP", "Directory", "C:\E", "ResBase", "C:\E\R", "Version", 655361, "CtrlWindow", "0", "Scan", "0", "LastAnl", "l.anl")
        Assert.Equal("C:\E--##--C:\E\R--##--1--##--False--##--0--##--l.anl", Ini.Starten(10))
        ' The asked version 100 still gets this key's values, but with Directory\Resourcen in
        ' place of ResBase and an empty Scan field.
        Assert.Equal("C:\E--##--C:\E\Resourcen--##--1--##--False--##----##--l.anl", Ini.Starten(100))
        Keys(LM, "SOFTWARE\Trend\EEP 12.00\EEXP", "Directory", "C:\E12")
        ' From twelve the settings come from the user hive, and CtrlWindow appears as "1" rather
        ' than as a Boolean.
        Keys(RegistryHive.Users, "S-1-5-21-7\Software\Trend\EEP 12.00\EEXP", "LastAnl", "z.anl", "CtrlWindow", 1, "Scan", "5", "Version", 786434)
        Assert.Equal("C:\E12--##--C:\E12\Resourcen--##--2--##--1--##--5--##--z.anl", Ini.Starten(12))
        ' No user hive holds version 11, so there is no result, as for 12 to 14.
        Assert.Null(Ini.Starten(11))
    End Sub

    <Fact>
    Public Sub StartenHomeNos_ReadsTheMachineKeyUpToTenAndTheCurrentUserFromEleven()
        Keys(LM, "SOFTWARE\Wow6432Node\Trend\NOSHOME 9.00", "Directory", "C:\Wow", "AppPath", "C:\Wow\nh.exe", "VERSION", "2", "Modelle", "W")
        Keys(LM, "SOFTWARE\Trend\NOSHOME 9.00", "Directory", "C:\NH9", "AppPath", "C:\NH9\nh.exe", "VERSION", "3", "Modelle", "M", "PathBG", "C:\BG")
        Keys(RegistryHive.CurrentUser, "SOFTWARE\Trend\NOSHOME 11.00", "Directory", "C:\NH11", "AppPath", "C:\NH11\nh.exe", "VERSION", "4", "Modelle", "M11", "Init", "1")
        Dim h As MyFunc.Daten_HomeNos = Ini.StartenHomeNos(9)
        ' For nine the plain key wins over Wow6432Node, the text VERSION becomes the Integer 3,
        ' and absent Parallels, PathMOVS and Init read as "0".
        Assert.Equal({9, True, "C:\NH9", "C:\NH9\nh.exe", 3, "M", "C:\BG", "0", "0", "0"},
                     {h.HNVersion, h.VersionVorhanden, h.Directory, h.AppPath, h.Version, h.Modelle, h.PathBG, h.Parallels, h.PathMOVS, h.Init})
        h = Ini.StartenHomeNos(11)
        ' From eleven the values come from CurrentUser, and the missing PathBG also reads "0".
        Assert.Equal({11, True, "C:\NH11", 4, "M11", "1", "0"}, {h.HNVersion, h.VersionVorhanden, h.Directory, h.Version, h.Modelle, h.Init, h.PathBG})
        ' With no key for ten, the result marks the version as absent.
        Assert.False(CType(Ini.StartenHomeNos(10), MyFunc.Daten_HomeNos).VersionVorhanden)
    End Sub

    <Fact>
    Public Sub HomeNosRegSchreiben_WritesTheRowsOfTheAskedVersionIntoItsKey()
        Keys(LM, "SOFTWARE\Wow6432Node\Trend\NOSHOME 9.00", "Modelle", "alt")
        Keys(RegistryHive.CurrentUser, "SOFTWARE\Trend\NOSHOME 11.00", "Modelle", "alt")
        Dim rows = New List(Of MyFunc.Daten_HomeNos) From {
            New MyFunc.Daten_HomeNos With {.HNVersion = 9, .Modelle = "M9", .Parallels = "1", .PathBG = "C:\BG", .PathKONL = "", .PathKONS = "", .PathMOD2 = "", .PathMODL = "", .PathMODS = "", .PathMOVL = "", .PathMOVS = "C:\MOVS"},
            New MyFunc.Daten_HomeNos With {.HNVersion = 11, .Modelle = "M11", .Parallels = "0", .PathBG = "", .PathKONL = "", .PathKONS = "", .PathMOD2 = "", .PathMODL = "", .PathMODS = "", .PathMOVL = "", .PathMOVS = ""}}
        ' Only the row whose HNVersion matches the asked version is written; for nine it goes to
        ' the Wow6432Node machine key.
        Ini.HomeNosRegSchreiben(rows, 9)
        Assert.Equal({"M9", "C:\MOVS"}, {Value(LM, "SOFTWARE\Wow6432Node\Trend\NOSHOME 9.00", "Modelle"), Value(LM, "SOFTWARE\Wow6432Node\Trend\NOSHOME 9.00", "PathMOVS")})
        Assert.Equal("alt", Value(RegistryHive.CurrentUser, "SOFTWARE\Trend\NOSHOME 11.00", "Modelle"))
        Ini.HomeNosRegSchreiben(rows, 11)
        Assert.Equal("M11", Value(RegistryHive.CurrentUser, "SOFTWARE\Trend\NOSHOME 11.00", "Modelle"))
    End Sub

    <Fact>
    Public Sub Wizzard_Pruefen_WritesTheDefaultMarkersOfAFreshUnregisteredInstall()
        ' With empty hives this is a fresh install: the call answers with thirteen fields joined
        ' by "--##--" and stores markers under the first key.
        Dim fresh = Ini.Wizzard_Pruefen(2, "SOFTWARE\Test\Eins", "SOFTWARE\Test\Zwei", False)
        Assert.Equal("1--##--8--##--9--##--7--##--3--##--4--##--1--##--2--##--2--##--02--##--1651--##--False--##--1", fresh)
        Assert.Equal("5897192658459", Value(LM, "SOFTWARE\Test\Eins", "K1"))
        ' The overwrite changes only the asked version's marker digit; the flag stays False.
        Dim again = Ini.Wizzard_Pruefen(2, "SOFTWARE\Test\Eins", "SOFTWARE\Test\Zwei", True)
        Assert.Equal("1--##--2--##--9--##--7--##--3--##--4--##--1--##--2--##--2--##--02--##--1651--##--False--##--1", again)
    End Sub

    <Fact>
    Public Sub Wizzard_Pruefen_TakesTheSecondBranchWhenItCompletes()
        ' This call writes the first key's values; copying every one of them into the second key
        ' completes it, after which the last field reads 2.
        Ini.Wizzard_Pruefen(3, "SOFTWARE\Test\Eins", "SOFTWARE\Test\Zwei", False)
        Dim first = RegistryKey.OpenBaseKey(LM, RegistryView.Registry64).OpenSubKey("SOFTWARE\Test\Eins")
        Using second = RegistryKey.OpenBaseKey(LM, RegistryView.Registry64).CreateSubKey("SOFTWARE\Test\Zwei")
            For Each name In first.GetValueNames()
                second.SetValue(name, first.GetValue(name))
            Next
        End Using
        Assert.Equal("1--##--8--##--9--##--7--##--3--##--4--##--1--##--2--##--2--##--02--##--1652--##--False--##--2",
                     Ini.Wizzard_Pruefen(3, "SOFTWARE\Test\Eins", "SOFTWARE\Test\Zwei", False))
    End Sub
End Class
