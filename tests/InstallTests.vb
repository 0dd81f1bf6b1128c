''' <summary>
''' Drives the new-database button against the test server: a successful run creates databases named
''' from the prefix, fills the wersja table, writes Log.txt and saves the server address, while a
''' failing script stops the run.
''' </summary>
Public Class InstallTests
    Inherits FormTest

    <Fact>
    Public Sub InstallCreatesTheFirstFreeDatabase()
        Prefix("Install_")
        Dim window As OknoInstalatora = Start(Yes)
        ' Cleared only after the window has read its settings, so the later check shows that
        ' installing writes the address in use back to the file.
        Setting("adres_serwera", "")
        window.ButtonNewDataBase.PerformClick()
        Assert.Equal("Instalacja skryptów bazy danych zakończyła się powodzeniem", Rows(window).Last())
        Assert.Equal(1L, Query("USE [Install_]", "SELECT COUNT(*) FROM wersja"))
        Assert.Equal("localhost", Saved("adres_serwera"))
        Assert.Contains("Instalacja skryptu: 02_wersja.sql", File.ReadAllText("Log.txt"))

        window.ButtonNewDataBase.PerformClick()
        window.ButtonNewDataBase.PerformClick()
        ' Each click takes the next free name: the bare prefix first, then the prefix with 1 and
        ' then with 2.
        Assert.Contains("Instalacja nowej bazy danych:Install_2", Rows(window))
        Assert.Equal({"Install_", "Install_1", "Install_2"}, DataBases("Install_*"))
    End Sub

    <Fact>
    Public Sub FirstFailingScriptStopsTheRun()
        Prefix("Fail_")
        File.WriteAllText(Path.Combine("Skrypty", "blad.sql"), "SELECT numer FROM brak")
        File.WriteAllText("Skrypty.xml", "<skrypty_SQL><plik_skryptu>blad.sql</plik_skryptu><plik_skryptu>01_baza.sql</plik_skryptu></skrypty_SQL>")
        Dim window As OknoInstalatora = Start(Yes)
        window.ButtonNewDataBase.PerformClick()
        Assert.Equal("Instalacja skryptu: blad.sql zakończyła się niepowodzeniem", Rows(window).Last())
        Assert.Contains("Invalid object name 'brak'.", File.ReadAllText("Log.txt"))
        Assert.Empty(DataBases("Fail_*"))
    End Sub
End Class
