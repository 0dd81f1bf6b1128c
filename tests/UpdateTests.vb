''' <summary>
''' Checks the update path: the list of databases with the prefix, running the scripts only on the
''' one chosen, and refusing OK when nothing is chosen.
''' </summary>
Public Class UpdateTests
    Inherits FormTest

    <Fact>
    Public Sub UpdateRunsTheScriptsOnTheChosenDatabase()
        Prefix("Update_")
        Dim window As OknoInstalatora = Start(Yes)
        window.ButtonNewDataBase.PerformClick()
        ' Two installs give Update_ and Update_1, each with one row in wersja.
        window.ButtonNewDataBase.PerformClick()

        Dim listed() As String = Nothing
        window = Start(Yes, Sub(dialog)
                                Dim update As OknoAktualizacjaBazy = CType(dialog, OknoAktualizacjaBazy)
                                listed = update.ListBox1.Items.Cast(Of String)().ToArray()
                                update.ListBox1.SelectedItem = "Update_1"
                                update.ButtonOk.PerformClick()
                            End Sub)
        ' Cleared after start so that the update is seen to write the address back.
        Setting("adres_serwera", "")
        window.ButtonUpdateDataBase.PerformClick()
        Assert.Equal({"Update_", "Update_1"}, listed)
        Assert.Contains("Aktualizacja bazy danych:Update_1", Rows(window))
        Assert.Equal("Instalacja skryptów bazy danych zakończyła się powodzeniem", Rows(window).Last())
        ' The scripts ran a second time only on Update_1, so its wersja has two rows while Update_
        ' keeps one.
        Assert.Equal(2L, Query("USE [Update_1]", "SELECT COUNT(*) FROM wersja"))
        Assert.Equal(1L, Query("USE [Update_]", "SELECT COUNT(*) FROM wersja"))
        Assert.Equal("localhost", Saved("adres_serwera"))
    End Sub

    <Fact>
    Public Sub OkWithNothingChosenIsRefused()
        Prefix("Refused_")
        Query("CREATE DATABASE [Refused_]")
        Dim afterNothing As DialogResult
        Dim window As OknoInstalatora = Start(Yes, Sub(dialog)
                                                       CType(dialog, OknoAktualizacjaBazy).ButtonOk.PerformClick()
                                                       afterNothing = dialog.DialogResult
                                                       ' Cancelling after the refused OK closes the list;
                                                       ' the later Yes answers the warning that the refused
                                                       ' OK showed.
                                                       dialog.DialogResult = DialogResult.Cancel
                                                   End Sub, Yes)
        window.ButtonUpdateDataBase.PerformClick()
        Assert.Equal("Błąd", Shown.Last())
        Assert.Equal(DialogResult.None, afterNothing)
        Assert.DoesNotContain("Aktualizacja bazy danych:", String.Join("", Rows(window)))
        Assert.False(File.Exists("Log.txt"))
    End Sub
End Class
