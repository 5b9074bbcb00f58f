Option Explicit On 

Partial Class TestOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents ToolBarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ckbShowTimer As System.Windows.Forms.CheckBox
    Friend WithEvents ckbShowRandom As System.Windows.Forms.CheckBox
    Friend WithEvents ckbShowChapter As System.Windows.Forms.CheckBox
    Friend WithEvents cmbTests As System.Windows.Forms.ComboBox
    Friend WithEvents lblTest As System.Windows.Forms.Label
    Friend WithEvents lblMode As System.Windows.Forms.Label
    Friend WithEvents cmbMode As System.Windows.Forms.ComboBox
    Friend WithEvents cmbNumberOfQs As System.Windows.Forms.ComboBox
    Friend WithEvents ckbShowCorrectAnsOnly As System.Windows.Forms.CheckBox
    Friend WithEvents ckbShowCorrectAnsAfter As System.Windows.Forms.CheckBox
    Friend WithEvents lblDisplay As System.Windows.Forms.Label
    Friend WithEvents lblQuestions As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(TestOptions))
        Me.cmbTests = New System.Windows.Forms.ComboBox
        Me.ckbShowTimer = New System.Windows.Forms.CheckBox
        Me.ckbShowRandom = New System.Windows.Forms.CheckBox
        Me.lblQuestions = New System.Windows.Forms.Label
        Me.cmbNumberOfQs = New System.Windows.Forms.ComboBox
        Me.ckbShowChapter = New System.Windows.Forms.CheckBox
        Me.ToolBar1 = New System.Windows.Forms.ToolBar
        Me.ToolBarButton1 = New System.Windows.Forms.ToolBarButton
        Me.lblTest = New System.Windows.Forms.Label
        Me.lblMode = New System.Windows.Forms.Label
        Me.cmbMode = New System.Windows.Forms.ComboBox
        Me.ckbShowCorrectAnsOnly = New System.Windows.Forms.CheckBox
        Me.ckbShowCorrectAnsAfter = New System.Windows.Forms.CheckBox
        Me.lblDisplay = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        '
        'cmbTests
        '
        Me.cmbTests.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTests.Location = New System.Drawing.Point(56, 40)
        Me.cmbTests.Size = New System.Drawing.Size(168, 22)
        '
        'ckbShowTimer
        '
        Me.ckbShowTimer.Location = New System.Drawing.Point(16, 112)
        Me.ckbShowTimer.Size = New System.Drawing.Size(216, 16)
        Me.ckbShowTimer.Text = "Show timer during test."
        '
        'ckbShowRandom
        '
        Me.ckbShowRandom.Location = New System.Drawing.Point(16, 192)
        Me.ckbShowRandom.Size = New System.Drawing.Size(136, 20)
        Me.ckbShowRandom.Text = "Randomize questions"
        '
        'lblQuestions
        '
        Me.lblQuestions.Location = New System.Drawing.Point(144, 216)
        Me.lblQuestions.Size = New System.Drawing.Size(64, 16)
        Me.lblQuestions.Text = "questions."
        '
        'cmbNumberOfQs
        '
        Me.cmbNumberOfQs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNumberOfQs.Items.Add("30")
        Me.cmbNumberOfQs.Items.Add("60")
        Me.cmbNumberOfQs.Items.Add("100")
        Me.cmbNumberOfQs.Items.Add("200")
        Me.cmbNumberOfQs.Items.Add("All")
        Me.cmbNumberOfQs.Location = New System.Drawing.Point(72, 216)
        Me.cmbNumberOfQs.Size = New System.Drawing.Size(64, 22)
        '
        'ckbShowChapter
        '
        Me.ckbShowChapter.Location = New System.Drawing.Point(16, 96)
        Me.ckbShowChapter.Size = New System.Drawing.Size(216, 16)
        Me.ckbShowChapter.Text = "Show chapter/category."
        '
        'ToolBar1
        '
        Me.ToolBar1.Buttons.Add(Me.ToolBarButton1)
        '
        'lblTest
        '
        Me.lblTest.ForeColor = System.Drawing.Color.Black
        Me.lblTest.Location = New System.Drawing.Point(16, 40)
        Me.lblTest.Size = New System.Drawing.Size(40, 20)
        Me.lblTest.Text = "Test:"
        Me.lblTest.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblMode
        '
        Me.lblMode.Location = New System.Drawing.Point(16, 64)
        Me.lblMode.Size = New System.Drawing.Size(40, 20)
        Me.lblMode.Text = "Mode:"
        Me.lblMode.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmbMode
        '
        Me.cmbMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMode.Items.Add("Learning")
        Me.cmbMode.Items.Add("Pre-Test")
        Me.cmbMode.Items.Add("Test")
        Me.cmbMode.Location = New System.Drawing.Point(56, 64)
        Me.cmbMode.Size = New System.Drawing.Size(168, 22)
        '
        'ckbShowCorrectAnsOnly
        '
        Me.ckbShowCorrectAnsOnly.Location = New System.Drawing.Point(16, 144)
        Me.ckbShowCorrectAnsOnly.Size = New System.Drawing.Size(216, 16)
        Me.ckbShowCorrectAnsOnly.Text = "Show correct answer only."
        '
        'ckbShowCorrectAnsAfter
        '
        Me.ckbShowCorrectAnsAfter.Location = New System.Drawing.Point(16, 160)
        Me.ckbShowCorrectAnsAfter.Size = New System.Drawing.Size(216, 16)
        Me.ckbShowCorrectAnsAfter.Text = "Show correct answer after  input."
        '
        'lblDisplay
        '
        Me.lblDisplay.Location = New System.Drawing.Point(16, 216)
        Me.lblDisplay.Size = New System.Drawing.Size(48, 24)
        Me.lblDisplay.Text = "Display"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(212, 5)
        Me.PictureBox1.Size = New System.Drawing.Size(16, 16)
        '
        'TestOptions
        '
        Me.ClientSize = New System.Drawing.Size(240, 280)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lblDisplay)
        Me.Controls.Add(Me.ckbShowCorrectAnsAfter)
        Me.Controls.Add(Me.ckbShowCorrectAnsOnly)
        Me.Controls.Add(Me.cmbMode)
        Me.Controls.Add(Me.lblMode)
        Me.Controls.Add(Me.lblTest)
        Me.Controls.Add(Me.ckbShowChapter)
        Me.Controls.Add(Me.cmbNumberOfQs)
        Me.Controls.Add(Me.lblQuestions)
        Me.Controls.Add(Me.ckbShowRandom)
        Me.Controls.Add(Me.ckbShowTimer)
        Me.Controls.Add(Me.cmbTests)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "PQ 1.0"

    End Sub

End Class
