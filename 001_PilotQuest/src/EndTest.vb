''' <summary>
''' A confirmation screen for ending a test: it counts the answered, unanswered and marked entries
''' in Common.objTest.QuestStatusList and writes them onto a 240x300 status picture when the form
''' loads. Three buttons and a question-grid picture only raise events (ResumeTest, GradeTest,
''' TerminateTest, AnalyzeQuestionsGrid), so the owner handles each outcome. Grading and terminating
''' each ask for a Yes/No confirmation first. EndTestMessage must be set before Load, because it is
''' drawn into the bitmap only once.
''' </summary>
Public Class EndTest

#Region " Windows Form Designer generated code "

    Public Sub New()
        ' The designer controls must exist before the custom buttons are added and the background
        ' is drawn on PictureBox1.
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Set Form Caption
        Me.Text = Common.AppHeaderName

        ' Initialize form panel & its components
        InitializeComponentPanel()

    End Sub

#End Region

#Region " Form Design "
    ''' <summary>
    ''' Raised only after the user confirms termination.
    ''' </summary>
    Public Event TerminateTest()

    Private Sub InitializeComponentPanel()
        ' Custom buttons
        Me.btnCancel = New CustomButton("Return to Test", CustomButton.bg100x19, Color.Black)
        Me.btnGrade = New CustomButton("Grade the Test", CustomButton.bg100x19, Color.Black)
        Me.btnEnd = New CustomButton("End Test", CustomButton.bg100x19, Color.Black)

        Me.btnCancel.Location = New System.Drawing.Point(133, 160)
        Me.btnCancel.Size = New System.Drawing.Size(100, 19)
        Me.btnGrade.Location = New System.Drawing.Point(133, 200)
        Me.btnGrade.Size = New System.Drawing.Size(100, 19)
        Me.btnEnd.Location = New System.Drawing.Point(133, 240)
        Me.btnEnd.Size = New System.Drawing.Size(100, 19)

        Me.Controls.Add(Me.btnEnd)
        Me.Controls.Add(Me.btnGrade)
        Me.Controls.Add(Me.btnCancel)

        Me.btnCancel.BringToFront()
        Me.btnGrade.BringToFront()
        Me.btnEnd.BringToFront()

    End Sub
#End Region

    Public Event GradeTest()

    ''' <summary>
    ''' When empty, no message line is drawn above the status block.
    ''' </summary>
    Public Property EndTestMessage() As String
        Get
            Return _Message
        End Get
        Set(ByVal Value As String)
            _Message = Value
        End Set
    End Property
    Dim _Message As String
    Public EndTestWay As Boolean = False


    ' END TEST PRIVATE EVENTS
    ' ===============================================
    Private Sub EndTest_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AssessTestStatus()
        ' Resets the wait cursor that btnGrade_Click sets before raising GradeTest.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    Private Sub AssessTestStatus()
        Dim CntAns As Integer
        Dim CntMark As Integer
        Dim CntUnans As Integer
        Dim objQStatus As QStatus

        ' If the list is empty, the user is warned, but the status is still drawn with all three
        ' counts at zero.
        If Common.objTest.QuestStatusList.Count > 0 Then
            For Each objQStatus In Common.objTest.QuestStatusList
                If objQStatus.Answered Then
                    CntAns += 1
                End If
                ' Every entry counts as either answered or unanswered, so those two totals add up
                ' to the list's Count; Marked is counted separately and can overlap either.
                If Not objQStatus.Answered Then
                    CntUnans += 1
                End If
                If objQStatus.Marked Then
                    CntMark += 1
                End If
            Next
        Else
            MsgBox("The questions collection is empty!")
        End If
        ' The Integer counts are passed to String parameters, so they reach Load_Background as
        ' digit strings.
        Me.Load_Background(CntAns, CntUnans, CntMark)
    End Sub

    Public Event AnalyzeQuestionsGrid()

    Private Sub picQGrid_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picQGrid.Click
        RaiseEvent AnalyzeQuestionsGrid()
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        RaiseEvent ResumeTest()
    End Sub
    Private Sub btnGrade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrade.Click
        Dim ret As DialogResult
        ret = MessageBox.Show("Are you sure you want to grade the test ?", Common.AppHeaderName, MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
        If ret = DialogResult.Yes Then
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            RaiseEvent GradeTest()
        End If
    End Sub
    Private Sub btnEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnd.Click
        Dim ret As DialogResult
        ret = MessageBox.Show("Are you sure you want to terminate the test ?", Common.AppHeaderName, MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
        If ret = DialogResult.Yes Then
            RaiseEvent TerminateTest()
        End If
    End Sub

    ' LOAD_BACKGROUND PRIVATE METHOD
    Private Sub Load_Background(ByVal QAnsw As String, ByVal QUnansw As String, ByVal QMarked As String)

        Dim LQAnsw As CustomLabel
        Dim LQUnansw As CustomLabel
        Dim LQMarked As CustomLabel

        Dim LTitle As CustomLabel
        Dim LBorder1 As CustomLabel
        Dim LBorder2 As CustomLabel
        Dim LText As CustomLabel
        Dim LViewList As CustomLabel
        Dim imgBack As System.Drawing.Image

        Dim strFname As String = Common.strBaseAImgPath + "endtestbk.jpg"

        ' Left padding shrinks as the digit count grows, keeping the numbers roughly aligned: 7
        ' becomes "    7" and 12 becomes "   12". Three or more digits get two spaces.
        If QAnsw.Length = 1 Then
            QAnsw = "    " + QAnsw
        ElseIf QAnsw.Length = 2 Then
            QAnsw = "   " + QAnsw
        Else
            QAnsw = "  " + QAnsw
        End If

        If QUnansw.Length = 1 Then
            QUnansw = "    " + QUnansw
        ElseIf QUnansw.Length = 2 Then
            QUnansw = "   " + QUnansw
        Else
            QUnansw = "  " + QUnansw
        End If

        ' Marked gets one extra leading space because its label text ends with "Marked:" and has
        ' no trailing space.
        If QMarked.Length = 1 Then
            QMarked = "     " + QMarked
        ElseIf QMarked.Length = 2 Then
            QMarked = "    " + QMarked
        Else
            QMarked = "   " + QMarked
        End If

        If System.IO.File.Exists(strFname) Then
            With PictureBox1
                If Not imgBack Is Nothing Then
                    imgBack.Dispose()
                End If
                imgBack = New Bitmap(IO.Path.GetFullPath(strFname))
                .Image = imgBack
                .Size = New System.Drawing.Size(240, 300)
            End With
        Else
            ' A blank bitmap of the same size gives Graphics.FromImage an image to draw on.
            PictureBox1.Image = New Bitmap(240, 300)
        End If

        ' Draws on the background loaded above, or on a blank one when its file is missing.
        g = Graphics.FromImage(PictureBox1.Image)

        If _Message <> "" Then
            LText = New CustomLabel(_Message, New Font("Tahoma", 8, FontStyle.Regular), Color.DarkBlue, New Point(8, 53), g)
        End If

        ' The label positions are fixed pixel coordinates inside the 240x300 image.
        LBorder1 = New CustomLabel("_____________________________", New Font("Tahoma", 9, FontStyle.Bold), Color.DarkBlue, New Point(4, 75), g)
        LQAnsw = New CustomLabel("    Answered: " + QAnsw, New Font("Tahoma", 8, FontStyle.Regular), Color.DimGray, New Point(10, 91), g)
        LQUnansw = New CustomLabel("Unanswered: " + QUnansw, New Font("Tahoma", 8, FontStyle.Regular), Color.DimGray, New Point(10, 106), g)
        LQMarked = New CustomLabel("       Marked:" + QMarked, New Font("Tahoma", 8, FontStyle.Regular), Color.DimGray, New Point(14, 123), g)
        LViewList = New CustomLabel("View Question List", New Font("Tahoma", 8, FontStyle.Bold), Color.Blue, New Point(120, 92), g)
        LBorder2 = New CustomLabel("_____________________________", New Font("Tahoma", 9, FontStyle.Bold), Color.DarkBlue, New Point(4, 129), g)

        LTitle = New CustomLabel("Test Status", New Font("Tahoma", 8, FontStyle.Bold), Color.DarkBlue, New Point(8, 70), g)

        ' Puts the clickable grid icon next to the "View Question List" text drawn above.
        picQGrid.Location = New Point(168, 112)

        ' g is only valid until this point, so it must not be used after Load_Background returns.
        g.Dispose()
    End Sub

    Private Sub picQGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQGrid.MouseDown
        ' Swapping between image 1 while pressed and image 0 on release gives a pressed look, so
        ' ImageList1 needs at least two images.
        Me.picQGrid.Image = ImageList1.Images(1)
    End Sub
    Private Sub picQGrid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picQGrid.MouseUp
        Me.picQGrid.Image = ImageList1.Images(0)
    End Sub

    Dim g As System.Drawing.Graphics
    ''' <summary>
    ''' Raised by "Return to Test" without any confirmation.
    ''' </summary>
    Public Event ResumeTest()


    Private Sub EndTest_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Me.Dispose()
    End Sub

End Class
