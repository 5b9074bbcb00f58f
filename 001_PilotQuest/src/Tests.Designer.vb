Partial Class Tests
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Friend WithEvents tbTests As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents lstboxSTests As System.Windows.Forms.ListBox
    Friend WithEvents lstboxCTests As System.Windows.Forms.ListBox
    Friend WithEvents lblCFullDescription As System.Windows.Forms.Label
    Friend WithEvents lblSFullDescription As System.Windows.Forms.Label
    Friend WithEvents txtTestFile As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents btnAddS As CustomButton
    Friend WithEvents btnUpdateS As CustomButton
    Friend WithEvents btnRemoveS As CustomButton
    Friend WithEvents btnAddC As CustomButton
    Friend WithEvents btnUpdateC As CustomButton
    Friend WithEvents btnRemoveC As CustomButton
    Friend WithEvents Button1 As CustomButton
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents ToolBarBtnHelp As System.Windows.Forms.ToolBarButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lstboxSTests = New System.Windows.Forms.ListBox
        Me.tbTests = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.Label1 = New System.Windows.Forms.Label
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.txtTestFile = New System.Windows.Forms.TextBox
        Me.lblSFullDescription = New System.Windows.Forms.Label
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblCFullDescription = New System.Windows.Forms.Label
        Me.lstboxCTests = New System.Windows.Forms.ListBox
        Me.ToolBar1 = New System.Windows.Forms.ToolBar
        Me.ToolBarBtnHelp = New System.Windows.Forms.ToolBarButton
        Me.ImageList1 = New System.Windows.Forms.ImageList
        '
        'lstboxSTests
        '
        Me.lstboxSTests.Location = New System.Drawing.Point(16, 64)
        Me.lstboxSTests.Size = New System.Drawing.Size(208, 86)
        '
        'tbTests
        '
        Me.tbTests.Controls.Add(Me.TabPage1)
        Me.tbTests.Controls.Add(Me.TabPage2)
        Me.tbTests.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.tbTests.SelectedIndex = 0
        Me.tbTests.Size = New System.Drawing.Size(240, 272)
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.CheckBox1)
        Me.TabPage1.Controls.Add(Me.txtTestFile)
        Me.TabPage1.Controls.Add(Me.lblSFullDescription)
        Me.TabPage1.Controls.Add(Me.lstboxSTests)
        Me.TabPage1.Location = New System.Drawing.Point(4, 4)
        Me.TabPage1.Size = New System.Drawing.Size(232, 245)
        Me.TabPage1.Text = "Installed Tests"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 40)
        Me.Label1.Size = New System.Drawing.Size(80, 16)
        Me.Label1.Text = "Select Test:"
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(16, 216)
        Me.CheckBox1.Size = New System.Drawing.Size(208, 20)
        Me.CheckBox1.Text = "Import test from a file:"
        Me.CheckBox1.Visible = False
        '
        'txtTestFile
        '
        Me.txtTestFile.Location = New System.Drawing.Point(40, 211)
        Me.txtTestFile.Size = New System.Drawing.Size(136, 22)
        Me.txtTestFile.Text = ""
        Me.txtTestFile.Visible = False
        '
        'lblSFullDescription
        '
        Me.lblSFullDescription.Location = New System.Drawing.Point(16, 208)
        Me.lblSFullDescription.Size = New System.Drawing.Size(208, 16)
        Me.lblSFullDescription.Visible = False
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me.lblCFullDescription)
        Me.TabPage2.Controls.Add(Me.lstboxCTests)
        Me.TabPage2.Location = New System.Drawing.Point(4, 4)
        Me.TabPage2.Size = New System.Drawing.Size(232, 245)
        Me.TabPage2.Text = "Custom Tests"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 40)
        Me.Label2.Size = New System.Drawing.Size(80, 16)
        Me.Label2.Text = "Select Test:"
        '
        'lblCFullDescription
        '
        Me.lblCFullDescription.Location = New System.Drawing.Point(16, 208)
        Me.lblCFullDescription.Size = New System.Drawing.Size(208, 40)
        Me.lblCFullDescription.Visible = False
        '
        'lstboxCTests
        '
        Me.lstboxCTests.Location = New System.Drawing.Point(16, 64)
        Me.lstboxCTests.Size = New System.Drawing.Size(208, 86)
        '
        'ToolBar1
        '
        Me.ToolBar1.Buttons.Add(Me.ToolBarBtnHelp)
        Me.ToolBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        '
        'ImageList1
        '
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        '
        'Tests
        '
        Me.Controls.Add(Me.ToolBar1)
        Me.Controls.Add(Me.tbTests)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "PQ 1.0"

    End Sub

End Class
