' Installs or updates a SQL Server database by running a configured list of script files through
' the sqlcmd tool. On load it reads the server address and name prefixes from a local XML settings
' file and the ordered script list from a second XML file. It then connects with Windows
' authentication and collects the existing databases whose names start with any prefix. That list
' feeds two paths: the new-database path picks a free name, and the update path lets the user
' choose an existing one. Both paths save the server address back to the settings and then call
' ExecuteSqlScripts. Button state is derived from isProblem, isEmpty and the two enable flags read
' in the constructor.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.IO
Imports System.Collections.Generic
Public Partial Class OknoInstalatora

    Private prefix As String 'Prefiks bazy danych np PROJEKT_
    ''' <summary>
    ''' Name prefixes used to filter the server's databases, filled on load from every
    ''' nazwa_bazy_danych node; when there are none it falls back to the single default prefix.
    ''' </summary>
    Private prefixes As New List(Of String)
    ''' <summary>
    ''' Script file names in the order they appear in the script XML; ExecuteSqlScripts runs them in
    ''' that order from the Skrypty folder.
    ''' </summary>
    Private sqlFilesList As ArrayList
    ''' <summary>
    ''' Database names from the last successful connection; ButtonNewDataBase_Click appends the name
    ''' it chooses.
    ''' </summary>
    Private dataBases As ArrayList
    Private sqlConnection As New SqlConnection
    Private serverAddress As String
    Private databaseName As String
    ''' <summary>
    ''' True when the last listing returned no matching database, which keeps the update button
    ''' disabled.
    ''' </summary>
    Private isEmpty As Boolean = False
    Private statusInfoImage As Image
    Private statusOkImage As Image
    Private statusFailImage As Image
    Private statusUnknownImage As Image
    Private isUpdateEnabled As Boolean = True
    Private isInstallEnabled As Boolean = True
    ''' <summary>
    ''' Set when the last connection attempt failed; while it is set both action buttons are
    ''' disabled whatever the other flags say.
    ''' </summary>
    Private isProblem As Boolean = False

    Private thread As System.Threading.Thread

    Sub New()

        ' To wywołanie jest wymagane przez projektanta.
        InitializeComponent()
        ' A missing image resource is ignored, leaving the matching field Nothing.
        Try
            statusFailImage = My.Resources.statusFail
            statusInfoImage = My.Resources.statusInfo
            statusOkImage = My.Resources.statusOk
            statusUnknownImage = My.Resources.statusUnknown
        Catch ex As Exception
        End Try

        ' Missing nodes or text that is not a boolean keep both buttons disabled, also once
        ' connected.
        Try
            Dim settingsDoc As New Xml.XmlDocument
            settingsDoc.Load("UstawieniaLokalne.xml")
            Me.isInstallEnabled = Convert.ToBoolean(settingsDoc.SelectSingleNode("ustawienia/instalacja").InnerText)
            Me.isUpdateEnabled = Convert.ToBoolean(settingsDoc.SelectSingleNode("ustawienia/aktualizacja").InnerText)
        Catch ex As Exception
            Me.isInstallEnabled = False
            Me.isUpdateEnabled = False
        End Try

    End Sub

    ''' <summary>
    ''' Applies the flags to the two action buttons. For example, isProblem False, isEmpty True and
    ''' both enable flags True leave install enabled and update disabled.
    ''' </summary>
    Private Sub ChangeStateButton()
        If Not Me.isProblem Then
            If Not Me.isEmpty Then
                ButtonUpdateDataBase.Enabled = Me.isUpdateEnabled
            Else
                ButtonUpdateDataBase.Enabled = False
            End If
            ButtonNewDataBase.Enabled = Me.isInstallEnabled
        Else
            Me.ButtonUpdateDataBase.Enabled = False
            Me.ButtonNewDataBase.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Opens the server picker seeded with the current address. Only OK stores the new address,
    ''' shows it in TextBox1 and reconnects, returning the connection result. Cancel and Abort log
    ''' an info row and leave the address unchanged, and any other result returns False silently.
    ''' </summary>
    Private Function ShowDatabaseSelectWindow() As Boolean
        Dim databaseSelect As New OknoWyborBazyDanych(Me.serverAddress)

        Select Case databaseSelect.ShowDialog(Me)
            Case Windows.Forms.DialogResult.OK
                serverAddress = databaseSelect.ServerAddress
                TextBox1.Text = serverAddress
                If Me.ConnectToDataBase() Then
                    Return True
                Else
                    Return False
                End If

            Case Windows.Forms.DialogResult.Cancel
                WriteMessage("Adres serwera nie został zmieniony", EStatus.INFO, -1)
                Return False
            Case Windows.Forms.DialogResult.Abort
                WriteMessage("Adres serwera nie został zmieniony", EStatus.INFO, -1)
                Return False
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' ORs one LIKE clause per prefix and doubles single quotes so a prefix cannot end the string
    ''' literal. For prefixes A_ and B' the condition becomes name LIKE 'A_%' or name LIKE 'B''%'.
    ''' With an empty list the text ends at WHERE, which the server rejects as a SqlException in
    ''' ConnectToDataBase.
    ''' </summary>
    Public Function PrepareDatabaseListQuery() As String
        Dim isFirstPrefix As Boolean = True
        Dim actualQuery As String = "SELECT name FROM master..sysdatabases WHERE "

        For Each actualPrefix As String In prefixes
            If (isFirstPrefix) Then
                actualQuery += "name LIKE '" & Replace(actualPrefix, "'", "''") & "%'"
                isFirstPrefix = False
            Else
                actualQuery += " or name LIKE '" & Replace(actualPrefix, "'", "''") & "%'"
            End If
        Next

        Return actualQuery
    End Function

    ''' <summary>
    ''' Opens a fresh connection with integrated Windows security, then reads the matching database
    ''' names into dataBases and sets isEmpty. Argument, invalid-operation and SQL errors are
    ''' logged, set isProblem and return False; other exception types propagate to the caller.
    ''' </summary>
    Private Function ConnectToDataBase() As Boolean
        ' Cleared first so that a success after an earlier failure re-enables the buttons through
        ' ChangeStateButton.
        Me.isProblem = False
        WriteMessage("Adres serwera bazy danych: " + Me.serverAddress, EStatus.INFO, -1)
        WriteMessage("Trwa łączenie serwerem bazy danych", EStatus.INFO, -1)
        ToolStripStatusLabel1.Text = "Łączenie..."
        ' Repaints now because the connection attempt blocks the UI thread, so the status text
        ' would otherwise not appear until it finishes.
        Me.Refresh()

        Try
            ' The connection string can only be changed while the connection is closed, and
            ' closing an already closed connection is allowed, so the first call needs no check.
            sqlConnection.Close()
            ' A malformed address surfaces as an ArgumentException, reported as an invalid server
            ' name.
            sqlConnection.ConnectionString = "Server=" + serverAddress + ";Persist Security Info=False;Integrated Security=SSPI"
            sqlConnection.Open()

            WriteMessage("Połączono z serwerem bazy danych", EStatus.OK, -1)

            Dim newCommand As SqlCommand = sqlConnection.CreateCommand

            newCommand.CommandText = PrepareDatabaseListQuery()

            Dim reader As SqlDataReader = newCommand.ExecuteReader()

            ' Rebuilt on every successful connection, so names from a previously selected server
            ' do not remain.
            dataBases = New ArrayList
            While reader.Read
                dataBases.Add(reader.GetString(0))
            End While
            reader.Close()

            If dataBases.Count = 0 Then
                Me.isEmpty = True
                ButtonUpdateDataBase.Enabled = False
            Else
                Me.isEmpty = False
            End If

            ToolStripStatusLabel1.Text = "Połączono"
            ChangeStateButton()
            Return True
        Catch ex1 As ArgumentException
            WriteMessage("Nazwa serwera jest nieprawidłowa!", EStatus.FAIL, -1)
            ToolStripStatusLabel1.Text = "Połączenie nie powiodło się"
        Catch ex As InvalidOperationException
            WriteMessage("Połączenie z serwerem nie powiodło się!", EStatus.FAIL, -1)
            ToolStripStatusLabel1.Text = "Połączenie nie powiodło się"
        Catch ex2 As SqlException
            WriteMessage("Połączenie z serwerem nie powiodło się!", EStatus.FAIL, -1)
            ToolStripStatusLabel1.Text = "Połączenie nie powiodło się"
        End Try

        ' Reached only through one of the caught exceptions, since success returns earlier.
        Me.isProblem = True
        ChangeStateButton()
        Return False
    End Function

    ''' <summary>
    ''' Adds a grid row with the status icon and text, then shows or hides the progress bar. Rows
    ''' are added only when called on the grid's own thread; otherwise the text is dropped but the
    ''' progress bar is still set. A progress of -1 hides the bar, and 0 or more shows it at that
    ''' value.
    ''' </summary>
    Private Sub WriteMessage(ByVal text As String, ByVal status As EStatus, ByVal progress As Int16)
        Select Case status
            Case EStatus.OK
                If Not DataGridView1.InvokeRequired Then
                    DataGridView1.Rows.Add(statusOkImage, text)
                End If

            Case EStatus.FAIL
                If Not DataGridView1.InvokeRequired Then
                    DataGridView1.Rows.Add(statusFailImage, text)
                End If

            Case EStatus.UNKNOWN
                If Not DataGridView1.InvokeRequired Then
                    DataGridView1.Rows.Add(statusUnknownImage, text)
                End If
            Case EStatus.INFO
                If Not DataGridView1.InvokeRequired Then
                    DataGridView1.Rows.Add(statusInfoImage, text)
                End If

        End Select

        If progress >= 0 Then
            ToolStripProgressBar1.Visible = True
            ToolStripProgressBar1.Value = progress
            Me.Refresh()
        Else
            ToolStripProgressBar1.Visible = False
            Me.Refresh()
        End If


    End Sub

    ''' <summary>
    ''' Sets both buttons without touching the flags, so a later ChangeStateButton call can still
    ''' re-enable them.
    ''' </summary>
    Private Sub ChangeControlsEnabled(ByVal status As Boolean)
        Me.ButtonNewDataBase.Enabled = status
        Me.ButtonUpdateDataBase.Enabled = status
    End Sub

    ''' <summary>
    ''' Runs each listed script in order with sqlcmd against serverAddress, passing databaseName as
    ''' the sqlcmd variable nazwa_bazy. Each script's output is appended to Log.txt under a
    ''' timestamped banner. The run stops at the first failure and returns False, and returns True
    ''' after all scripts succeed. Progress after zero-based script i of n is (i+1)/n*100, so the
    ''' second of three scripts gives 67.
    ''' </summary>
    Public Function ExecuteSqlScripts() As Boolean
        ' The True argument appends to Log.txt in the working directory instead of overwriting it.
        Dim log As TextWriter = New StreamWriter("Log.txt", True, System.Text.Encoding.UTF8)
        log.Write("***************************************************************************" + Environment.NewLine)
        log.Write("****------------------------" + DateTime.Now.ToString + "------------------------****" + Environment.NewLine)
        log.Write("***************************************************************************" + Environment.NewLine)

        WriteMessage("Instalacja skryptów bazy danych", EStatus.INFO, 0)
        Dim actSqlFileName As String = ""
        Try
            For i As Int16 = 0 To sqlFilesList.Count - 1
                actSqlFileName = CStr(sqlFilesList.Item(i))

                ' Double quotes are removed from the server address so it stays inside its quoted
                ' argument; the script path is relative to the Skrypty folder in the working
                ' directory.
                Dim arguments As String = "-S """ + Replace(serverAddress, """", "") + """ -i """ + Path.Combine("Skrypty", actSqlFileName) + """ -v nazwa_bazy=""" + databaseName + """"
                Dim sqlcmd As New ProcessStartInfo("sqlcmd", arguments)
                sqlcmd.RedirectStandardOutput = True
                sqlcmd.UseShellExecute = False
                sqlcmd.RedirectStandardInput = True
                Dim proc As Process = Process.Start(sqlcmd)

                ' Output is read to the end before WaitForExit, so the child cannot block on a
                ' full output pipe while this process waits for it.
                Dim output = proc.StandardOutput.ReadToEnd()

                log.Write("---------------------------------------------------------------------------" + Environment.NewLine)
                log.Write("Instalacja skryptu: " + actSqlFileName + Environment.NewLine)
                log.Write(output)

                proc.WaitForExit()

                ' Failure is either a nonzero exit code or certain words in the output, because
                ' sqlcmd can print SQL errors, lines starting with Msg, while still exiting with
                ' 0.
                If (proc.ExitCode <> 0) Or output.Contains("Insert Error") Or output.Contains("cannot") Or output.Contains("Msg") Then
                    proc.Close()
                    log.Write("Instalacja skryptu: " + actSqlFileName + " zakończyła się niepowodzeniem" + Environment.NewLine)
                    log.Write("---------------------------------------------------------------------------" + Environment.NewLine)
                    log.Close()
                    WriteMessage("Instalacja skryptu: " + actSqlFileName + " zakończyła się niepowodzeniem", EStatus.FAIL, -1)
                    Return False
                Else
                    proc.Close()
                    WriteMessage("Instalacja skryptu: " + actSqlFileName + " zakończyła się powodzeniem", EStatus.OK, CInt((i + 1) / sqlFilesList.Count * 100))
                End If
            Next
        Catch ex As Exception
            ' Any exception, for example sqlcmd not being found, is logged against the script
            ' being processed and ends the run with False.
            log.Write("Instalacja skryptu: " + actSqlFileName + " zakończyła się niepowodzeniem" + Environment.NewLine)
            log.Write("---------------------------------------------------------------------------" + Environment.NewLine)
            WriteMessage("Instalacja skryptu: " + actSqlFileName + " zakończyła się niepowodzeniem", EStatus.FAIL, -1)
            log.Close()
            Return False
        End Try

        log.Close()
        WriteMessage("Instalacja skryptów bazy danych zakończyła się powodzeniem", EStatus.OK, -1)
        Return True
    End Function

    Private Sub ButtonChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonChange.Click
        Me.ShowDatabaseSelectWindow()
    End Sub

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        Close()
    End Sub

    Private Sub ButtonNewDataBase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNewDataBase.Click
        ' Uses the bare prefix if no database has that name; otherwise tries the prefix plus 1, 2
        ' and so on until a name is free. For example, with prefix P_ and existing P_ and P_1, the
        ' new name is P_2.
        If dataBases.Count = 0 Or Not dataBases.Contains(prefix) Then
            databaseName = prefix
        Else
            Dim number As Int16 = 1
            Dim flag As Boolean = True
            While (flag)
                If Not dataBases.Contains(prefix + number.ToString()) Then
                    databaseName = prefix + number.ToString
                    flag = False
                End If
                number += 1
            End While

        End If


        WriteMessage("Instalacja nowej bazy danych:" + databaseName, EStatus.INFO, -1)

        ' Recorded so that another install in the same session picks the next number without
        ' reconnecting.
        dataBases.Add(databaseName)

        ' Saves the server used for the install as the start-up address; if the file or the node
        ' is missing, the exception escapes this handler before any script runs.
        Dim settingsDoc As New Xml.XmlDocument
        settingsDoc.Load("UstawieniaLokalne.xml")
        settingsDoc.SelectSingleNode("ustawienia/adres_serwera").InnerText = serverAddress
        settingsDoc.Save("UstawieniaLokalne.xml")
        ' The result is not checked here; success or failure is reported only through the message
        ' rows.
        Me.ExecuteSqlScripts()
    End Sub

    Private Sub ButtonUpdateDataBase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUpdateDataBase.Click
        ' The dialog receives the matching database names and, on OK, supplies the chosen one
        ' through DataBaseName.
        Dim dialogWindow As New OknoAktualizacjaBazy(dataBases)
        If dialogWindow.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            databaseName = dialogWindow.DataBaseName
            WriteMessage("Aktualizacja bazy danych:" + databaseName, EStatus.INFO, -1)

            Dim settingsDoc As New Xml.XmlDocument
            settingsDoc.Load("UstawieniaLokalne.xml")
            settingsDoc.SelectSingleNode("ustawienia/adres_serwera").InnerText = serverAddress
            settingsDoc.Save("UstawieniaLokalne.xml")
            Me.ExecuteSqlScripts()
        End If

    End Sub

    Private Sub DataGridView1_RowsAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles DataGridView1.RowsAdded

    End Sub


    ''' <summary>
    ''' Deletes the Skrypty folder with its contents and the Skrypty.xml file next to the
    ''' executable, ignoring any error such as either one being absent.
    ''' </summary>
    Private Sub OknoInstalatora_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            Dim directory As New IO.DirectoryInfo(IO.Path.Combine(My.Application.Info.DirectoryPath, "Skrypty"))
            directory.Delete(True)
        Catch ex As Exception

        End Try

        Try
            Dim directory As New IO.DirectoryInfo(My.Application.Info.DirectoryPath)
            Dim files As IO.FileInfo() = directory.GetFiles("Skrypty.xml")

            For i As Int16 = 0 To files.Length - 1
                files(i).Delete()
            Next
        Catch ex As Exception

        End Try


    End Sub


    ''' <summary>
    ''' Runs at start-up. The user must accept a data-loss warning, then the settings give the
    ''' address and prefixes, the script file gives the ordered list, and a connection is attempted
    ''' if an address is known.
    ''' </summary>
    Private Sub OknoInstalatora_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If MessageBox.Show(Me, "Działanie programu może spowodować utratę danych. Przed uruchomieniem programu proszę zrobić kopię zapasową bazy danych!" + vbNewLine + "Czy chcesz kontynuować?", "Instalator bazy danych", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
            Me.Close()
            Exit Sub
        End If

        'Odczytanie pliku ustawień lokalnych
        Dim settingsDoc As New Xml.XmlDocument
        Try
            Dim i As Int32
            settingsDoc.Load("UstawieniaLokalne.xml")
            serverAddress = settingsDoc.SelectSingleNode("ustawienia/adres_serwera").InnerText
            Me.TextBox1.Text = serverAddress

            prefix = settingsDoc.SelectSingleNode("ustawienia/domyslna_nazwa_bazy_danych").InnerText
            Dim prefixesNodes As Xml.XmlNodeList = settingsDoc.SelectNodes("ustawienia/nazwa_bazy_danych")
            For i = 0 To prefixesNodes.Count - 1
                prefixes.Add(prefixesNodes.Item(i).InnerText)
            Next

            If prefixes.Count = 0 Then
                prefixes.Add(prefix)
            End If

        Catch ex1 As System.IO.FileNotFoundException
            WriteMessage("Nie znaleziono pliku z ustawieniami lokalnymi!", EStatus.FAIL, -1)
            prefix = ""
            ' Without the settings file serverAddress stays unset, so no connection is attempted
            ' below and the buttons stay disabled.
            ChangeControlsEnabled(False)
        Catch ex As Exception
            ' Any other settings problem, such as a missing node, is only logged; loading
            ' continues with the fields set before the failure.
            WriteMessage(ex.Message, EStatus.FAIL, -1)
        End Try

        Dim sqlList As Xml.XmlNodeList
        Try
            ' The same XmlDocument is reused; Load replaces the settings content with the script
            ' list.
            settingsDoc.Load("Skrypty.xml")
            sqlList = settingsDoc.SelectNodes("skrypty_SQL/plik_skryptu")
            ' With an empty script list the buttons are disabled, also once connected, but loading
            ' continues.
            If sqlList.Count < 1 Then
                MessageBox.Show(Me, "Plik konfiguracyny nie zawiera żadnych skryptów do instalacji! Program nie może kontynuować działania!", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ChangeControlsEnabled(False)
                Me.isInstallEnabled = False
                Me.isUpdateEnabled = False
            End If



            ' Names are kept in file order, which is the order ExecuteSqlScripts runs them.
            sqlFilesList = New ArrayList
            For i As Int16 = 0 To sqlList.Count - 1
                sqlFilesList.Add(sqlList.Item(i).InnerText)
            Next

            ' Connects on start only when the settings hold an address. Otherwise the buttons stay
            ' disabled until the user picks one with the change button.
            If Not String.IsNullOrEmpty(Me.serverAddress) Then
                Me.ConnectToDataBase()
            End If
        Catch ex2 As System.IO.FileNotFoundException
            WriteMessage("Nie znaleziono pliku ze skryptami SQL!", EStatus.FAIL, -1)
            prefix = ""
            ChangeControlsEnabled(False)
            MessageBox.Show(Me, "Nie znaleziono pliku konfiguracyjnego: Skrypty.sql" + vbNewLine + " Instalacja nie może być kontynuowana!", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' A missing script list ends the program after the error dialog.
            Me.Close()
        Catch ex As Exception
            WriteMessage(ex.Message, EStatus.FAIL, -1)
        End Try

    End Sub
End Class
