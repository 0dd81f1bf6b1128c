<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OknoInstalatora
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ButtonNewDataBase = New System.Windows.Forms.Button()
        Me.ButtonUpdateDataBase = New System.Windows.Forms.Button()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.ColumnStatus = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ColumnText = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ButtonChange = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(250, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Program zainstaluje najnowszą wersje bazy danych."
        '
        'ButtonNewDataBase
        '
        Me.ButtonNewDataBase.Enabled = False
        Me.ButtonNewDataBase.Location = New System.Drawing.Point(16, 53)
        Me.ButtonNewDataBase.Name = "ButtonNewDataBase"
        Me.ButtonNewDataBase.Size = New System.Drawing.Size(75, 63)
        Me.ButtonNewDataBase.TabIndex = 2
        Me.ButtonNewDataBase.Text = "Instalacja nowej bazy danych"
        Me.ButtonNewDataBase.UseVisualStyleBackColor = True
        '
        'ButtonUpdateDataBase
        '
        Me.ButtonUpdateDataBase.Enabled = False
        Me.ButtonUpdateDataBase.Location = New System.Drawing.Point(16, 122)
        Me.ButtonUpdateDataBase.Name = "ButtonUpdateDataBase"
        Me.ButtonUpdateDataBase.Size = New System.Drawing.Size(75, 63)
        Me.ButtonUpdateDataBase.TabIndex = 3
        Me.ButtonUpdateDataBase.Text = "Aktualizacja bazy danych"
        Me.ButtonUpdateDataBase.UseVisualStyleBackColor = True
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.Location = New System.Drawing.Point(358, 278)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(75, 23)
        Me.ButtonClose.TabIndex = 5
        Me.ButtonClose.Text = "Zakończ"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToResizeColumns = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridView1.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DataGridView1.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.ColumnHeadersVisible = False
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnStatus, Me.ColumnText})
        Me.DataGridView1.Location = New System.Drawing.Point(20, 191)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.RowTemplate.DefaultCellStyle.SelectionBackColor = System.Drawing.SystemColors.Window
        Me.DataGridView1.RowTemplate.DefaultCellStyle.SelectionForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridView1.RowTemplate.ReadOnly = True
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(417, 81)
        Me.DataGridView1.TabIndex = 6
        '
        'ColumnStatus
        '
        Me.ColumnStatus.HeaderText = "Status"
        Me.ColumnStatus.Name = "ColumnStatus"
        Me.ColumnStatus.ReadOnly = True
        Me.ColumnStatus.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ColumnStatus.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.ColumnStatus.Width = 30
        '
        'ColumnText
        '
        Me.ColumnText.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnText.HeaderText = "Tekst"
        Me.ColumnText.Name = "ColumnText"
        Me.ColumnText.ReadOnly = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(97, 53)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(340, 62)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Na serwerze zostanie zainstalowana nowa baza danych."
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(97, 122)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(336, 63)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Na serwerze zostanie zaktualizowana istniejąca instalacja bazy danych."
        '
        'ButtonChange
        '
        Me.ButtonChange.Location = New System.Drawing.Point(362, 27)
        Me.ButtonChange.Name = "ButtonChange"
        Me.ButtonChange.Size = New System.Drawing.Size(75, 23)
        Me.ButtonChange.TabIndex = 9
        Me.ButtonChange.Text = "Zmień"
        Me.ButtonChange.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 32)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(140, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Adres serwera bazy danych:"
        '
        'TextBox1
        '
        Me.TextBox1.Enabled = False
        Me.TextBox1.Location = New System.Drawing.Point(159, 29)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(197, 20)
        Me.TextBox1.TabIndex = 11
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripProgressBar1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 304)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(445, 22)
        Me.StatusStrip1.TabIndex = 12
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 17)
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(100, 16)
        '
        'OknoInstalatora
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(445, 326)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.ButtonChange)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.ButtonUpdateDataBase)
        Me.Controls.Add(Me.ButtonNewDataBase)
        Me.Controls.Add(Me.Label1)
        Me.MinimumSize = New System.Drawing.Size(461, 364)
        Me.Name = "OknoInstalatora"
        Me.Text = "Instalator bazy danych"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ButtonNewDataBase As System.Windows.Forms.Button
    Friend WithEvents ButtonUpdateDataBase As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ButtonChange As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents ColumnStatus As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents ColumnText As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel

End Class
