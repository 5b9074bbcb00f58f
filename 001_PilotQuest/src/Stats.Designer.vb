Partial Class Stats
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    Friend WithEvents usersSCbox As System.Windows.Forms.ComboBox
    Friend WithEvents testsSCBox As System.Windows.Forms.ComboBox
    Friend WithEvents dateSCbox As System.Windows.Forms.ComboBox
    Friend WithEvents OverallCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents CatCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblTest As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Stats))
        Me.usersSCbox = New System.Windows.Forms.ComboBox
        Me.testsSCBox = New System.Windows.Forms.ComboBox
        Me.OverallCheckBox = New System.Windows.Forms.CheckBox
        Me.dateSCbox = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblTest = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.CatCheckBox = New System.Windows.Forms.CheckBox
        '
        'usersSCbox
        '
        Me.usersSCbox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.usersSCbox.Location = New System.Drawing.Point(56, 48)
        Me.usersSCbox.Size = New System.Drawing.Size(128, 22)
        '
        'testsSCBox
        '
        Me.testsSCBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.testsSCBox.Location = New System.Drawing.Point(16, 96)
        Me.testsSCBox.Size = New System.Drawing.Size(208, 22)
        '
        'OverallCheckBox
        '
        Me.OverallCheckBox.Location = New System.Drawing.Point(16, 128)
        Me.OverallCheckBox.Size = New System.Drawing.Size(192, 16)
        Me.OverallCheckBox.Text = "Overall Progress"
        '
        'dateSCbox
        '
        Me.dateSCbox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dateSCbox.Location = New System.Drawing.Point(16, 200)
        Me.dateSCbox.Size = New System.Drawing.Size(208, 22)
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 32)
        Me.Label1.Size = New System.Drawing.Size(100, 16)
        Me.Label1.Text = "Users:"
        '
        'lblTest
        '
        Me.lblTest.Location = New System.Drawing.Point(16, 80)
        Me.lblTest.Size = New System.Drawing.Size(100, 16)
        Me.lblTest.Text = "Tests:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 176)
        Me.Label3.Size = New System.Drawing.Size(120, 20)
        Me.Label3.Text = "Test dates:"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(212, 5)
        Me.PictureBox1.Size = New System.Drawing.Size(16, 16)
        '
        'CatCheckBox
        '
        Me.CatCheckBox.Enabled = False
        Me.CatCheckBox.Location = New System.Drawing.Point(16, 144)
        Me.CatCheckBox.Size = New System.Drawing.Size(192, 16)
        Me.CatCheckBox.Text = "Category progress"
        '
        'Stats
        '
        Me.Controls.Add(Me.CatCheckBox)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblTest)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.dateSCbox)
        Me.Controls.Add(Me.OverallCheckBox)
        Me.Controls.Add(Me.testsSCBox)
        Me.Controls.Add(Me.usersSCbox)
        Me.Text = "PQ 1.0"

    End Sub

End Class
