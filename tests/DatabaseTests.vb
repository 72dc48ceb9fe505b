Imports System.Data.SQLite

''' <summary>Models.db, created from the schema that ships with the library.</summary>
Public Class DatabaseTests
    ''' <summary>
    ''' A new instance for each test, as in the category tests.
    ''' </summary>
    Private ReadOnly Ini As New MyFunc.IniFileAccess

    ''' <summary>Runs the SQL on folder/Models.db with the values as @0, @1, … and returns the
    ''' rows, each row's columns joined by "|".</summary>
    Private Shared Function Query(folder As String, sql As String, ParamArray values As Object()) As List(Of String)
        ' System.Data.SQLite creates a missing database file on open by default, which lets
        ' CreateDatabase start from an empty folder.
        Using connection As New SQLiteConnection("Data Source=" & IO.Path.Combine(folder, "Models.db"))
            connection.Open()
            Using command = connection.CreateCommand()
                command.CommandText = sql
                ' Values are bound by position, so the SQL refers to them as @0, @1 and so on.
                For i = 0 To values.Length - 1
                    command.Parameters.AddWithValue("@" & i, values(i))
                Next
                Dim rows As New List(Of String)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        ' Every column goes through ToString, so an empty sbPfad leaves a trailing
                        ' "|", as in "Fluss|\Immobilien\Fluss.3dm|".
                        rows.Add(String.Join("|", Enumerable.Range(0, reader.FieldCount).Select(Function(c) reader(c).ToString())))
                    End While
                End Using
                ' Statements that return no rows, such as CREATE and INSERT, give an empty list.
                Return rows
            End Using
        End Using
    End Function

    Private Shared Sub CreateDatabase(folder As String)
        ' The whole schema script from the test output folder is passed as a single command text.
        Query(folder, IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Models.sql")))
    End Sub

    <Fact>
    Public Sub UmlauteUmbenennen_RenamesRowsFromTheModelIniWhereTheUnpackedCopyWins()
        Using dir As New Folder
            dir.Enter()
            CreateDatabase(dir.Path)
            ' The INI files come first: Mono's path mapping may put the models into their folders.
            dir.Write("RESOURCEN/IMMOBILIEN/BRUECKE.INI", "[FileInfo]", "Name_GER=Steinbrücke")
            ' Turm has an INI in both RESOURCEN and RESOURCEN.UNP. The expected name "Turm neu"
            ' comes from the .UNP copy.
            dir.Write("RESOURCEN/IMMOBILIEN/TURM.INI", "[FileInfo]", "Name_GER=Turm alt")
            dir.Write("RESOURCEN.UNP/IMMOBILIEN/TURM.INI", "[FileInfo]", "Name_GER=Turm neu")
            dir.Write("RESOURCEN/IMMOBILIEN/BRÜCKE_HD(GK3).INI", "[FileInfo]", "Name_GER=Hochbrücke")
            dir.Write("RESOURCEN/Immobilien/Bruecke.3dm", "")
            dir.Write("RESOURCEN/Immobilien/Turm.3dm", "")
            dir.Write("RESOURCEN.unp/Immobilien/Turm.3dm", "")
            dir.Write("RESOURCEN/Immobilien/Brücke_HD(GK3).3dm", "")
            ' Müll and Fluss have no INI file and keep their names. "Alt" differs from the Bruecke
            ' row only in ASCII case.
            For Each row In {"Brücke|\Immobilien\Bruecke.3dm", "Turm 90°|\Immobilien\Turm.3dm", "Müll|\Immobilien\Muell.3dm",
                             "Alt|\IMMOBILIEN\BRUECKE.3dm", "Fluss|\Immobilien\Fluss.3dm", "Brücke_HD(GK3)|\Immobilien\BrÃ¼cke_HD(GK3).3dm"}
                ' Every row starts with an empty sbPfad.
                Query(dir.Path, "INSERT INTO DB_KAT (sName, sPath, sbPfad) VALUES (@0, @1, '')", row.Split("|"c))
            Next
            ' Afterwards only the last row has a non-empty sbPfad; every other row keeps an empty
            ' one.
            Ini.UmlauteUmbenennen(dir.Path, ".\RESOURCEN")
            ' The stored path is a LIKE pattern, so the row that differs only in ASCII case is renamed too.
            Assert.Equal({"Steinbrücke|\Immobilien\Bruecke.3dm|", "Turm neu|\Immobilien\Turm.3dm|", "Müll|\Immobilien\Muell.3dm|",
                          "Steinbrücke|\IMMOBILIEN\BRUECKE.3dm|", "Fluss|\Immobilien\Fluss.3dm|",
                          "Hochbrücke|\Immobilien\Brücke_HD(GK3).3dm|\IMMOBILIEN\BRÃ¼CKE_HD(GK3).INI"},
                         Query(dir.Path, "SELECT sName, sPath, sbPfad FROM DB_KAT ORDER BY rowid"))
        End Using
    End Sub

    ''' <summary>
    ''' Builds the record for subsection id under the Trucks_00 header. The id is formatted with two
    ''' digits, so 3 gives "Trucks_03" for both the full name and the filter section.
    ''' </summary>
    Private Shared Function Entry(file As String, id As Integer, name As String, ParamArray icons As String()) As MyFunc.IniFileAccess.Datensatz
        Return New MyFunc.IniFileAccess.Datensatz With {
            .A_INF_Path = file, .H_Kompletter_Name = "Trucks_00", .H_Name_GER = "Lastwagen", .H_IconID = 5,
            .D_Name = "Trucks_", .D_ID = id, .D_Kompletter_Name = "Trucks_" & id.ToString("00"), .D_FilterSection = "Trucks_" & id.ToString("00"),
            .D_Name_GER = name, .D_ScanPath = New List(Of String) From {"\" & name}, .D_Types = New List(Of String) From {"24"}, .D_Icons = icons.ToList()}
    End Function

    <Fact>
    Public Sub INI_Neu_Schreiben_RemovesTheEntryAndRenumbersTheLaterOnes()
        Using dir As New Folder
            CreateDatabase(dir.Path)
            Dim file = dir.Write("Trucks.inf", "[Trucks_00]", "Name_GER=alt")
            ' The Busse record belongs to another file but also has id 2. Pritsche is the only
            ' record with icons.
            Dim list As New List(Of MyFunc.IniFileAccess.Datensatz) From {
                Entry(file, 1, "Kipper"), Entry(dir.Path & "/Busse.inf", 2, "Reisebus"), Entry(file, 2, "Tanker"), Entry(file, 3, "Pritsche", "1", "2"), Entry(file, 4, "Kran")}
            For Each table In {"DB_KAT", "Models"}
                ' Both tables get rows for sections 01, 03 and 04; none refers to Tanker's 02.
                Query(dir.Path, $"INSERT INTO {table} (sPath, sSection) VALUES ('Trucks_01', 'Trucks_01'), ('Trucks_03', 'Trucks_03'), ('Trucks_04', 'Trucks_04')")
            Next
            ' With mode "X" nothing changes: the list keeps five records and the file is
            ' untouched.
            Ini.INI_Neu_Schreiben(file, "X", dir.Path, "Tanker", list)
            Assert.Equal(5, list.Count)
            Assert.Equal({"[Trucks_00]", "Name_GER=alt"}, IO.File.ReadAllLines(file))

            Ini.INI_Neu_Schreiben(file, "L", dir.Path, "Tanker", list)
            ' Mode "L" drops Tanker, and only later records of the same file move down: Pritsche
            ' goes from 3 to 2 and Kran from 4 to 3. Busse keeps id 2.
            Assert.Equal({"Kipper 1 Trucks_01", "Reisebus 2 Trucks_02", "Pritsche 2 Trucks_02", "Kran 3 Trucks_03"}, list.Select(Function(d) $"{d.D_Name_GER} {d.D_ID} {d.D_FilterSection}"))
            ' The file is rewritten from the records, so the header name "Lastwagen" replaces
            ' "alt".
            Assert.Equal({"Lastwagen", "Kipper", "Pritsche", "Kran", "Trucks_"}, Ini.INF_Lesen(file, "DE"))
            Assert.Equal({"Pritsche", "Trucks_02", "24", "\Pritsche", ""}, Ini.ScanPath(file, "Trucks_02").Take(5))
            ' Pritsche's icons are written under an Icons key in its new section.
            Assert.Equal({"1", "2"}, Ini.INF_Lesen_Einzelnen_Wert(file, 2, "Trucks_", "Icons", False))
            Assert.Equal("5", Ini.INF_Icon_Lesen(file, ""))
            For Each table In {"DB_KAT", "Models"}
                ' sSection is renumbered (03→02, 04→03) while sPath keeps the old value; row 01 is
                ' unchanged.
                Assert.Equal({"Trucks_01|Trucks_01", "Trucks_03|Trucks_02", "Trucks_04|Trucks_03"}, Query(dir.Path, $"SELECT sPath, sSection FROM {table} ORDER BY rowid"))
            Next
        End Using
    End Sub
End Class
