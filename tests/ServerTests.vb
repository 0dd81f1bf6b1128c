''' <summary>
''' Checks how the main window connects to the server given in the settings or in the address
''' dialog, which of its two database buttons it enables from the databases found, and which
''' databases the update list offers.
''' </summary>
Public Class ServerTests
    Inherits FormTest

    ''' <summary>
    ''' Builds an answer for the address dialog that types the given address and presses OK, so one
    ''' answer can be reused or called inside another.
    ''' </summary>
    Private Shared Function Address(ByVal text As String) As Action(Of Form)
        Return Sub(dialog)
                   CType(dialog, OknoWyborBazyDanych).TextBox1.Text = text
                   CType(dialog, OknoWyborBazyDanych).ButtonOk.PerformClick()
               End Sub
    End Function

    <Fact>
    Public Sub StartConnectsAndFollowsTheMatchingDatabases()
        Prefix("Start_")
        Dim window As OknoInstalatora = Start(Yes)
        Assert.Contains("Połączono z serwerem bazy danych", Rows(window))
        Assert.True(window.ButtonNewDataBase.Enabled)
        Assert.False(window.ButtonUpdateDataBase.Enabled)

        ' Databases with the prefix now exist, so a window started afterwards enables update as
        ' well.
        Query("CREATE DATABASE [Start_]", "CREATE DATABASE [Start_1]")
        window = Start(Yes)
        Assert.True(window.ButtonNewDataBase.Enabled)
        Assert.True(window.ButtonUpdateDataBase.Enabled)
    End Sub

    <Fact>
    Public Sub OnlyDatabasesWithOneOfThePrefixesAreListed()
        ' Two prefixes, one holding an apostrophe; Beta_1 matches neither and must not be listed,
        ' and cancelling the list must leave no log behind.
        Setting("nazwa_bazy_danych", "Alfa_", "O'Brien_")
        Query("CREATE DATABASE [Alfa_1]", "CREATE DATABASE [Beta_1]")
        Dim listed() As String = Nothing
        Dim window As OknoInstalatora = Start(Yes, Sub(dialog)
                                                       listed = CType(dialog, OknoAktualizacjaBazy).ListBox1.Items.Cast(Of String)().ToArray()
                                                       dialog.DialogResult = DialogResult.Cancel
                                                   End Sub)
        window.ButtonUpdateDataBase.PerformClick()
        Assert.Equal({"Alfa_1"}, listed)
        Assert.False(File.Exists("Log.txt"))
    End Sub

    <Fact>
    Public Sub ChangeServer()
        Setting("adres_serwera", "")
        Dim afterEmpty As DialogResult
        ' Answers in order: the start warning, the first address change, the second change, and
        ' last the warning that the empty address brings up.
        Dim window As OknoInstalatora = Start(Yes, Address("localhost"), Sub(dialog)
                                                                             Address("")(dialog)
                                                                             afterEmpty = dialog.DialogResult
                                                                             ' Nothing listens on port 1, so this address gets
                                                                             ' past the dialog but the connection fails.
                                                                             Address("localhost,1")(dialog)
                                                                         End Sub, Yes)
        Assert.False(window.ButtonNewDataBase.Enabled)
        window.ButtonChange.PerformClick()
        Assert.Equal("localhost", window.TextBox1.Text)
        Assert.Equal("Połączono z serwerem bazy danych", Rows(window).Last())
        Assert.True(window.ButtonNewDataBase.Enabled)

        ' An empty address is refused with a warning and the dialog stays open for another one.
        window.ButtonChange.PerformClick()
        Assert.Equal("Błąd", Shown.Last())
        Assert.Equal(DialogResult.None, afterEmpty)
        Assert.Equal("Połączenie z serwerem nie powiodło się!", Rows(window).Last())
        Assert.False(window.ButtonNewDataBase.Enabled)
        Assert.False(window.ButtonUpdateDataBase.Enabled)

        ' The answer queue is empty now, so the dialog is cancelled and the address stays as it
        ' was.
        window.ButtonChange.PerformClick()
        Assert.Equal("Adres serwera nie został zmieniony", Rows(window).Last())
    End Sub

    <Fact>
    Public Sub SettingsDisableTheButtons()
        Prefix("Flag_")
        Query("CREATE DATABASE [Flag_]")
        Setting("instalacja", "false")
        Dim window As OknoInstalatora = Start(Yes)
        Assert.False(window.ButtonNewDataBase.Enabled)
        Assert.True(window.ButtonUpdateDataBase.Enabled)

        ' With 'false' only the new-database button is off; with 'tak' both stay off even though
        ' Flag_ exists.
        Setting("instalacja", "tak")
        window = Start(Yes)
        Assert.False(window.ButtonNewDataBase.Enabled)
        Assert.False(window.ButtonUpdateDataBase.Enabled)
    End Sub
End Class
