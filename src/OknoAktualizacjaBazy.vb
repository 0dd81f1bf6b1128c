Public Class OknoAktualizacjaBazy

    Private _dataBaseName As String

    Public ReadOnly Property DataBaseName() As String
        Get
            Return _dataBaseName
        End Get
    End Property

    ''' <summary>
    ''' Lists the found databases; DataBaseName stays Nothing until OK accepts the chosen one.
    ''' </summary>
    Public Sub New(ByVal dataBases As ArrayList)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.ListBox1.Items.AddRange(dataBases.ToArray())
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        If ListBox1.SelectedItem IsNot Nothing Then
            _dataBaseName = CStr(ListBox1.SelectedItem)
            DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show(Me, "Proszę wybrać bazę danych do aktualizacji.", "Błąd", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            DialogResult = Windows.Forms.DialogResult.None
        End If
    End Sub
End Class
