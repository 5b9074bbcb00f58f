Partial Class QuestionsGrid
    Inherits System.Windows.Forms.Form

#Region " Dispose "
    'Overrides dispose so it can clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
#End Region

    Friend WithEvents lvQuestions As System.Windows.Forms.ListView
    Friend WithEvents TBar As System.Windows.Forms.ToolBar
    Friend WithEvents imList As System.Windows.Forms.ImageList
    Friend WithEvents pbAnswered As System.Windows.Forms.PictureBox
    Friend WithEvents lblAnswered As System.Windows.Forms.Label
    Friend WithEvents lblUnAnswered As System.Windows.Forms.Label
    Friend WithEvents lblMarked As System.Windows.Forms.Label
    Friend WithEvents pbUnanswered As System.Windows.Forms.PictureBox
    Friend WithEvents pbMarked As System.Windows.Forms.PictureBox
    Friend WithEvents ToolBarBtnHelp As System.Windows.Forms.ToolBarButton

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TBar = New System.Windows.Forms.ToolBar
        Me.ToolBarBtnHelp = New System.Windows.Forms.ToolBarButton
        Me.imList = New System.Windows.Forms.ImageList
        Me.lvQuestions = New System.Windows.Forms.ListView
        Me.pbAnswered = New System.Windows.Forms.PictureBox
        Me.pbUnanswered = New System.Windows.Forms.PictureBox
        Me.pbMarked = New System.Windows.Forms.PictureBox
        Me.lblAnswered = New System.Windows.Forms.Label
        Me.lblUnAnswered = New System.Windows.Forms.Label
        Me.lblMarked = New System.Windows.Forms.Label
        '
        'TBar
        '
        Me.TBar.Buttons.Add(Me.ToolBarBtnHelp)
        '
        'imList
        '
        Me.imList.ImageSize = New System.Drawing.Size(16, 16)
        '
        'lvQuestions
        '
        Me.lvQuestions.Location = New System.Drawing.Point(0, 25)
        Me.lvQuestions.Size = New System.Drawing.Size(240, 197)
        '
        'pbAnswered
        '
        Me.pbAnswered.Location = New System.Drawing.Point(24, 224)
        Me.pbAnswered.Size = New System.Drawing.Size(16, 16)
        '
        'pbUnanswered
        '
        Me.pbUnanswered.Location = New System.Drawing.Point(136, 224)
        Me.pbUnanswered.Size = New System.Drawing.Size(16, 16)
        '
        'pbMarked
        '
        Me.pbMarked.Location = New System.Drawing.Point(24, 248)
        Me.pbMarked.Size = New System.Drawing.Size(16, 16)
        '
        'lblAnswered
        '
        Me.lblAnswered.Location = New System.Drawing.Point(40, 224)
        Me.lblAnswered.Size = New System.Drawing.Size(80, 20)
        Me.lblAnswered.Text = "Answered"
        '
        'lblUnAnswered
        '
        Me.lblUnAnswered.Location = New System.Drawing.Point(152, 224)
        Me.lblUnAnswered.Size = New System.Drawing.Size(72, 20)
        Me.lblUnAnswered.Text = "Unanswered"
        '
        'lblMarked
        '
        Me.lblMarked.Location = New System.Drawing.Point(40, 248)
        Me.lblMarked.Size = New System.Drawing.Size(80, 20)
        Me.lblMarked.Text = "Marked"
        '
        'QuestionsGrid
        '
        Me.ClientSize = New System.Drawing.Size(240, 280)
        Me.Controls.Add(Me.lblMarked)
        Me.Controls.Add(Me.lblUnAnswered)
        Me.Controls.Add(Me.lblAnswered)
        Me.Controls.Add(Me.pbMarked)
        Me.Controls.Add(Me.pbUnanswered)
        Me.Controls.Add(Me.pbAnswered)
        Me.Controls.Add(Me.lvQuestions)
        Me.Controls.Add(Me.TBar)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "PQ 1.0"
    End Sub

End Class
