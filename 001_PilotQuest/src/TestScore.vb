''' <summary>
''' Builds and shows a read-only summary of the finished test held in Common.objTest, and lets the
''' user act on it. On Load, DisplayTestScoreView lays out the header, the overall result with its
''' correct/total counts, a score graph and percentage, one numbered row per category with answered
''' questions, and a list of category names, all inside one panel. Each control takes its position
''' from a TestScoreViewProcessor, which tracks the next free location, and a vertical scroll bar
''' moves the panel when the processor asks for one. While drawing, the view fills objHistoryRecord,
''' which MenuItem2 later saves. Clicking a category link stores its ID in SelectedCatID before
''' raising ReviewCategory, so the parent form can read the ID in its handler.
''' </summary>
Public Class TestScore

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Text = Common.AppHeaderName
        ' The help button image is loaded from the shared image folder. If the file does not
        ' exist, ImageList1 stays empty, and the index 0 set in Load then has no image to show.
        Dim ImagePath As String = Common.strBaseAImgPath & "help_bt.jpg"
        Dim myImage As Image
        If System.IO.File.Exists(ImagePath) Then
            If Not IsNothing(myImage) Then
                myImage.Dispose()
            End If
            ' The image is added to ImageList1 here, and Load later assigns that list to the
            ' toolbar and points the help button at index 0.
            myImage = New Bitmap(IO.Path.GetFullPath(ImagePath))
            ImageList1.Images.Add(myImage)
        End If
    End Sub

#Region " Fields "
    ''' <summary>
    ''' Created anew on every call to DisplayTestScoreView and filled as the view is drawn: test,
    ''' user, date, pass flag, overall percentage and one review per category. MenuItem2_Click saves
    ''' this record, so the view must have been built before the save menu can work.
    ''' </summary>
    Private objHistoryRecord As ObjHistory
    ''' <summary>
    ''' Holds Nothing until a category link has been clicked. Each click overwrites it before
    ''' ReviewCategory is raised, so a handler of that event always reads the ID of the link just
    ''' clicked.
    ''' </summary>
    Public ReadOnly Property SelectedCatID() As String
        Get
            Return _SelectedCatID
        End Get
    End Property

    Private _SelectedCatID As String
    ''' <summary>
    ''' The single panel that holds every result control. It is kept between redraws and cleared
    ''' each time, and the scroll bar moves it by changing its Top.
    ''' </summary>
    Private objPanel As System.Windows.Forms.Panel
    ''' <summary>
    ''' Refers to Common.objTest.CategoryList as read at the start of each redraw. A Nothing value
    ''' makes the view throw instead of drawing.
    ''' </summary>
    Private objCategoryList As ArrayList
    ''' <summary>
    ''' Created only when the view processor reports that a scroll bar is needed. It is then reused
    ''' and re-added on later redraws rather than built again.
    ''' </summary>
    Private objScrollBar As System.Windows.Forms.VScrollBar
#End Region

#Region " Form Events "
    '-------------------------------------------------------------------------------
    ' Procedure: TestScore_Load()
    ' Created:   10/11/2003
    ' Purpose:   Paint the main form with TestScore view
    '-------------------------------------------------------------------------------
    Private Sub TestScore_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any exception from building the view, including the "cannot be processed" error for a
        ' missing category list, arrives here. It is shown to the user and the form is then
        ' closed.
        Try
            'Method DisplayTestScoreView Paints the form
            DisplayTestScoreView()
            'Turn off the wait cursor
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            ' The image list and help icon index are set on both the success path and the error
            ' path, so the toolbar looks the same either way.
            tbarTestScore.ImageList = ImageList1
            ToolBarBtnHelp.ImageIndex = 0
        Catch err As Exception
            tbarTestScore.ImageList = ImageList1
            ToolBarBtnHelp.ImageIndex = 0
            MessageBox.Show(err.Message, Common.AppHeaderName)
            ' The form closes after any error from Load has been shown to the user, once Load has
            ' returned: closed in Load, the shown form would be disposed before its menu is set.
            Me.BeginInvoke(New MethodInvoker(AddressOf Close))
        Finally

        End Try
    End Sub
#End Region

#Region " Methods "

    ' Procedure: DisplayTestScoreView()
    ' Created:   11/11/2003
    ' Purpose:   Draw the form
    '-------------------------------------------------------------------------------
    Private Sub DisplayTestScoreView()
        ' Walks the shared test object once, top to bottom, adding controls to objPanel. Each
        ' control reads TCurrentControlLocation before ComputeControlSize is called for it, and
        ' the code relies on that call to move the location on for the next control. Swapping the
        ' two steps would stack controls on top of each other.
        Dim objCategory As Category
        Dim intCounter As Integer
        Try
            'Get the list of category objects associated to this test from the TEST object
            'This list was created when the TEST object was instantiated
            objCategoryList = Common.objTest.CategoryList

            ' Cleared and scrolled back to the top so that a redraw starts from an empty panel at
            ' offset zero.
            If Not IsNothing(objPanel) Then
                objPanel.Controls.Clear()
                objPanel.Top = 0
            End If
            ' The old scroll bar is taken off the form here and is only put back further down if
            ' the new layout still needs it.
            If Not IsNothing(objScrollBar) Then
                Me.Controls.Remove(objScrollBar)
            End If
            If Not IsNothing(objCategoryList) Then
                'Instantiate the view processor
                Dim objViewProcessor As New TestScoreViewProcessor("T1", Me.ClientRectangle)
                If IsNothing(objPanel) Then
                    objPanel = New System.Windows.Forms.Panel
                End If

                ' The toolbar size is passed to the processor before the first control is placed,
                ' since every later location depends on the processor's state.
                objViewProcessor.TToolbarSize = Me.tbarTestScore.Size

                Dim lblName As System.Windows.Forms.Label
                Dim lblDate As System.Windows.Forms.Label
                Dim lblOverallScore As System.Windows.Forms.Label
                Dim lblCatScore1 As System.Windows.Forms.Label
                Dim lblCatScore2 As System.Windows.Forms.Label
                Dim lblCatScore3 As System.Windows.Forms.Label
                Dim lblCatScore4 As System.Windows.Forms.Label
                Dim lblCatScore5 As System.Windows.Forms.Label
                Dim lblScorePercentage As System.Windows.Forms.Label
                Dim objLinkLabel As CLinkLabel
                ' Build the header for the TestScore view
                objHistoryRecord = New ObjHistory
                objHistoryRecord.TestID = Common.objTest.TestID
                ' UserID is converted with CInt here and again in the Name label. GetUserName
                ' compares it as a Double against each user's ID.
                objHistoryRecord.UserID = CInt(Common.objTest.UserID)
                objHistoryRecord.TestDate = DateTime.Now
                Dim ccTestName As New CustomBox
                '********* TEST NAME *******
                With ccTestName
                    .Text = "TEST: " & Common.objTest.GetBaseTestDescription(Common.objTest.TestID)
                    .Font = New Font(Common.objDAL.GetFaceFont, Common.objDAL.GetSizeFont, System.Drawing.FontStyle.Bold)
                    .Location = objViewProcessor.TCurrentControlLocation
                    ' Unlike the other controls, the test name box passes the control itself to
                    ' ComputeControlSize, not a text length.
                    .Size = objViewProcessor.ComputeControlSize(ccTestName, "Overview")
                    .Refresh()
                End With
                objPanel.Controls.Add(ccTestName)
                '********* NAME *******
                lblName = New System.Windows.Forms.Label
                With lblName
                    .Text = "Name: " & GetUserName(CInt(Common.objTest.UserID))
                    .Font = New Font(Common.objDAL.GetFaceFont, Common.objDAL.GetSizeFont, System.Drawing.FontStyle.Regular)
                    .Location = objViewProcessor.TCurrentControlLocation
                    ' Widths come from the processor and are worked out from the text length and a
                    ' named layout kind, not from measuring the font.
                    .Size = objViewProcessor.ComputeControlSize(.Text.Length, "Overview")
                    .Show()
                End With
                objPanel.Controls.Add(lblName)
                '********* DATE *******
                lblDate = New System.Windows.Forms.Label
                With lblDate
                    .Text = "Date: " & DateTime.Today.ToShortDateString
                    .Font = New Font("Tahoma", 9, System.Drawing.FontStyle.Regular)
                    .Location = objViewProcessor.TCurrentControlLocation
                    .Size = objViewProcessor.ComputeControlSize(.Text.Length, "Date")
                    .Show()
                End With
                objPanel.Controls.Add(lblDate)
                '********* SPACER *******
                objViewProcessor.ComputeControlSize(8, "Spacer")
                '********* OVERALL *******
                lblOverallScore = New System.Windows.Forms.Label
                With lblOverallScore
                    .Text = "OVERALL: "
                    .Font = New Font("Tahoma", 9, System.Drawing.FontStyle.Bold)
                    .Location = objViewProcessor.TCurrentControlLocation
                    .Size = objViewProcessor.ComputeControlSize(.Text.Length, "Overall")
                    .Show()
                End With
                objPanel.Controls.Add(lblOverallScore)
                '********* OPASSED *******
                Dim lblOPassed As New System.Windows.Forms.Label
                With lblOPassed
                    ' TestStatus picks the text. The leading space is part of the string, and the
                    ' comparison below depends on it exactly.
                    .Text = IIf(Common.objTest.TestStatus, " PASSED", " FAILED")
                    .Font = New Font("Tahoma", 9, System.Drawing.FontStyle.Regular)
                    .Location = objViewProcessor.TCurrentControlLocation
                    .Size = objViewProcessor.ComputeControlSize(.Text.Length, "Score")
                    .Show()
                End With
                ' The history record's Completed flag is read back from the label text, so it
                ' follows TestStatus only while both strings match " PASSED" exactly.
                If lblOPassed.Text = " PASSED" Then
                    objHistoryRecord.Completed = True
                Else
                    objHistoryRecord.Completed = False
                End If
                objPanel.Controls.Add(lblOPassed)
                ' Moves the layout position 20 pixels to the right on the same row, which opens a
                ' gap between the pass/fail text and the bracketed counts.
                objViewProcessor.TCurrentControlLocation = New System.Drawing.Point(objViewProcessor.TCurrentControlLocation.X + 20, objViewProcessor.TCurrentControlLocation.Y)
                '********* OVERALL CAT QUESTIONS & GRADE *******
                lblCatScore1 = New System.Windows.Forms.Label
                With lblCatScore1
                    .Text = "("
                    .TextAlign = ContentAlignment.TopCenter
                    .Font = New Font("Tahoma", 7, System.Drawing.FontStyle.Regular)
                    .ForeColor = System.Drawing.Color.DarkRed
                    ' The brackets and slash sit 2 pixels lower than the numbers and use a smaller
                    ' font. They take their position from the current location but are offset by
                    ' hand.
                    .Location = New System.Drawing.Point(objViewProcessor.TCurrentControlLocation.X, objViewProcessor.TCurrentControlLocation.Y + 2)
                    .Size = objViewProcessor.ComputeControlSize(.Text.Length, "CatQGrade2")
                    .Show()
                End With
                objPanel.Controls.Add(lblCatScore1)
                lblCatScore2 = New System.Windows.Forms.Label
                With lblCatScore2
                    ' The "{0,3}" format right-aligns the count in three characters, so 7 becomes
                    ' "  7" and 12 becomes " 12", which keeps the columns lined up.
                    .Text = String.Format("{0,3}", Common.CatNoCorrectQuestions)
                    .TextAlign = ContentAlignment.TopRight
                    .ForeColor = System.Drawing.Color.DarkBlue
                    .Font = New Font("Tahoma", 8, System.Drawing.FontStyle.Regular)
                    .Location = objViewProcessor.TCurrentControlLocation
                    .Size = objViewProcessor.ComputeControlSize(.Text.Length, "CatQGrade1")
                    .Show()
                End With
                objPanel.Controls.Add(lblCatScore2)
                lblCatScore3 = New System.Windows.Forms.Label
                With lblCatScore3
                    .Text = "/"
                    .TextAlign = ContentAlignment.TopCenter
                    .Font = New Font("Tahoma", 7, System.Drawing.FontStyle.Regular)
                    .ForeColor = System.Drawing.Color.Black
                    .Location = New System.Drawing.Point(objViewProcessor.TCurrentControlLocation.X, objViewProcessor.TCurrentControlLocation.Y + 2)
                    .Size = objViewProcessor.ComputeControlSize(.Text.Length, "CatQGrade2")
                    .Show()
                End With
                objPanel.Controls.Add(lblCatScore3)
                lblCatScore4 = New System.Windows.Forms.Label
                With lblCatScore4
                    .Text = String.Format("{0,3}", Common.CatNoQuestions)
                    .TextAlign = ContentAlignment.TopRight
                    .Font = New Font("Tahoma", 8, System.Drawing.FontStyle.Regular)
                    .ForeColor = System.Drawing.Color.Black
                    .Location = objViewProcessor.TCurrentControlLocation
                    .Size = objViewProcessor.ComputeControlSize(.Text.Length, "CatQGrade1")
                    .Show()
                End With
                objPanel.Controls.Add(lblCatScore4)
                lblCatScore5 = New System.Windows.Forms.Label
                With lblCatScore5
                    .Text = ")"
                    .TextAlign = ContentAlignment.TopCenter
                    .Font = New Font("Tahoma", 7, System.Drawing.FontStyle.Regular)
                    .ForeColor = System.Drawing.Color.DarkRed
                    .Location = New System.Drawing.Point(objViewProcessor.TCurrentControlLocation.X, objViewProcessor.TCurrentControlLocation.Y + 2)
                    .Size = objViewProcessor.ComputeControlSize(.Text.Length, "CatQGrade2")
                    .Show()
                End With
                objPanel.Controls.Add(lblCatScore5)
                ' The shared counters are set to zero after the overall figures are shown. The
                ' category loop then reads these same fields, so without this reset the first
                ' category would show the overall values.
                Common.CatNoQuestions = 0
                Common.CatNoCorrectQuestions = 0
                '********* OVERALL SCORE GRAPH *******
                Dim gPointActual As System.Drawing.Point = objViewProcessor.TCurrentControlLocation
                gPointActual.Y += 3
                ' The overall graph takes its pass/fail colouring from TestStatus. The category
                ' graphs below work out pass/fail from their own grade instead.
                Dim OverallScoreGraph As New ScoreLineGraph(gPointActual, objViewProcessor.ComputeControlSize(0, "OverallScoreGraph"), Common.objTest.OverallTestPercentage, Common.objTest.TestStatus)
                objPanel.Controls.Add(OverallScoreGraph)
                '********* SCORE PERCENTAGE ****
                lblScorePercentage = New System.Windows.Forms.Label
                With lblScorePercentage
                    .Text = Common.objTest.OverallTestPercentage.ToString & "%"
                    .TextAlign = ContentAlignment.TopRight
                    .Font = New Font("Tahoma", 8, System.Drawing.FontStyle.Bold)
                    .Location = New System.Drawing.Point(objViewProcessor.TCurrentControlLocation.X, objViewProcessor.TCurrentControlLocation.Y + 3)
                    .Size = objViewProcessor.ComputeControlSize(.Text.Length, "ScoreGraphPercentage")
                    .Show()
                End With
                ' The history record stores the same overall percentage that the label shows.
                objHistoryRecord.Percentage = Common.objTest.OverallTestPercentage
                objPanel.Controls.Add(lblScorePercentage)
                '********* SPACER *******
                objViewProcessor.ComputeControlSize(8, "Spacer")
                '********* CATEGORIES *******
                Dim lblCategories As New System.Windows.Forms.Label
                With lblCategories
                    .Text = "CATEGORIES:"
                    .Font = New Font("Tahoma", 10, System.Drawing.FontStyle.Bold)
                    .Location = objViewProcessor.TCurrentControlLocation
                    .Size = objViewProcessor.ComputeControlSize(.Text.Length, "Overview")
                    .Show()
                End With
                objPanel.Controls.Add(lblCategories)
                ' Build the Category list
                intCounter = 1
                Dim arrLCats As New ArrayList
                Dim arrReview As New ArrayList
                For Each objCategory In objCategoryList
                    ' The grade is read before the counter labels are built. The labels then read
                    ' Common.CatNoCorrectQuestions and Common.CatNoQuestions, which hold whatever
                    ' they contain after this call.
                    Dim grade As Integer = Common.objTest.ComputeCategoryGrade(objCategory.CatID)
                    ' Screen only those categories where at least one question was answered
                    If grade > -1 Then
                        arrLCats.Add(intCounter.ToString & ". " & objCategory.Description)
                        Dim blnResult As Boolean = False
                        'Check if any questions were asked from this category
                        For Each qst As Question In Common.objTest.QuestsList.Values
                            If qst.CatID = objCategory.CatID Then
                                blnResult = True
                                Exit For
                            End If
                        Next

                        If blnResult Then
                            '********** LABELS *****
                            objLinkLabel = New CLinkLabel
                            With objLinkLabel
                                ' The trimmed category ID is carried on the link.
                                ' LabelCategory_Clicked reads it back from the sender to fill
                                ' SelectedCatID.
                                .ID = Trim(CStr(objCategory.CatID))
                                .CText = intCounter.ToString & ". "
                                .CFont = New Font("Tahoma", 9, System.Drawing.FontStyle.Underline)
                                .CForeColor = System.Drawing.Color.Blue
                                .Location = objViewProcessor.TCurrentControlLocation
                                .CSize = objViewProcessor.ComputeControlSize(.Text.Length, "CatIndex")
                                .Show()
                            End With
                            ' The link is new, so removing the handler first has no effect here.
                            ' The pair leaves exactly one Click subscription in place.
                            RemoveHandler objLinkLabel.Click, AddressOf LabelCategory_Clicked
                            AddHandler objLinkLabel.Click, AddressOf LabelCategory_Clicked
                            objPanel.Controls.Add(objLinkLabel)
                        Else
                            '********** LABELS *****
                            Dim lblACategory As New System.Windows.Forms.Label
                            With lblACategory
                                .Text = intCounter.ToString & ". "
                                .Font = New Font("Tahoma", 9, System.Drawing.FontStyle.Regular)
                                .ForeColor = System.Drawing.Color.Black
                                .Location = objViewProcessor.TCurrentControlLocation
                                .Size = objViewProcessor.ComputeControlSize(.Text.Length, "CatIndex")
                                .Show()
                            End With
                            objPanel.Controls.Add(lblACategory)
                        End If

                        lblCatScore1 = New System.Windows.Forms.Label
                        With lblCatScore1
                            .Text = "("
                            .TextAlign = ContentAlignment.TopCenter
                            .Font = New Font("Tahoma", 7, System.Drawing.FontStyle.Regular)
                            .ForeColor = System.Drawing.Color.DarkRed
                            .Location = New System.Drawing.Point(objViewProcessor.TCurrentControlLocation.X, objViewProcessor.TCurrentControlLocation.Y + 2)
                            .Size = objViewProcessor.ComputeControlSize(.Text.Length, "CatQGrade2")
                            .Show()
                        End With
                        objPanel.Controls.Add(lblCatScore1)
                        lblCatScore2 = New System.Windows.Forms.Label
                        With lblCatScore2
                            .Text = String.Format("{0,3}", Common.CatNoCorrectQuestions)
                            .TextAlign = ContentAlignment.TopRight
                            .ForeColor = System.Drawing.Color.DarkBlue
                            .Font = New Font("Tahoma", 8, System.Drawing.FontStyle.Regular)
                            .Location = objViewProcessor.TCurrentControlLocation
                            .Size = objViewProcessor.ComputeControlSize(.Text.Length, "CatQGrade1")
                            .Show()
                        End With
                        objPanel.Controls.Add(lblCatScore2)
                        lblCatScore3 = New System.Windows.Forms.Label
                        With lblCatScore3
                            .Text = "/"
                            .TextAlign = ContentAlignment.TopCenter
                            .Font = New Font("Tahoma", 7, System.Drawing.FontStyle.Regular)
                            .ForeColor = System.Drawing.Color.Black
                            .Location = New System.Drawing.Point(objViewProcessor.TCurrentControlLocation.X, objViewProcessor.TCurrentControlLocation.Y + 2)
                            .Size = objViewProcessor.ComputeControlSize(.Text.Length, "CatQGrade2")
                            .Show()
                        End With
                        objPanel.Controls.Add(lblCatScore3)
                        lblCatScore4 = New System.Windows.Forms.Label
                        With lblCatScore4
                            .Text = String.Format("{0,3}", Common.CatNoQuestions)
                            .TextAlign = ContentAlignment.TopRight
                            .Font = New Font("Tahoma", 8, System.Drawing.FontStyle.Regular)
                            .ForeColor = System.Drawing.Color.Black
                            .Location = objViewProcessor.TCurrentControlLocation
                            .Size = objViewProcessor.ComputeControlSize(.Text.Length, "CatQGrade1")
                            .Show()
                        End With
                        objPanel.Controls.Add(lblCatScore4)
                        lblCatScore5 = New System.Windows.Forms.Label
                        With lblCatScore5
                            .Text = ")"
                            .TextAlign = ContentAlignment.TopCenter
                            .Font = New Font("Tahoma", 7, System.Drawing.FontStyle.Regular)
                            .ForeColor = System.Drawing.Color.DarkRed
                            .Location = New System.Drawing.Point(objViewProcessor.TCurrentControlLocation.X, objViewProcessor.TCurrentControlLocation.Y + 2)
                            .Size = objViewProcessor.ComputeControlSize(.Text.Length, "CatQGrade2")
                            .Show()
                        End With
                        objPanel.Controls.Add(lblCatScore5)
                        'Draw score line graph
                        Dim gPoint As System.Drawing.Point = objViewProcessor.TCurrentControlLocation
                        gPoint.Y += 3
                        Dim CategoryScoreGraph As ScoreLineGraph
                        ' A grade below the pass mark draws a failing graph, and a grade equal to
                        ' or above it draws a passing one. With a pass mark of 70, a grade of 69
                        ' fails and 70 passes.
                        If grade < Common.objTest.PercentageToPass Then
                            CategoryScoreGraph = New ScoreLineGraph(gPoint, objViewProcessor.ComputeControlSize(0, "CategoryScoreGraph"), grade, False)
                        Else
                            CategoryScoreGraph = New ScoreLineGraph(gPoint, objViewProcessor.ComputeControlSize(0, "CategoryScoreGraph"), grade, True)
                        End If
                        objPanel.Controls.Add(CategoryScoreGraph)
                        lblScorePercentage = New System.Windows.Forms.Label
                        With lblScorePercentage
                            .Text = grade.ToString & "%"
                            .TextAlign = ContentAlignment.TopRight
                            .Font = New Font("Tahoma", 8, System.Drawing.FontStyle.Bold)
                            .Location = objViewProcessor.TCurrentControlLocation
                            .Size = objViewProcessor.ComputeControlSize(.Text.Length, "CatScoreGraphPercentage")
                            .Show()
                        End With
                        objPanel.Controls.Add(lblScorePercentage)
                        intCounter += 1
                    End If
                    'Add each category into the array of reviews
                    arrReview.Add(New ObjReview(objCategory.CatID, Common.objTest.ComputeCategoryNoQuest(objCategory.CatID), Common.objTest.ComputeCategoryGrade(objCategory.CatID)))
                    ' The counters are reset after each category, whether or not it was shown, so
                    ' the next category's labels start from zero.
                    Common.CatNoQuestions = 0
                    Common.CatNoCorrectQuestions = 0
                Next
                objHistoryRecord.Reviews = arrReview
                '********* SPACER *******
                objViewProcessor.ComputeControlSize(10, "Spacer")
                '********* LIST OF CATEGORIES *******
                Dim strCategoryName As String
                ' The names are written after all rows, as a numbered list. Its numbers match the
                ' row numbers because both were built from the same counter.
                For Each strCategoryName In arrLCats
                    Dim lblCategory As New System.Windows.Forms.Label
                    With lblCategory
                        .Text = strCategoryName
                        .Font = New Font("Tahoma", 9, System.Drawing.FontStyle.Regular)
                        .ForeColor = System.Drawing.Color.DimGray
                        .Location = objViewProcessor.TCurrentControlLocation
                        .Size = objViewProcessor.ComputeControlSize(.Text.Length, "Overview")
                        .Show()
                    End With
                    objPanel.Controls.Add(lblCategory)
                Next

                arrLCats = Nothing
                ' The panel takes the total size the processor built up while placing every
                ' control above, so it must be set only after the last control.
                objPanel.Size = objViewProcessor.TPanelSize
                Me.Controls.Add(objPanel)
                objPanel.Show()
                ' The processor decides whether a scroll bar is needed.
                If objViewProcessor.ScrollBar = True Then
                    If IsNothing(objScrollBar) Then
                        objScrollBar = New System.Windows.Forms.VScrollBar
                    End If
                    ' The value is reset to zero on every redraw, to match the panel's Top being
                    ' reset at the start.
                    objScrollBar.Value = 0
                    objScrollBar.Height = Me.ClientSize.Height
                    objScrollBar.Left = objPanel.Size.Width
                    objScrollBar.Minimum = 0
                    ' The range is the panel height plus 60, minus the visible height. With a 500
                    ' pixel panel and a 268 pixel client area, Maximum is 292. A Windows Forms
                    ' scroll bar lets the user reach only Maximum − LargeChange + 1, which is 243
                    ' here.
                    objScrollBar.Maximum = (objPanel.Height + 60) - Me.ClientSize.Height
                    objScrollBar.SmallChange = 10
                    objScrollBar.LargeChange = 50
                    ' The scroll bar object is reused across redraws, so removing the handler
                    ' first stops ValueChanged from being handled more than once.
                    RemoveHandler objScrollBar.ValueChanged, AddressOf VScrollBar_ValueChanged
                    AddHandler objScrollBar.ValueChanged, AddressOf VScrollBar_ValueChanged
                    Me.Controls.Add(objScrollBar)
                End If
            Else
                ' Raised when the test has no category list. Load catches it, shows the message
                ' and closes the form.
                Throw New Exception("The view cannot be processed!")
            End If

        Catch objException As Exception
            ' Rethrown unchanged, so the caller (Load) shows the message to the user.
            Throw
        Finally

        End Try
    End Sub
    '----------------------------------------------------------------------------------
    ' Procedure: VScrollBar_ValueChanged()
    ' Created:   11/11/2003
    ' Purpose:   An event handler for:
    '            1. Moving the panel with added labels up/down with the scroll bar
    '----------------------------------------------------------------------------------
    Private Sub VScrollBar_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Moves the panel up by the scroll value, with a 5 pixel top margin. Value 0 gives Top 5,
        ' and value 243 gives Top -238.
        objPanel.Top = (-objScrollBar.Value) + 5
    End Sub

    ''' <summary>
    ''' Returns the name of the first user in Common._objApp.Users whose ID equals ID. Under VB
    ''' rules for a function with no match, the result is Nothing, and the Name label then reads
    ''' "Name: ".
    ''' </summary>
    Private Function GetUserName(ByVal ID As Integer) As String
        Dim objUser As IDName
        For Each objUser In Common._objApp.Users
            If CDbl(objUser.UserID) = ID Then
                GetUserName = objUser.UserName
                Exit For
            End If
        Next
    End Function
    '-------------------------------------------------------------------------------
    ' Procedure: LabelCategory_Clicked()
    ' Created:   11/11/2003
    ' Purpose:   This is the event handler for the category labels 
    '            related to the TestScore view. It raises the event to ask for 
    '            the next view and stores the Category ID
    ' Input:     Category ID from the label field .ID
    '-------------------------------------------------------------------------------
    Private Sub LabelCategory_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        'Turn on the wait cursor
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' The sender is expected to be one of the category links, since only those are wired to
        ' this handler.
        Dim objLabel As CLinkLabel = CType(sender, CLinkLabel)
        _SelectedCatID = objLabel.ID
        'Raise the event handled by the parent form
        RaiseEvent ReviewCategory()
    End Sub
    '-------------------------------------------------------------------------------
    ' Procedure: MenuItem3_Click()
    ' Created:   11/11/2003
    ' Purpose:   Raises the event requesting the current TEST to be terminated
    '-------------------------------------------------------------------------------
    Private Sub MenuItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        'Raise the event handled by the parent form
        RaiseEvent TerminateTest()
    End Sub
    '-------------------------------------------------------------------------------
    ' Procedure: MenuItem2_Click()
    ' Created:   11/11/2003
    ' Purpose:   Saves the results of the current TEST into the history
    '-------------------------------------------------------------------------------
    Private Sub MenuItem2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        Try
            ' Inserts the record built by the last DisplayTestScoreView. The menu is disabled only
            ' after a successful insert, so the same results cannot be saved twice. After a failed
            ' insert or an exception it stays enabled, so the user can try again.
            If Common.objDAL.InsertHistoryRecord(objHistoryRecord) Then
                MessageBox.Show("Test results saved!", Common.AppHeaderName)
                MenuItem2.Enabled = False
            Else
                MessageBox.Show("Error: Test results not saved!", Common.AppHeaderName)
            End If
        Catch objException As Exception
            MessageBox.Show(objException.Message, Common.AppHeaderName)
        End Try
    End Sub
    '-------------------------------------------------------------------------------
    ' Procedure: tbarTestScore_ButtonClick()
    ' Created:   20/11/2003
    ' Purpose:   This is the click event handler for the HELP button 
    '-------------------------------------------------------------------------------
    Private Sub tbarTestScore_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbarTestScore.ButtonClick
        ' The button's position in the toolbar picks the action. Only position 1 does anything: it
        ' opens the "TestScore" help chapter.
        Dim intButton As Integer = tbarTestScore.Buttons.IndexOf(e.Button)
        Dim objHelpChapter As HelpChapter
        Select Case intButton
            Case 1
                objHelpChapter = New HelpChapter("TestScore", False)
                objHelpChapter.ShowHelpChapter()
        End Select
    End Sub
    ''' <summary>
    ''' Disposes the form as soon as it starts closing.
    ''' </summary>
    Private Sub TestScore_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dispose(True)
    End Sub
#End Region
#Region " Events "
    Public Event CloseAll()
    ''' <summary>
    ''' Raised only after _SelectedCatID has been set, so the parent can read SelectedCatID inside
    ''' its handler.
    ''' </summary>
    Public Event ReviewCategory()
    ''' <summary>
    ''' Raised from the terminate menu item; this form itself takes no further action.
    ''' </summary>
    Public Event TerminateTest()
    Public Event EndTest()
#End Region
End Class
