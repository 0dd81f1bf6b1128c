''' <summary>
''' Checks what the main window does on start: the opening warning, reading the settings file and
''' script list, the state of its buttons when either is missing or empty, and the deleting of
''' scripts on close.
''' </summary>
Public Class StartTests
    Inherits FormTest

    <Fact>
    Public Sub WarningAnsweredNoClosesAndYesReadsTheSettings()
        ' Answering No to the start warning leaves the window disposed before Start returns.
        Assert.True(Start(No).IsDisposed)

        Dim window As OknoInstalatora = Start(Yes)
        Assert.False(window.IsDisposed)
        Assert.Equal("localhost", window.TextBox1.Text)
        Assert.NotNull(window.DataGridView1.Rows(0).Cells(0).Value)
    End Sub

    <Fact>
    Public Sub WithoutSettingsBothButtonsAreDisabled()
        File.Delete("UstawieniaLokalne.xml")
        Dim window As OknoInstalatora = Start(Yes)
        Assert.Contains("Nie znaleziono pliku z ustawieniami lokalnymi!", Rows(window))
        Assert.False(window.ButtonNewDataBase.Enabled)
        Assert.False(window.ButtonUpdateDataBase.Enabled)
    End Sub

    <Fact>
    Public Sub WithoutScriptListTheWindowCloses()
        File.Delete("Skrypty.xml")
        Dim rowsAtError As List(Of String) = Nothing
        Dim window As OknoInstalatora = Start(Yes, Sub(box)
                                                       ' The rows are read while the error box is still
                                                       ' open, since the window is disposed once the box is
                                                       ' answered.
                                                       rowsAtError = Rows(CType(box.Owner, OknoInstalatora))
                                                       box.DialogResult = DialogResult.OK
                                                   End Sub)
        Assert.Contains("Nie znaleziono pliku ze skryptami SQL!", rowsAtError)
        Assert.Equal("Błąd", Shown.Last())
        Assert.True(window.IsDisposed)
    End Sub

    <Fact>
    Public Sub EmptyScriptListDisablesBothButtons()
        File.WriteAllText("Skrypty.xml", "<skrypty_SQL />")
        ' The second Yes answers the error box that the empty list brings up.
        Dim window As OknoInstalatora = Start(Yes, Yes)
        Assert.Equal("Błąd", Shown.Last())
        Assert.Contains("Połączono z serwerem bazy danych", Rows(window))
        Assert.False(window.ButtonNewDataBase.Enabled)
        Assert.False(window.ButtonUpdateDataBase.Enabled)
    End Sub

    <Fact>
    Public Sub CloseDeletesTheScriptsBesideTheProgram()
        ' The scripts are put beside the program, not in the test folder, to show that closing
        ' deletes them from there.
        Dim programFolder As String = AppDomain.CurrentDomain.BaseDirectory
        Directory.CreateDirectory(Path.Combine(programFolder, "Skrypty"))
        File.WriteAllText(Path.Combine(programFolder, "Skrypty.xml"), "")
        Dim window As OknoInstalatora = Start(Yes)
        window.ButtonClose.PerformClick()
        Assert.True(window.IsDisposed)
        Assert.False(Directory.Exists(Path.Combine(programFolder, "Skrypty")))
        Assert.False(File.Exists(Path.Combine(programFolder, "Skrypty.xml")))
    End Sub
End Class
