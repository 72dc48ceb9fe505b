''' <summary>A model's INI file beside its .3dm. The jobs upper-case the path, so the files are
''' laid out in upper case below a working folder.</summary>
Public Class ModelIniTests
    Private ReadOnly Ini As New MyFunc.IniFileAccess

    <Fact>
    Public Sub IniModellBeschreibung_WritesAndReadsTheFileInfo()
        Using dir As New Folder
            dir.Enter()
            ' The INI is found beside the .3dm under the upper-cased path, so "Modelle\Lok.3dm"
            ' reaches MODELLE\LOK.INI.
            dir.Write("MODELLE/LOK.INI", "[FileInfo]", "Name_GER=""Lok""", "PdfDoc_GER=lok.pdf", "Creator_Model=Anna", "Deployment_Start=1990", "Deployment_End=2000")
            Assert.Equal("Ok", Ini.IniModellSchreiben_Beschreibung("Modelle\Lok.3dm", "Neu"))
            ' The parts are Name_GER without its quotes, the description just written, PdfDoc_GER,
            ' Creator_Model, Deployment_Start, Deployment_End and the INI path, joined by "-##-".
            Assert.Equal("Lok-##-Neu-##-lok.pdf-##-Anna-##-1990-##-2000-##-MODELLE\LOK.INI", Ini.IniModellLesen_Beschreibung("Modelle\Lok.3dm"))
        End Using
    End Sub

    <Fact>
    Public Sub INI_Modell_Lesen_GivesTenFieldsAndFallsBackToTheUnpackedResources()
        Using dir As New Folder
            dir.Enter()
            dir.Write("EEP/RESOURCEN/LOK.INI", "[FileInfo]", "Name_GER=Lok", "Country=DE", "Generation=3", "Icon=2")
            dir.Write("EEP/RESOURCEN.UNP/WAGEN.INI", "[FileInfo]", "Name_GER=Wagen", "Deployment_End=1999")
            ' Each key has a fixed slot and absent keys read as empty strings. Here Name_GER is
            ' first, Country fourth, Generation seventh, Deployment_End ninth and Icon tenth.
            ' WAGEN.INI exists only under RESOURCEN.UNP yet is found from the Resourcen path.
            Assert.Equal({"Lok", "", "", "DE", "", "", "3", "", "", "2"}, Ini.INI_Modell_Lesen(".\EEP\Resourcen\Lok.3dm"))
            Assert.Equal({"Wagen", "", "", "", "", "", "", "", "1999", ""}, Ini.INI_Modell_Lesen(".\EEP\Resourcen\Wagen.3dm"))
        End Using
    End Sub

    <Fact>
    Public Sub INI_Modell_Achse_ListsTheAxesAndDeletesThroughNothing()
        Using dir As New Folder
            dir.Enter()
            Dim file = dir.Write("KRAN.INI", "[FileInfo]", "Name_GER=Kran")
            Ini.INI_Modell_Achse_Schreiben("KRAN.INI", "MovAxis1_GER", "Tuer")
            Ini.INI_Modell_Achse_Schreiben("KRAN.INI", "MovAxis3_GER", "Ausleger")
            Assert.Equal({"1-#-Tuer", "3-#-Ausleger"}, Ini.INI_Modell_Achse_Lesen("Kran.3dm"))
            ' Writing Nothing removes MovAxis1_GER, so only axis 3 remains, read back as number
            ' and name joined by "-#-".
            Ini.INI_Modell_Achse_Schreiben("KRAN.INI", "MovAxis1_GER", Nothing)
            Assert.Equal({"3-#-Ausleger"}, Ini.INI_Modell_Achse_Lesen("Kran.3dm"))
        End Using
    End Sub
End Class
