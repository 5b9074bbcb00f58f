Partial Class EndTest
    Inherits System.Windows.Forms.Form

    'Form overrides dispose.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents picQGrid As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList

    Friend WithEvents btnCancel As CustomButton
    Friend WithEvents btnGrade As CustomButton
    Friend WithEvents btnEnd As CustomButton

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(EndTest))
        Me.picQGrid = New System.Windows.Forms.PictureBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.ImageList1 = New System.Windows.Forms.ImageList
        '
        'picQGrid
        '
        Me.picQGrid.Image = CType(resources.GetObject("picQGrid.Image"), System.Drawing.Image)
        Me.picQGrid.Location = New System.Drawing.Point(168, 100)
        Me.picQGrid.Size = New System.Drawing.Size(16, 20)
        '
        'PictureBox1
        '
        Me.PictureBox1.Size = New System.Drawing.Size(240, 320)
        '
        'ImageList1
        '
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.ImageList1.ImageSize = New System.Drawing.Size(15, 19)
        '
        'EndTest
        '
        Me.ClientSize = New System.Drawing.Size(242, 327)
        Me.Controls.Add(Me.picQGrid)
        Me.Controls.Add(Me.PictureBox1)
        Me.Text = "PQ 1.0"

    End Sub

End Class
