''' <summary>
''' The data layer through AppObjDAL, on a fresh copy of the shipped databases.
''' </summary>
<Collection("registry")>
Public Class DataLayerTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so the constructor gives every test
    ''' its own fresh copy of the app and its databases.
    ''' </summary>
    Private ReadOnly dal As AppObjDAL

    Public Sub New()
        dal = TestDevice.UseFreshApp()
    End Sub

    <Fact>
    Public Sub Users_AddedUserBecomesTheDefault()
        ' The fresh copy starts with Pilot as the only user and the default. Looking up "jd" must
        ' find the user added as "JD".
        Assert.Equal("Pilot", dal.GetDefaultUser())
        Assert.True(dal.AddUser("Jane Doe", "JD"))
        Assert.True(dal.UserExists("jd"))

        ' ID 2 is the user added just above, the one after Pilot, as the next check shows.
        Assert.True(dal.SetDefaultUser(2))

        Assert.Equal("JD", dal.GetDefaultUser())
        Assert.False(dal.IsDefaultUser("Pilot"))
        Dim dr = dal.GetUsers()
        Dim names As New List(Of String)
        While dr.Read()
            ' Column index 2 holds the short names, which come back in the order the users were
            ' added.
            names.Add(dr(2))
        End While
        Assert.Equal({"Pilot", "JD"}, names)
    End Sub

    <Fact>
    Public Sub Tests_ListsTheTrialAndReadsItsOwnDatabase()
        Dim dr = dal.GetTests()
        Assert.True(dr.Read())
        Assert.Equal("PQ_Trial", dr("TestID"))
        ' The fresh copy lists only the trial test, so a second Read must return False.
        Assert.False(dr.Read())
        Assert.Equal("Private Pilot Trial / V1.0", dal.GetTestDescription("PQ_Trial"))
        Assert.Equal(70, dal.GetPercentageToPass("PQ_Trial"))

        ' GetCategories reads through the connection picked by the test ID, so this counts the
        ' categories in the trial's own database.
        Dim cats = dal.GetCategories("PQ_Trial")
        Dim count As Integer = 0
        While cats.Read()
            count += 1
        End While
        Assert.Equal(3, count)
        Dim q = dal.GetQuestionByID("PQ_Trial", 6)
        Assert.True(q.Read())
        ' The descriptions are read through their aliases, because GetQuestionByID returns each
        ' code column twice.
        Assert.Equal("Time, speed and distance", q("SMKDescription"))
        Assert.Equal("Flight planning", q("CFRDescription"))
    End Sub

    <Fact>
    Public Sub History_RecordAndItsReviewsReadBack()
        Dim record As New ObjHistory With {.TestID = "PQ_Trial", .UserID = 1, .TestDate = New Date(2026, 12, 14, 10, 30, 0), .Completed = True, .Percentage = 75}
        record.Reviews = New ArrayList From {New ObjReview(1, 2, 100), New ObjReview(2, 2, 50)}

        Assert.True(dal.InsertHistoryRecord(record))

        Dim saved As ObjHistory = dal.GetTestsByUserID("PQ_Trial", 1)(0)
        ' RID 1 is expected because this is the first history record in the fresh copy.
        Assert.Equal(1, saved.RID)
        Assert.Equal(75, saved.Percentage)
        Assert.True(saved.Completed)
        Assert.Equal(New Date(2026, 12, 14, 10, 30, 0), saved.TestDate)
        ' Each review is compared as CatID:NoQuest:Percentage, in the order the reviews were
        ' added.
        Assert.Equal({"1:2:100", "2:2:50"}, saved.Reviews.Cast(Of ObjReview).Select(Function(r) r.CatID & ":" & r.NoQuest & ":" & r.Percentage))
    End Sub

    <Fact>
    Public Sub CustomTest_AddedOnItsBaseThenRemoved()
        Assert.True(dal.AddCTest("PQ_Trial", "Weather only", "1.0", "Category", "2"))

        ' The custom test's ID is its base ID with 2 appended, as these checks expect.
        Assert.Equal("PQ_Trial", dal.GetBaseTest("PQ_Trial2"))
        Assert.Equal("Weather only", dal.GetTestDescription("PQ_Trial2"))
        Dim attrs = dal.GetAttributes("PQ_Trial2")
        Assert.True(attrs.Read())
        Assert.Equal("Category", attrs("Type"))
        Assert.Equal("2", attrs("Code"))

        Assert.True(dal.RemoveCTest("PQ_Trial2"))
        ' Once the custom test is removed, its description reads as an empty string.
        Assert.Equal("", dal.GetTestDescription("PQ_Trial2"))
        Assert.False(dal.GetAttributes("PQ_Trial2").Read())
    End Sub

    <Fact>
    Public Sub Tests_ANullColumnReadsAsBlank()
        ' SQL CE hands a NULL over as DBNull.
        TestDevice.Exec(PilotQuest.Common.SQL_CE_PilotQuestDB, "CREATE TABLE m AS SELECT * FROM MasterTests; DROP TABLE MasterTests; " &
                        "ALTER TABLE m RENAME TO MasterTests; UPDATE MasterTests SET Version = NULL, Timer = NULL")

        ' The test list is loaded after the update, so the NULL Version and Timer must come back
        ' as an empty version and a zero elapsed time.
        Dim trial As Test = CType(New ObjApp().Tests(0), Test)

        Assert.Equal({"PQ_Trial", "", "00:00:00"}, {trial.TestID, trial.Version, trial.ElapseTime.ToString()})
    End Sub

    <Fact>
    Public Sub Tests_RemovingATestAgainAfterTheLastIsGone()
        dal.RemoveTest("PQ_Trial")
        Dim restarted As New AppObjDAL

        ' The second removal runs on a new AppObjDAL after the only test is gone, and it must not
        ' throw.
        restarted.RemoveTest("PQ_Trial")

        Assert.False(restarted.GetTests().Read())
    End Sub

    <Fact>
    Public Sub Help_FormTopicsAndChapters()
        Dim topics = dal.GetHelpTopics(0, "TestView")
        Assert.Equal({"The question screen", "The question grid"}, topics.Cast(Of ObjTopic).Select(Function(t) t.Topic))
        Assert.Equal("Taking a test", dal.GetChapter(2).Title)
        Assert.Equal(2, dal.GetHelpTopics(4).Count)
    End Sub

End Class
