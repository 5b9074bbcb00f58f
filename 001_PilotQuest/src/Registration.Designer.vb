Partial Public Class Registration
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    MyBase.Dispose(disposing)
  End Sub

  Friend WithEvents p4box As System.Windows.Forms.TextBox
  Friend WithEvents p3box As System.Windows.Forms.TextBox
  Friend WithEvents p2box As System.Windows.Forms.TextBox
  Friend WithEvents p1box As System.Windows.Forms.TextBox
  Friend WithEvents btnCancel As System.Windows.Forms.Button
  Friend WithEvents LicenseeBox As System.Windows.Forms.TextBox
  Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
  Friend WithEvents btnRegister As System.Windows.Forms.Button
  Friend WithEvents Panel1 As System.Windows.Forms.Panel
  Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.p4box = New System.Windows.Forms.TextBox
    Me.p3box = New System.Windows.Forms.TextBox
    Me.p2box = New System.Windows.Forms.TextBox
    Me.p1box = New System.Windows.Forms.TextBox
    Me.LicenseeBox = New System.Windows.Forms.TextBox
    Me.btnRegister = New System.Windows.Forms.Button
    Me.Panel1 = New System.Windows.Forms.Panel
    Me.btnCancel = New System.Windows.Forms.Button
    Me.PictureBox1 = New System.Windows.Forms.PictureBox
    Me.ToolBar1 = New System.Windows.Forms.ToolBar
    '@ p4box
    Me.p4box.BackColor = System.Drawing.Color.AliceBlue
    Me.p4box.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
    Me.p4box.Location = New System.Drawing.Point(200, 148)
    Me.p4box.MaxLength = 4
    Me.p4box.Size = New System.Drawing.Size(32, 21)
    Me.p4box.Text = ""
    '@ p3box
    Me.p3box.BackColor = System.Drawing.Color.AliceBlue
    Me.p3box.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
    Me.p3box.Location = New System.Drawing.Point(161, 148)
    Me.p3box.MaxLength = 4
    Me.p3box.Size = New System.Drawing.Size(32, 21)
    Me.p3box.Text = ""
    '@ p2box
    Me.p2box.BackColor = System.Drawing.Color.AliceBlue
    Me.p2box.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
    Me.p2box.Location = New System.Drawing.Point(122, 148)
    Me.p2box.MaxLength = 4
    Me.p2box.Size = New System.Drawing.Size(32, 21)
    Me.p2box.Text = ""
    '@ p1box
    Me.p1box.BackColor = System.Drawing.Color.AliceBlue
    Me.p1box.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
    Me.p1box.Location = New System.Drawing.Point(83, 148)
    Me.p1box.MaxLength = 4
    Me.p1box.Size = New System.Drawing.Size(32, 21)
    Me.p1box.Text = ""
    '@ LicenseeBox
    Me.LicenseeBox.BackColor = System.Drawing.Color.AliceBlue
    Me.LicenseeBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
    Me.LicenseeBox.Location = New System.Drawing.Point(83, 106)
    Me.LicenseeBox.Size = New System.Drawing.Size(149, 21)
    Me.LicenseeBox.Text = ""
    '@ btnRegister
    Me.btnRegister.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
    Me.btnRegister.Location = New System.Drawing.Point(144, 184)
    Me.btnRegister.Size = New System.Drawing.Size(82, 22)
    Me.btnRegister.Text = "Register"
    '@ Panel1
    Me.Panel1.Controls.Add(Me.btnCancel)
    Me.Panel1.Controls.Add(Me.LicenseeBox)
    Me.Panel1.Controls.Add(Me.p4box)
    Me.Panel1.Controls.Add(Me.btnRegister)
    Me.Panel1.Controls.Add(Me.p3box)
    Me.Panel1.Controls.Add(Me.p2box)
    Me.Panel1.Controls.Add(Me.p1box)
    Me.Panel1.Controls.Add(Me.PictureBox1)
    Me.Panel1.Size = New System.Drawing.Size(248, 328)
    '@ btnCancel
    Me.btnCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
    Me.btnCancel.Location = New System.Drawing.Point(88, 184)
    Me.btnCancel.Size = New System.Drawing.Size(48, 22)
    Me.btnCancel.Text = "Cancel"
    '@ PictureBox1
    Me.PictureBox1.Size = New System.Drawing.Size(240, 320)
    '@ Registration
    Me.ClientSize = New System.Drawing.Size(250, 335)
    Me.ControlBox = False
    Me.Controls.Add(Me.Panel1)
    Me.Controls.Add(Me.ToolBar1)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Text = "Pilot Quest"

  End Sub

End Class
