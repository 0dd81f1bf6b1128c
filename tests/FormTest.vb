''' <summary>
''' Each test works in a new folder that holds the program's settings, script list and scripts, and
''' answers the modal windows that the program opens with the given actions, in order. Each test
''' uses database names of its own on the SQL Server stand-in that the test command starts.
''' </summary>
Public MustInherit Class FormTest
    Implements IDisposable

    Protected Shared ReadOnly Yes As Action(Of Form) = Sub(box) box.DialogResult = DialogResult.Yes
    Protected Shared ReadOnly No As Action(Of Form) = Sub(box) box.DialogResult = DialogResult.No

    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
    ' The captions of the modal windows that were shown.
    Protected ReadOnly Shown As New List(Of String)
    Private ReadOnly answers As New Queue(Of Action(Of Form))
    Private ReadOnly handled As New List(Of Form)
    Private WithEvents timer As New Timer With {.Interval = 50}

    Public Sub New()
        Dim source As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src")
        Directory.CreateDirectory(Path.Combine(Folder, "Skrypty"))
        For Each file As String In Directory.GetFiles(source, "*.xml").Concat(Directory.GetFiles(Path.Combine(source, "Skrypty")))
            IO.File.Copy(file, Path.Combine(Folder, file.Substring(source.Length + 1)))
        Next
        Environment.CurrentDirectory = Folder
        timer.Start()
    End Sub

    Private Sub timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timer.Tick
        For Each window As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If window.Modal AndAlso Not handled.Contains(window) Then
                handled.Add(window)
                Shown.Add(window.Text)
                ' Answered after this handler returns, so that a window the answer opens is answered too.
                If answers.Count > 0 Then window.BeginInvoke(answers.Dequeue(), window) Else window.DialogResult = DialogResult.Cancel
            End If
        Next
    End Sub

    ''' <summary>
    ''' Opens the main window as the program does; the first answer goes to the start warning.
    ''' </summary>
    Protected Function Start(ByVal ParamArray actions() As Action(Of Form)) As OknoInstalatora
        For Each action As Action(Of Form) In actions
            answers.Enqueue(action)
        Next
        Dim window As New OknoInstalatora()
        window.Show()
        Return window
    End Function

    Protected Shared Function Rows(ByVal window As OknoInstalatora) As List(Of String)
        Return window.DataGridView1.Rows.Cast(Of DataGridViewRow)().Select(Function(row) CStr(row.Cells(1).Value)).ToList()
    End Function

    ''' <summary>
    ''' Replaces the nodes of that name in UstawieniaLokalne.xml with one node a value.
    ''' </summary>
    Protected Shared Sub Setting(ByVal name As String, ByVal ParamArray values() As String)
        Dim settings As New XmlDocument
        settings.Load("UstawieniaLokalne.xml")
        For Each node As XmlNode In settings.SelectNodes("ustawienia/" + name)
            settings.DocumentElement.RemoveChild(node)
        Next
        For Each value As String In values
            settings.DocumentElement.AppendChild(settings.CreateElement(name)).InnerText = value
        Next
        settings.Save("UstawieniaLokalne.xml")
    End Sub

    Protected Shared Function Saved(ByVal name As String) As String
        Dim settings As New XmlDocument
        settings.Load("UstawieniaLokalne.xml")
        Return settings.SelectSingleNode("ustawienia/" + name).InnerText
    End Function

    Protected Shared Sub Prefix(ByVal name As String)
        Setting("domyslna_nazwa_bazy_danych", name)
        Setting("nazwa_bazy_danych", name)
    End Sub

    ''' <summary>
    ''' Runs the statements on one connection to the SQL Server stand-in; returns the last one's value.
    ''' </summary>
    Protected Shared Function Query(ByVal ParamArray statements() As String) As Object
        Using connection As New SqlConnection("Server=localhost;Integrated Security=SSPI")
            connection.Open()
            Dim result As Object = Nothing
            For Each statement As String In statements
                result = New SqlCommand(statement, connection).ExecuteScalar()
            Next
            Return result
        End Using
    End Function

    Protected Shared Function DataBases(ByVal pattern As String) As List(Of String)
        Dim names As New List(Of String)
        Using connection As New SqlConnection("Server=localhost;Integrated Security=SSPI")
            connection.Open()
            Dim command As New SqlCommand("SELECT name FROM master..sysdatabases", connection)
            Using reader As SqlDataReader = command.ExecuteReader()
                While reader.Read()
                    If reader.GetString(0) Like pattern Then names.Add(reader.GetString(0))
                End While
            End Using
        End Using
        Return names
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
        For Each window As Form In Application.OpenForms.Cast(Of Form)().ToList()
            window.Dispose()
        Next
        Environment.CurrentDirectory = Path.GetTempPath()
        Directory.Delete(Folder, True)
    End Sub
End Class
