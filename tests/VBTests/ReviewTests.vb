''' <summary>
''' Reviews from the main menu: a dated result (CReview), overall progress (nTestChart) and category
''' progress (nCatChart), on results written through AppObjDAL.
''' </summary>
<Collection("registry")>
Public Class ReviewTests

    ''' <summary>
    ''' DAL returned by UseFreshApp. It writes the results and reads them back for the charts.
    ''' </summary>
    Private ReadOnly dal As AppObjDAL

    Public Sub New()
        dal = TestDevice.UseFreshApp()
    End Sub

    ''' <summary>A result of user 1 for PQ_Trial on the given day, with one review per (CatID, Percentage) pair.</summary>
    Private Sub AddResult(ByVal day As Integer, ByVal percentage As Integer, ParamArray reviews() As Integer)
        Dim record As New ObjHistory With {.TestID = "PQ_Trial", .UserID = 1, .TestDate = New Date(2026, 11, day, 9, 0, 0), .Percentage = percentage}
        record.Reviews = New ArrayList
        ' Reviews are read in pairs, so the count must be even. AddResult(1, 60, 1, 50, 3, 80)
        ' gives reviews (1, 50) and (3, 80).
        For i As Integer = 0 To reviews.Length - 1 Step 2
            record.Reviews.Add(New ObjReview(reviews(i), 3, reviews(i + 1)))
        Next
        Assert.True(dal.InsertHistoryRecord(record))
    End Sub

    ''' <summary>
    ''' Joins each bar of the chart's private CurrentSet as "Text:Value", separated by spaces.
    ''' </summary>
    Private Shared Function Bars(ByVal chart As Form) As String
        Return String.Join(" ", TestDevice.FieldOf(Of ArrayList)(chart, "CurrentSet").Cast(Of Asitcon.Charts.GraphEntity).Select(Function(b) b.Text & ":" & b.Value))
    End Function

    <Fact>
    Public Sub Reviews_UserTestAndDateOpenTheResultLaidOutLikeTheScore()
        AddResult(1, 60, 1, 50, 3, 80)
        Assert.True(dal.AddUser("Second", "P2"))
        PilotQuest.Common._objApp.Users = Nothing
        Dim stats As New Stats
        stats.Show()
        ' User index 1 and test index 1 must enable the Display button.
        stats.usersSCbox.SelectedIndex = 1
        stats.testsSCBox.SelectedIndex = 1
        Assert.True(stats.btnDisplayGraph.Enabled)

        Dim review As CReview = TestForms.Opened(Of CReview)(Sub() TestDevice.CallPrivate(stats, "btnDisplayGraph_Click", Nothing, EventArgs.Empty))

        review.Show()
        Dim panel As Panel = TestDevice.FieldOf(Of Panel)(review, "objPanel")
        Assert.True(TestForms.Uncovered(review, panel.Controls(0), 20, 5))
        Dim shown = panel.Controls.OfType(Of Label).Select(Function(l) l.Text).ToList()
        ' The first six labels hold the name, date, overall result, pass/fail word, percentage and
        ' the categories caption.
        Assert.Equal({"Name: Pilot", "Date: " & New Date(2026, 11, 1).ToShortDateString, "OVERALL: ", " FAILED", "60%", "CATEGORIES:"}, shown.Take(6))
        ' Meteorology has no review row in this result: it gets no bar.
        Assert.Equal({"1. ", "50%", "2. ", "80%", "1. Air Law", "2. Navigation"}, shown.Skip(6))
        review.Close()

        ' A pilot without results leaves nothing to display, whatever was ticked before.
        stats.CatCheckBox.Checked = True
        stats.usersSCbox.SelectedIndex = 2
        ' User index 2, "Second", has no results, so Display, the test choice and the category box
        ' are disabled. Returning to user 1 and the test enables them again.
        Assert.False(stats.btnDisplayGraph.Enabled Or stats.testsSCBox.Enabled Or stats.CatCheckBox.Enabled)
        stats.usersSCbox.SelectedIndex = 1
        stats.testsSCBox.SelectedIndex = 1
        Assert.True(stats.btnDisplayGraph.Enabled And stats.CatCheckBox.Enabled)
        stats.Close()
    End Sub

    <Fact>
    Public Sub OverallProgress_BarsNewestFirstPagedPastTenWithAverages()
        ' Twelve results on days 1 to 12, each with one category 1 review equal to its score.
        Dim scores() As Integer = {40, 55, 62, 70, 75, 81, 68, 90, 95, 85, 78, 37}
        For day As Integer = 1 To scores.Length
            AddResult(day, scores(day - 1), 1, scores(day - 1))
        Next
        Dim chart As New nTestChart("PQ_Trial", dal.GetTestsByUserID("PQ_Trial", 1))
        Assert.True(chart.ClientRectangle.Contains(chart.btnNext.Bounds))
        ' The first page shows results 12 down to 4, newest first. The tenth bar, "3->", averages
        ' the remaining three: (40 + 55 + 62) / 3 = 52.33, shown as 52.
        Assert.Equal("12:37 11:78 10:85 9:95 8:90 7:68 6:81 5:75 4:70 3->:52", Bars(chart))

        TestDevice.CallPrivate(chart, "btnNext_Click", Nothing, EventArgs.Empty)
        ' The second page opens with "<-4", the average of results 4 to 12: 679 / 9 = 75.4, shown
        ' as 75.
        Assert.Equal("<-4:75 3:62 2:55 1:40", Bars(chart))
        TestDevice.CallPrivate(chart, "btnPrevious_Click", Nothing, EventArgs.Empty)
        Assert.StartsWith("12:37 11:78", Bars(chart))

        ' Holding a bar shows its date and percentage; tapping it opens that result.
        Dim newest = TestDevice.FieldOf(Of ArrayList)(chart, "CurrentSet")(0)
        ' MouseDown fills the info label with the result's date and " - 37 %". Click opens CReview
        ' on RID 12, the twelfth inserted result.
        chart.Bar_MouseDownEvent(newest)
        Assert.Equal(New Date(2026, 11, 12, 9, 0, 0).ToString & " - 37 %", TestDevice.FieldOf(Of Label)(chart, "Infolabel").Text)
        Dim review As CReview = TestForms.Opened(Of CReview)(Sub() chart.Bar_ClickEvent(newest))
        Assert.Equal(12, TestDevice.FieldOf(Of Integer)(review, "RID"))
        chart.Dispose()
    End Sub

    <Fact>
    Public Sub Reviews_ShowADrawingErrorAndClose()
        AddResult(1, 60, 1, 50)
        Dim results As ArrayList = dal.GetTestsByUserID("PQ_Trial", 1)
        ' Dropping the Config table makes drawing fail. Each form must then show exactly one
        ' message and end hidden.
        TestDevice.Exec(PilotQuest.Common.SQL_CE_PilotQuestDB, "DROP TABLE Config")
        For Each review As Form In {New CReview(1), New nCatChart("PQ_Trial", results)}
            Assert.Single(TestDevice.Answering(DialogResult.OK, Sub() review.Show()))
            Assert.False(review.Visible)
            review.Dispose()
        Next
    End Sub

    <Fact>
    Public Sub CategoryProgress_AveragesEachCategoryOverTheResultsThatHadIt()
        ' A value of -1 marks a category missing from a result, so each category averages only the
        ' results that have it. Category 1 is 80, category 2 is 100, and category 3 is (40 + 60) /
        ' 2 = 50.
        AddResult(1, 60, 1, 80, 2, -1, 3, 40)
        AddResult(2, 80, 1, -1, 2, 100, 3, 60)
        Dim chart As New nCatChart("PQ_Trial", dal.GetTestsByUserID("PQ_Trial", 1))
        chart.Show()

        Dim bars = TestDevice.FieldOf(Of ArrayList)(chart, "FullSet").Cast(Of Asitcon.Charts.GraphEntity)
        Assert.Equal({80, 100, 50}, bars.Select(Function(b) b.Value))
        ' The third bar, category 3, is labelled Navigation at 50%.
        chart.Bar_MouseDownEvent(bars(2))
        Assert.Equal("Navigation - 50%", TestDevice.FieldOf(Of Label)(chart, "Infolabel").Text)
        chart.Close()
    End Sub

End Class
