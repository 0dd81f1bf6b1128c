Public Class OknoWyborBazyDanych

    Private _serverAddress As String

    Public ReadOnly Property ServerAddress() As String
        Get
            Return _serverAddress
        End Get
    End Property

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The address only prefills the text box, so ServerAddress stays Nothing until OK accepts
    ''' the text.
    ''' </summary>
    Public Sub New(ByVal serverAddress As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.TextBox1.Text = serverAddress
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        ' Only an empty box is rejected; whitespace-only text is accepted as is.
        If Not String.IsNullOrEmpty(TextBox1.Text) Then
            _serverAddress = TextBox1.Text
            DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show(Me, "Proszę wprowadzić adres serwera bazy danych.", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            DialogResult = Windows.Forms.DialogResult.None
        End If
    End Sub
End Class
