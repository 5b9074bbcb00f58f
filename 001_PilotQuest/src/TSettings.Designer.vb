Partial Class TSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents btnTSave As CustomButton
    Friend WithEvents btnUpdateDB As CustomButton
    Friend WithEvents btnLSave As CustomButton
    Friend WithEvents TestID As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents dgReviews As System.Windows.Forms.DataGrid
    Friend WithEvents cmbTests As System.Windows.Forms.ComboBox
    Friend WithEvents cmbRUsers As System.Windows.Forms.ComboBox
    Friend WithEvents btnUadd As CustomButton
    Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents tpReviews As System.Windows.Forms.TabPage
    Friend WithEvents tpUBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents tpUBox1 As System.Windows.Forms.TextBox
    Friend WithEvents listUusers As System.Windows.Forms.ListBox
    Friend WithEvents lblUdefault As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents tpUsers As System.Windows.Forms.TabPage
    Friend WithEvents SizeBox As System.Windows.Forms.ComboBox
    Friend WithEvents FontBox As System.Windows.Forms.ComboBox
    Friend WithEvents btnUremove As CustomButton
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents tpLayout As System.Windows.Forms.TabPage
    Friend WithEvents cmbPercentage As System.Windows.Forms.ComboBox
    Friend WithEvents ckbDisplayImgs As System.Windows.Forms.CheckBox
    Friend WithEvents lblPercentage As System.Windows.Forms.Label
    Friend WithEvents cmbTimerValue As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tpTests As System.Windows.Forms.TabPage
    Friend WithEvents RID As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents tpAdmin As System.Windows.Forms.TabPage
    Friend WithEvents TestDate As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents Completed As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents Percentage As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents btnUupdate As CustomButton
    Friend WithEvents tbcSettings As System.Windows.Forms.TabControl
    Friend WithEvents sbStatus As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtXMLFileName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseMessage As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog2 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnRDeleteAll As CustomButton
    Friend WithEvents btnRDelete As CustomButton
    Friend WithEvents btnUselect As CustomButton
    Friend WithEvents ToolBarBtnHelp As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnUdefault As CustomButton
    Friend WithEvents btnUsave As CustomButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents dgStyle As System.Windows.Forms.DataGridTableStyle

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.tbcSettings = New System.Windows.Forms.TabControl
        Me.tpLayout = New System.Windows.Forms.TabPage
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.FontBox = New System.Windows.Forms.ComboBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.SizeBox = New System.Windows.Forms.ComboBox
        Me.tpUsers = New System.Windows.Forms.TabPage
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblUdefault = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.tpUBox2 = New System.Windows.Forms.TextBox
        Me.tpUBox1 = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.listUusers = New System.Windows.Forms.ListBox
        Me.tpTests = New System.Windows.Forms.TabPage
        Me.cmbPercentage = New System.Windows.Forms.ComboBox
        Me.lblPercentage = New System.Windows.Forms.Label
        Me.ckbDisplayImgs = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.cmbTimerValue = New System.Windows.Forms.ComboBox
        Me.cmbTests = New System.Windows.Forms.ComboBox
        Me.tpReviews = New System.Windows.Forms.TabPage
        Me.dgReviews = New System.Windows.Forms.DataGrid
        Me.dgStyle = New System.Windows.Forms.DataGridTableStyle
        Me.TestID = New System.Windows.Forms.DataGridTextBoxColumn
        Me.TestDate = New System.Windows.Forms.DataGridTextBoxColumn
        Me.Completed = New System.Windows.Forms.DataGridTextBoxColumn
        Me.Percentage = New System.Windows.Forms.DataGridTextBoxColumn
        Me.cmbRUsers = New System.Windows.Forms.ComboBox
        Me.tpAdmin = New System.Windows.Forms.TabPage
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblDatabaseMessage = New System.Windows.Forms.Label
        Me.txtXMLFileName = New System.Windows.Forms.TextBox
        Me.sbStatus = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog
        Me.ToolBar1 = New System.Windows.Forms.ToolBar
        Me.ToolBarBtnHelp = New System.Windows.Forms.ToolBarButton
        Me.ImageList1 = New System.Windows.Forms.ImageList
        Me.RID = New System.Windows.Forms.DataGridTextBoxColumn
        '
        'tbcSettings
        '
        Me.tbcSettings.Controls.Add(Me.tpLayout)
        Me.tbcSettings.Controls.Add(Me.tpUsers)
        Me.tbcSettings.Controls.Add(Me.tpTests)
        Me.tbcSettings.Controls.Add(Me.tpReviews)
        Me.tbcSettings.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular)
        Me.tbcSettings.SelectedIndex = 0
        Me.tbcSettings.Size = New System.Drawing.Size(266, 272)
        '
        'tpLayout
        '
        Me.tpLayout.Controls.Add(Me.Label7)
        Me.tpLayout.Controls.Add(Me.Label8)
        Me.tpLayout.Controls.Add(Me.FontBox)
        Me.tpLayout.Controls.Add(Me.Label9)
        Me.tpLayout.Controls.Add(Me.SizeBox)
        Me.tpLayout.Location = New System.Drawing.Point(4, 4)
        Me.tpLayout.Size = New System.Drawing.Size(258, 243)
        Me.tpLayout.Text = "General"
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular)
        Me.Label7.Location = New System.Drawing.Point(16, 56)
        Me.Label7.Size = New System.Drawing.Size(120, 24)
        Me.Label7.Text = "Question Layout:"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(32, 96)
        Me.Label8.Size = New System.Drawing.Size(40, 17)
        Me.Label8.Text = "Font:"
        '
        'FontBox
        '
        Me.FontBox.Items.Add("Arial")
        Me.FontBox.Items.Add("Tahoma")
        Me.FontBox.Items.Add("Times New Roman")
        Me.FontBox.Items.Add("Verdana")
        Me.FontBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FontBox.Location = New System.Drawing.Point(80, 96)
        Me.FontBox.Size = New System.Drawing.Size(144, 22)
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(32, 128)
        Me.Label9.Size = New System.Drawing.Size(48, 17)
        Me.Label9.Text = "Size:"
        '
        'SizeBox
        '
        Me.SizeBox.Items.Add("8")
        Me.SizeBox.Items.Add("9")
        Me.SizeBox.Items.Add("10")
        Me.SizeBox.Items.Add("11")
        Me.SizeBox.Items.Add("12")
        Me.SizeBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SizeBox.Location = New System.Drawing.Point(80, 128)
        Me.SizeBox.Size = New System.Drawing.Size(40, 22)
        '
        'tpUsers
        '
        Me.tpUsers.Controls.Add(Me.listUusers)
        Me.tpUsers.Controls.Add(Me.Label1)
        Me.tpUsers.Controls.Add(Me.lblUdefault)
        Me.tpUsers.Controls.Add(Me.Panel1)
        Me.tpUsers.Location = New System.Drawing.Point(4, 4)
        Me.tpUsers.Size = New System.Drawing.Size(258, 243)
        Me.tpUsers.Text = "Users"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 135)
        Me.Label1.Size = New System.Drawing.Size(40, 17)
        Me.Label1.Text = "Users:"
        '
        'lblUdefault
        '
        Me.lblUdefault.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblUdefault.ForeColor = System.Drawing.Color.DarkBlue
        Me.lblUdefault.Location = New System.Drawing.Point(8, 32)
        Me.lblUdefault.Size = New System.Drawing.Size(232, 16)
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.tpUBox2)
        Me.Panel1.Controls.Add(Me.tpUBox1)
        Me.Panel1.Controls.Add(Me.Label12)
        Me.Panel1.Controls.Add(Me.Label11)
        Me.Panel1.Enabled = False
        Me.Panel1.Location = New System.Drawing.Point(0, 73)
        Me.Panel1.Size = New System.Drawing.Size(240, 76)
        '
        'tpUBox2
        '
        Me.tpUBox2.Enabled = False
        Me.tpUBox2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.tpUBox2.Location = New System.Drawing.Point(72, 32)
        Me.tpUBox2.Size = New System.Drawing.Size(162, 21)
        Me.tpUBox2.Text = ""
        '
        'tpUBox1
        '
        Me.tpUBox1.Enabled = False
        Me.tpUBox1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.tpUBox1.Location = New System.Drawing.Point(72, 8)
        Me.tpUBox1.Size = New System.Drawing.Size(162, 21)
        Me.tpUBox1.Text = ""
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(8, 32)
        Me.Label12.Size = New System.Drawing.Size(64, 17)
        Me.Label12.Text = "Nickname:"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(8, 8)
        Me.Label11.Size = New System.Drawing.Size(64, 17)
        Me.Label11.Text = "Username:"
        '
        'listUusers
        '
        Me.listUusers.Location = New System.Drawing.Point(8, 151)
        Me.listUusers.Size = New System.Drawing.Size(142, 86)
        '
        'tpTests
        '
        Me.tpTests.Controls.Add(Me.cmbPercentage)
        Me.tpTests.Controls.Add(Me.lblPercentage)
        Me.tpTests.Controls.Add(Me.ckbDisplayImgs)
        Me.tpTests.Controls.Add(Me.Label4)
        Me.tpTests.Controls.Add(Me.cmbTimerValue)
        Me.tpTests.Controls.Add(Me.cmbTests)
        Me.tpTests.Location = New System.Drawing.Point(4, 4)
        Me.tpTests.Size = New System.Drawing.Size(258, 243)
        Me.tpTests.Text = "Tests"
        '
        'cmbPercentage
        '
        Me.cmbPercentage.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular)
        Me.cmbPercentage.Items.Add("50")
        Me.cmbPercentage.Items.Add("55")
        Me.cmbPercentage.Items.Add("60")
        Me.cmbPercentage.Items.Add("65")
        Me.cmbPercentage.Items.Add("70")
        Me.cmbPercentage.Items.Add("75")
        Me.cmbPercentage.Items.Add("80")
        Me.cmbPercentage.Items.Add("85")
        Me.cmbPercentage.Items.Add("90")
        Me.cmbPercentage.Items.Add("95")
        Me.cmbPercentage.Items.Add("100")
        Me.cmbPercentage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPercentage.Location = New System.Drawing.Point(136, 104)
        Me.cmbPercentage.Size = New System.Drawing.Size(72, 24)
        '
        'lblPercentage
        '
        Me.lblPercentage.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblPercentage.Location = New System.Drawing.Point(24, 104)
        Me.lblPercentage.Size = New System.Drawing.Size(120, 17)
        Me.lblPercentage.Text = "Minim to pass(%):"
        '
        'ckbDisplayImgs
        '
        Me.ckbDisplayImgs.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular)
        Me.ckbDisplayImgs.Location = New System.Drawing.Point(24, 80)
        Me.ckbDisplayImgs.Size = New System.Drawing.Size(184, 20)
        Me.ckbDisplayImgs.Text = "Display Images"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular)
        Me.Label4.Location = New System.Drawing.Point(24, 128)
        Me.Label4.Size = New System.Drawing.Size(100, 17)
        Me.Label4.Text = "Set timer value: "
        '
        'cmbTimerValue
        '
        Me.cmbTimerValue.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular)
        Me.cmbTimerValue.Items.Add("00:30:00")
        Me.cmbTimerValue.Items.Add("01:00:00")
        Me.cmbTimerValue.Items.Add("01:30:00")
        Me.cmbTimerValue.Items.Add("02:00:00")
        Me.cmbTimerValue.Items.Add("02:30:00")
        Me.cmbTimerValue.Items.Add("03:00:00")
        Me.cmbTimerValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTimerValue.Location = New System.Drawing.Point(136, 128)
        Me.cmbTimerValue.Size = New System.Drawing.Size(72, 24)
        '
        'cmbTests
        '
        Me.cmbTests.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTests.Location = New System.Drawing.Point(24, 48)
        Me.cmbTests.Size = New System.Drawing.Size(184, 22)
        '
        'tpReviews
        '
        Me.tpReviews.Controls.Add(Me.dgReviews)
        Me.tpReviews.Controls.Add(Me.cmbRUsers)
        Me.tpReviews.Location = New System.Drawing.Point(4, 4)
        Me.tpReviews.Size = New System.Drawing.Size(258, 243)
        Me.tpReviews.Text = "Reviews"
        '
        'dgReviews
        '
        Me.dgReviews.Location = New System.Drawing.Point(0, 72)
        Me.dgReviews.Size = New System.Drawing.Size(240, 128)
        Me.dgReviews.TableStyles.Add(Me.dgStyle)
        Me.dgReviews.Text = "DataGrid1"
        '
        'dgStyle
        '
        Me.dgStyle.GridColumnStyles.Add(Me.TestID)
        Me.dgStyle.GridColumnStyles.Add(Me.TestDate)
        Me.dgStyle.GridColumnStyles.Add(Me.Completed)
        Me.dgStyle.GridColumnStyles.Add(Me.Percentage)
        Me.dgStyle.MappingName = "Tests"
        '
        'TestID
        '
        Me.TestID.HeaderText = "Test"
        Me.TestID.MappingName = "Test"
        Me.TestID.NullText = "(null)"
        Me.TestID.Width = 96
        '
        'TestDate
        '
        Me.TestDate.HeaderText = "Date"
        Me.TestDate.MappingName = "TestDate"
        Me.TestDate.NullText = "(null)"
        Me.TestDate.Width = 60
        '
        'Completed
        '
        Me.Completed.HeaderText = "Pass"
        Me.Completed.MappingName = "Completed"
        Me.Completed.NullText = "(null)"
        Me.Completed.Width = 30
        '
        'Percentage
        '
        Me.Percentage.HeaderText = "%"
        Me.Percentage.MappingName = "Percentage"
        Me.Percentage.NullText = "(null)"
        Me.Percentage.Width = 23
        '
        'cmbRUsers
        '
        Me.cmbRUsers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRUsers.Location = New System.Drawing.Point(32, 40)
        Me.cmbRUsers.Size = New System.Drawing.Size(168, 22)
        '
        'tpAdmin
        '
        Me.tpAdmin.Controls.Add(Me.Label3)
        Me.tpAdmin.Controls.Add(Me.lblDatabaseMessage)
        Me.tpAdmin.Controls.Add(Me.txtXMLFileName)
        Me.tpAdmin.Controls.Add(Me.sbStatus)
        Me.tpAdmin.Controls.Add(Me.Label2)
        Me.tpAdmin.Location = New System.Drawing.Point(4, 4)
        Me.tpAdmin.Size = New System.Drawing.Size(258, 243)
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label3.Location = New System.Drawing.Point(168, 72)
        Me.Label3.Size = New System.Drawing.Size(56, 16)
        Me.Label3.Text = "XML Data"
        '
        'lblDatabaseMessage
        '
        Me.lblDatabaseMessage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblDatabaseMessage.Location = New System.Drawing.Point(8, 16)
        Me.lblDatabaseMessage.Size = New System.Drawing.Size(208, 32)
        '
        'txtXMLFileName
        '
        Me.txtXMLFileName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtXMLFileName.Location = New System.Drawing.Point(56, 72)
        Me.txtXMLFileName.Size = New System.Drawing.Size(104, 21)
        Me.txtXMLFileName.Text = ""
        '
        'sbStatus
        '
        Me.sbStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.sbStatus.Location = New System.Drawing.Point(16, 136)
        Me.sbStatus.Size = New System.Drawing.Size(200, 16)
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 184)
        Me.Label2.Size = New System.Drawing.Size(200, 20)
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
        'RID
        '
        Me.RID.NullText = "(null)"
        '
        'TSettings
        '
        Me.ClientSize = New System.Drawing.Size(266, 298)
        Me.Controls.Add(Me.tbcSettings)
        Me.Controls.Add(Me.ToolBar1)
        Me.Text = "PQ 1.0"

    End Sub

End Class
