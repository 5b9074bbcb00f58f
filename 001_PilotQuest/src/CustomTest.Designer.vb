<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CustomTest
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents txtTestName As System.Windows.Forms.TextBox
    Friend WithEvents lstbCategory As System.Windows.Forms.ListBox
    Friend WithEvents lblCategory As System.Windows.Forms.Label
    Friend WithEvents lstbCFR As System.Windows.Forms.ListBox
    Friend WithEvents lblCFR As System.Windows.Forms.Label
    Friend WithEvents cmbTests As System.Windows.Forms.ComboBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.txtTestName = New System.Windows.Forms.TextBox
        Me.lstbCategory = New System.Windows.Forms.ListBox
        Me.lstbCFR = New System.Windows.Forms.ListBox
        Me.lblCategory = New System.Windows.Forms.Label
        Me.lblCFR = New System.Windows.Forms.Label
        Me.cmbTests = New System.Windows.Forms.ComboBox
        Me.ToolBar1 = New System.Windows.Forms.ToolBar
        Me.lblTestName = New System.Windows.Forms.Label
        '
        'txtTestName
        '
        Me.txtTestName.Location = New System.Drawing.Point(16, 64)
        Me.txtTestName.Size = New System.Drawing.Size(208, 22)
        Me.txtTestName.Text = "CustomTest"
        '
        'lstbCategory
        '
        Me.lstbCategory.Location = New System.Drawing.Point(16, 112)
        Me.lstbCategory.Size = New System.Drawing.Size(208, 72)
        '
        'lstbCFR
        '
        Me.lstbCFR.Location = New System.Drawing.Point(16, 208)
        Me.lstbCFR.Size = New System.Drawing.Size(208, 16)
        Me.lstbCFR.Visible = False
        '
        'lblCategory
        '
        Me.lblCategory.Location = New System.Drawing.Point(16, 96)
        Me.lblCategory.Size = New System.Drawing.Size(100, 16)
        Me.lblCategory.Text = "Category:"
        '
        'lblCFR
        '
        Me.lblCFR.Location = New System.Drawing.Point(16, 192)
        Me.lblCFR.Size = New System.Drawing.Size(100, 16)
        Me.lblCFR.Text = "CFR:"
        Me.lblCFR.Visible = False
        '
        'cmbTests
        '
        Me.cmbTests.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTests.Location = New System.Drawing.Point(16, 8)
        Me.cmbTests.Size = New System.Drawing.Size(208, 22)
        '
        'lblTestName
        '
        Me.lblTestName.Location = New System.Drawing.Point(16, 48)
        Me.lblTestName.Size = New System.Drawing.Size(208, 16)
        Me.lblTestName.Text = "Enter Test Name:"
        '
        'CustomTest
        '
        Me.Controls.Add(Me.lblTestName)
        Me.Controls.Add(Me.cmbTests)
        Me.Controls.Add(Me.lblCFR)
        Me.Controls.Add(Me.lblCategory)
        Me.Controls.Add(Me.lstbCFR)
        Me.Controls.Add(Me.lstbCategory)
        Me.Controls.Add(Me.txtTestName)
        Me.Controls.Add(Me.ToolBar1)
        Me.Text = "PQ 1.0"

    End Sub
    Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents lblTestName As System.Windows.Forms.Label
    Friend WithEvents btnCreate As CustomButton

End Class
