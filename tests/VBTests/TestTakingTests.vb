''' <summary>
''' Taking the shipped trial test: drawing the questions, answering them, grading and saving, as
''' TestOptions, TestView and TestScore join Test and QStatus.
''' </summary>
<Collection("registry")>
Public Class TestTakingTests

    Public Sub New()
        ' Every test gets a fresh data copy and a new application object. Sharing the "registry"
        ' collection keeps these tests from running alongside StartTests, which sets the same
        ' PilotQuest.Common paths.
        TestDevice.UseFreshApp()
    End Sub

    ' The Test that TestOptions builds for the trial: the user, random order, number of questions.
    Private Shared Function StartTrial(ByVal Randomized As Boolean, ByVal Count As String) As Test
        ' Tests(0) is the shipped trial in the fresh application. The new Test keeps its ID, base,
        ' image, pass and time settings, but takes user 1 and the given randomization and count.
        Dim trial As Test = CType(PilotQuest.Common._objApp.Tests(0), Test)
        ' The Test is also stored as the shared objTest. TestScore, TestView, EndTest and Review
        ' are created later without being handed a test.
        PilotQuest.Common.objTest = New Test(trial.TestID, 1, Randomized, Count, trial.Base, trial.DisplayImgs, trial.PercentageToPass, trial.ElapseTime)
        Return PilotQuest.Common.objTest
    End Function

    ' Shows each question as TestView does and picks the given answers (none skips it).
    Private Shared Sub Answer(ByVal test As Test, ByVal picks As Dictionary(Of Integer, Integer()))
        For Each status As QStatus In test.QuestStatusList
            ' Each question is loaded before its picks are added. A question with no entry in
            ' picks keeps an empty selection and counts as skipped.
            test.GetQuestion(status.QuestID)
            If picks.ContainsKey(status.QuestID) Then
                For Each ansID As Integer In picks(status.QuestID)
                    ' The answer ID serves as both key and value, the same form the other tests
                    ' here use.
                    status.SelectedAnswerIDsList.Add(ansID, ansID)
                Next
            End If
        Next
    End Sub

    <Fact>
    Public Sub TrialTest_IsGradedPerCategoryAndSavedToHistory()
        Dim test As Test = StartTrial(False, "60")
        ' A count of 60 is held to the trial's eight questions, and the number comes back as a
        ' string.
        Assert.Equal("8", test.NumberOfQuestions)
        ' Six right, question 4 wrong, question 7 skipped.
        Answer(test, New Dictionary(Of Integer, Integer()) From {{1, {1}}, {2, {5, 6}}, {3, {9}}, {4, {13}}, {5, {15, 16}}, {6, {19}}, {8, {26}}})

        ' Six right of eight gives 6 * 100 / 8 = 75; the skipped question 7 counts against it.
        Assert.Equal(75, test.OverallTestPercentage)
        Assert.True(test.TestStatus)
        ' Category 1 has 3 questions, all right. Category 2 has 2 with question 4 wrong, so 50.
        ' Category 3 has 3 with question 7 skipped, so 2 * 100 / 3 = 66.67, cut to 66, not
        ' rounded.
        Assert.Equal({100, 50, 66}, {test.ComputeCategoryGrade(1), test.ComputeCategoryGrade(2), test.ComputeCategoryGrade(3)})

        Dim score As New TestScore
        score.Show()
        ' The save handler is invoked directly with no sender, and its confirmation box is
        ' answered OK.
        Assert.Equal({"Test results saved!"}, TestDevice.Answering(DialogResult.OK, Sub() TestDevice.CallPrivate(score, "MenuItem2_Click", Nothing, EventArgs.Empty)))
        score.Close()
        ' The first history entry of user 1 for the trial.
        Dim saved As ObjHistory = PilotQuest.Common.objDAL.GetTestsByUserID("PQ_Trial", 1)(0)
        Assert.Equal(75, saved.Percentage)
        Assert.True(saved.Completed)
        ' Each review reads category:questions:percentage and matches the grades computed above.
        Assert.Equal({"1:3:100", "2:2:50", "3:3:66"}, saved.Reviews.Cast(Of ObjReview).Select(Function(r) r.CatID & ":" & r.NoQuest & ":" & r.Percentage))
    End Sub

    <Fact>
    Public Sub Score_ShowsADrawingErrorAndCloses()
        StartTrial(False, "All")
        ' Dropping Config from the main database makes drawing the score fail.
        TestDevice.Exec(PilotQuest.Common.SQL_CE_PilotQuestDB, "DROP TABLE Config")
        Dim score As New TestScore
        ' Only one error box is shown.
        Assert.Single(TestDevice.Answering(DialogResult.OK, Sub() score.Show()))
        ' DoEvents lets the pending messages run before the form's disposal is checked.
        Application.DoEvents()
        Assert.True(score.IsDisposed)
    End Sub

    <Fact>
    Public Sub EndTest_DrawsItsCountsWithoutTheBackgroundFileAndKeepsTheLabelsFont()
        StartTrial(False, "All")
        ' The background picture is removed from the copied image folder, so EndTest must draw its
        ' counts without it.
        IO.File.Delete(PilotQuest.Common.strBaseAImgPath & "endtestbk.jpg")
        Dim screen As New EndTest
        screen.Show()
        Assert.NotNull(TestDevice.FieldOf(Of PictureBox)(screen, "_PictureBox1").Image)
        screen.Close()

        Using picture As New Bitmap(240, 50), g As Graphics = Graphics.FromImage(picture)
            Dim label As New CustomLabel("Answered: 3", New Font("Tahoma", 8), Color.Black, Point.Empty, g)
            ' Drawing the label onto a 240 x 50 bitmap must show no message box.
            Assert.Empty(TestDevice.Answering(DialogResult.OK, Sub() label.DrawLabel()))
        End Using
    End Sub

    ' Lines counted for text at a width of 100 px: by the score's and the review's layout, and
    ' by the text box that draws it.
    <Fact>
    Public Sub TextLayouts_CountEmptyLinesAndLongTexts()
        Dim font As New Font("Tahoma", 9)
        Dim wide As String = "one two three four five six seven eight nine ten"
        Dim score = Function(text As String) As Integer
                        ' A new processor is built for each call, so _NrLines holds the count of
                        ' one text only. The 1 x 1 bitmap only supplies a Graphics to measure
                        ' with.
                        Dim layout As New TestScoreViewProcessor("T1", New Rectangle(0, 0, 240, 300))
                        layout.GetHeightText(Graphics.FromImage(New Bitmap(1, 1)), text, font, 100)
                        Return TestDevice.FieldOf(Of Integer)(layout, "_NrLines")
                    End Function
        Dim review = Function(text As String) As Integer
                         Dim layout As New ReviewProcessor("T1", New Rectangle(0, 0, 240, 300), 0)
                         layout.GetHeightText(Graphics.FromImage(New Bitmap(1, 1)), text, font, 100)
                         Return TestDevice.FieldOf(Of Integer)(layout, "_NrLines")
                     End Function
        Dim box = Function(text As String) New CustomBox(text, Point.Empty, 100)._NumberLines

        ' "a", empty, "b" gives 3, so an empty middle line counts. A leading line break before "b"
        ' gives 2.
        Assert.Equal({3, 2}, {score("a" & vbLf & vbLf & "b"), score(vbLf & "b")})
        ' One more empty line before the wide text adds exactly one line, however many lines that
        ' text wraps to.
        Assert.Equal(score("a" & vbLf & wide) + 1, score("a" & vbLf & vbLf & wide))
        ' The review's layout splits on vbCrLf, where the score's splits on vbLf.
        Assert.Equal({3, 2}, {review("a" & vbCrLf & vbCrLf & "b"), review(vbCrLf & "b")})
        Assert.Equal(review("a" & vbCrLf & wide) + 1, review("a" & vbCrLf & vbCrLf & wide))
        Assert.Equal({3, 2}, {box("a" & vbLf & vbLf & "b"), box(vbLf & "b")})
        ' Fifty short lines give 50, so the box sets no lower cap.
        Assert.Equal(50, box(String.Join(vbLf, Enumerable.Range(1, 50))))
    End Sub

    <Fact>
    Public Sub Progress_CountsAnsweredQuestionsAndNotMarks()
        Dim test As Test = StartTrial(False, "All")
        objViewOption = New ViewOption(False, False, False, False)
        Dim view As New TestView(False)
        view.Show()
        ' Each press calls the toolbar's private click handler, with TBView as sender and the
        ' pressed button in the event args.
        Dim press = Sub(button As ToolBarButton) TestDevice.CallPrivate(view, "ToolBar1_ButtonClick", view.TBView, New ToolBarButtonClickEventArgs(button))
        test.QuestStatusList(0).SelectedAnswerIDsList.Add(1, 1)
        press(view.ToolBarBtnAnswer)
        press(view.ToolBarBtnPrevious)
        For Each button In {view.ToolBarBtnMark, view.ToolBarBtnMark, view.ToolBarBtnMark, view.ToolBarBtnAnswer}
            press(button)
        Next
        ' Only the first question has a pick, and three marks do not add to it: 1 of 8 is 12.5,
        ' shown as 12.
        Assert.Equal(12, test.PercentageComplete)
        view.Close()
    End Sub

    <Fact>
    Public Sub Answer_IsRightOnlyWithExactlyTheCorrectPicks()
        Dim test As Test = StartTrial(False, "All")
        ' Counter is set to the second question, matching the status taken at index 1 that the
        ' checks below read.
        test.Counter = 1
        Dim lights As QStatus = test.QuestStatusList(1)
        test.GetQuestion(lights.QuestID)

        ' Picks 5 alone, then 5 and 7, then 5 and 6. Only the last matches the right set exactly:
        ' a missing pick fails and so does an extra one.
        lights.SelectedAnswerIDsList.Add(5, 5)
        Assert.False(test.IsQuestionAnswersCorrect())
        lights.SelectedAnswerIDsList.Add(7, 7)
        Assert.False(test.IsQuestionAnswersCorrect())
        lights.SelectedAnswerIDsList.Remove(7)
        lights.SelectedAnswerIDsList.Add(6, 6)
        Assert.True(test.IsQuestionAnswersCorrect())
        ' One right of eight; the questions never shown count as wrong.
        Assert.Equal(12, test.OverallTestPercentage)
        ' At 12 percent the test is not passed.
        Assert.False(test.TestStatus)
    End Sub

    <Fact>
    Public Sub Selection_KeepsTheDrawnQuestionsUpToThoseThereAre()
        Dim one As Test = StartTrial(True, "1")
        ' A count of "1" draws a single question.
        Assert.Equal(1, one.QuestStatusList.Count)
        Assert.Equal("1", one.NumberOfQuestions)

        Dim all As Test = StartTrial(True, "30")
        ' A count of 30 is held to the 8 there are. The draw is random, so the IDs are sorted
        ' before being compared with each of 1 to 8 once.
        Assert.Equal("8", all.NumberOfQuestions)
        Assert.Equal({1, 2, 3, 4, 5, 6, 7, 8}, all.QuestStatusList.Cast(Of QStatus).Select(Function(q) q.QuestID).OrderBy(Function(id) id))
    End Sub

    <Fact>
    Public Sub Question_ThatCannotBeBuiltIsShownAsAnErrorAndNotKept()
        TestDevice.Exec(PilotQuest.Common.SQL_CE_TestsRoot & "PQ_Trial.sdf", "CREATE TABLE q AS SELECT * FROM Questions; DROP TABLE Questions; " &
                        "ALTER TABLE q RENAME TO Questions; UPDATE Questions SET Img = NULL WHERE QuestID = 2")
        Dim test As Test = StartTrial(False, "All")
        Dim question As Question = Nothing

        ' Building question 2 shows one error box, answered OK, whose text starts with the DBNull
        ' conversion.
        Assert.StartsWith("Conversion from type 'DBNull'", TestDevice.Answering(DialogResult.OK, Sub() question = test.GetQuestion(2)).Single())

        Assert.Null(question)
        ' The failed question is neither returned nor added to the loaded questions.
        Assert.False(test.QuestsList.Contains(2))
    End Sub

    ' The texts of the question links in the review of category 1.
    Private Shared Function Reviewed() As String()
        Dim review As New Review("1")
        ' The message texts come first, then the link texts of objPanel. When the review has no
        ' objPanel, ?. yields Nothing and only the messages are returned.
        Dim shown = TestDevice.Answering(DialogResult.OK, Sub() review.Show())
        Dim links = TestDevice.FieldOf(Of Panel)(review, "objPanel")?.Controls.OfType(Of CLinkLabel).Select(Function(l) l.CText).ToArray()
        review.Close()
        Return shown.Concat(If(links, {})).ToArray()
    End Function

    <Fact>
    Public Sub Review_ListsOnlyTheQuestionsOfItsCategory()
        ' Question 4 (Meteorology) under an Air Law code.
        TestDevice.Exec(PilotQuest.Common.SQL_CE_TestsRoot & "PQ_Trial.sdf", "UPDATE Questions SET SMKCode = 'SMK01' WHERE QuestID = 4")
        Dim test As Test = StartTrial(False, "All")
        Answer(test, New Dictionary(Of Integer, Integer()) From {{1, {1}}})

        ' Category 1 still shows three links, so question 4 under an Air Law code is not added.
        ' The links are sorted because their order is not part of the check.
        Assert.Equal({"1. ", "2. ", "3. "}, Reviewed().OrderBy(Function(link) link))

        ' A test without loaded questions has nothing to review.
        PilotQuest.Common.objTest = CType(PilotQuest.Common._objApp.Tests(0), Test)
        ' With the application's own trial, whose questions were never loaded, only the message
        ' box shows and no links follow.
        Assert.Equal({"Review page be displayed!"}, Reviewed())
    End Sub

    <Fact>
    Public Sub Question_CarriesItsCodesWithTheirOwnDescriptions()
        ' Question 6's SMK and CFR codes each carry a description of their own.
        Dim question As Question = StartTrial(False, "All").GetQuestionByID(6)
        Assert.Equal({"SMK05", "Time, speed and distance", "CFR-C", "Flight planning"}, {question.SMKCode, question.SMKDescription, question.CFRCode, question.CFRDescription})
    End Sub

End Class
