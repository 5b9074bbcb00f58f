Imports System.IO
Imports Microsoft.Win32
Imports System.Data.SqlServerCe

''' <summary>
''' Tests and Settings from the main menu: the Tests screen, custom tests and the four Settings tabs,
''' through the program's forms on a fresh copy of the shipped databases.
''' </summary>
<Collection("registry")>
Public Class ManageTests

    ''' <summary>
    ''' Root of the fresh data copy returned by UseFreshData. Database and picture paths in the
    ''' assertions are built under it.
    ''' </summary>
    Private ReadOnly dir As String
    ''' <summary>
    ''' Data-access object taken from the shared application object. It is used both for setting up
    ''' data and for checking what the forms saved.
    ''' </summary>
    Private ReadOnly dal As AppObjDAL

    ''' <summary>
    ''' Order matters here. The registry is cleared and the data copied before ObjApp is built, and
    ''' the trial test's registry entry exists by then, so the application object is created over
    ''' this fresh state.
    ''' </summary>
    Public Sub New()
        TestDevice.ClearRegistry()
        dir = TestDevice.UseFreshData()
        Dim trial As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\ZALRARO CORP\PQ\Tests\PQ_Trial")
        trial.SetValue("Tr", 1)
        trial.Close()
        PilotQuest.Common._objApp = New ObjApp
        dal = PilotQuest.Common.objDAL
        ' The default user becomes current, and SelectUser is off. The Users test shows that
        ' SelectUser = True makes TSettings open on tab 1 instead.
        PilotQuest.Common.CurrentUser = dal.GetDefaultUserIDname
        PilotQuest.Common.SelectUser = False
    End Sub

    ''' <summary>
    ''' Inserts one result for user 1 on the given day at 60 percent, with a single review row. The
    ''' insert must report success.
    ''' </summary>
    Private Sub AddResult(ByVal testID As String, ByVal day As Integer)
        Dim record As New ObjHistory With {.TestID = testID, .UserID = 1, .TestDate = New Date(2026, 11, day, 9, 0, 0), .Percentage = 60}
        record.Reviews = New ArrayList From {New ObjReview(1, 3, 60)}
        Assert.True(dal.InsertHistoryRecord(record))
    End Sub

    ''' <summary>
    ''' Calls a private click handler with no sender. It returns the message texts the handler
    ''' raised, each answered with the given result, so an empty list means no message appeared.
    ''' </summary>
    Private Shared Function Click(ByVal form As Form, ByVal handler As String, ByVal answer As DialogResult) As List(Of String)
        Return TestDevice.Answering(answer, Sub() TestDevice.CallPrivate(form, handler, Nothing, EventArgs.Empty))
    End Function

    ''' <summary>
    ''' Reads the first MasterTests row straight from the test's own database file, bypassing the
    ''' DAL. It joins PercentageToPass, Timer and DisplayIm with spaces, for example "80 01:00:00
    ''' False".
    ''' </summary>
    Private Function OwnPassMark() As Object
        Using cn As New SqlCeConnection("DataSource=" & dir & "\Data\PQ_Trial.sdf;")
            cn.Open()
            Dim dr As SqlCeDataReader = New SqlCeCommand("SELECT PercentageToPass, Timer, DisplayIm FROM MasterTests", cn).ExecuteReader()
            dr.Read()
            Return dr(0) & " " & dr(1) & " " & dr(2)
        End Using
    End Function

    <Fact>
    Public Sub Tests_RemovingATestTakesItsCustomTestsPicturesResultsFileAndEntry()
        ' Adds the custom test PQ_Trial2 based on PQ_Trial. Tests is reset afterwards, and the
        ' count of 1 below shows that the screen lists the new custom test.
        Assert.True(dal.AddCTest("PQ_Trial", "Weather only", "1.0", "Category", "2"))
        PilotQuest.Common._objApp.Tests = Nothing
        ' One result for the standard test and one for its custom test, so the removal must delete
        ' both.
        AddResult("PQ_Trial", 1)
        AddResult("PQ_Trial2", 2)
        Dim screen As New Tests
        screen.Show()
        Assert.Equal(1, screen.lstboxCTests.Items.Count)

        ' Removing the standard test with Yes must also take its custom test, both results, its
        ' database file, its picture folder and its registry entry. Each of these is checked
        ' below.
        Assert.Equal({"Are you sure you want to remove this test?"}, Click(screen, "btnRemoveS_Click", DialogResult.Yes))

        Assert.Equal(0, screen.lstboxSTests.Items.Count + screen.lstboxCTests.Items.Count)
        Assert.False(dal.GetTests().Read())
        Assert.False(dal.GetAttributes("PQ_Trial2").Read())
        Assert.Empty(dal.GetTestsByUserID(1))
        Assert.False(File.Exists(dir & "/Data/PQ_Trial.sdf"))
        Assert.False(Directory.Exists(dir & "/TImg/PQ_Trial"))
        Assert.Null(Registry.LocalMachine.OpenSubKey("SOFTWARE\ZALRARO CORP\PQ\Tests\PQ_Trial"))
        ' A second removal with nothing installed only raises the "No tests installed!" message.
        Assert.Equal({"No tests installed!"}, Click(screen, "btnRemoveS_Click", DialogResult.OK))
        screen.Close()
    End Sub

    <Fact>
    Public Sub CustomTest_AddedFromBaseAndCategoryThenStartsWithThatCategoryOnly()
        ' With objTest Nothing, CustomTest creates a new test. The update test sets it to the
        ' selected custom test instead, which makes the form edit that test.
        PilotQuest.Common.objTest = Nothing
        Dim form As New CustomTest
        Dim saved As Boolean = False
        ' TestsDB_Changed must fire once the test is saved.
        AddHandler form.TestsDB_Changed, Sub() saved = True
        form.Show()
        ' Create validates in order, base test first and then category, raising one message for
        ' each failure.
        Assert.Equal({"Please select the base test!"}, Click(form, "btnCreate_Click", DialogResult.OK))
        form.cmbTests.SelectedIndex = 1
        Assert.Equal({"Please select a category!"}, Click(form, "btnCreate_Click", DialogResult.OK))
        ' The suggested name goes at the first tap; a name of the user's own stays.
        Assert.Equal("CustomTest PQ_Trial/C", form.txtTestName.Text)
        TestDevice.CallPrivate(form, "txtTestName_Click", Nothing, EventArgs.Empty)
        Assert.Equal("", form.txtTestName.Text)
        form.txtTestName.Text = "Weather only"
        TestDevice.CallPrivate(form, "txtTestName_Click", Nothing, EventArgs.Empty)
        ' Category 2 appears later as "Meteorology", the only category the started custom test may
        ' ask.
        form.lstbCategory.SelectedValue = 2

        Assert.Empty(Click(form, "btnCreate_Click", DialogResult.OK))

        Assert.True(saved)
        form.Close()
        ' The new test gets the ID PQ_Trial2, keeps the typed name and records PQ_Trial as its
        ' base.
        Assert.Equal("Weather only", dal.GetTestDescription("PQ_Trial2"))
        Assert.Equal("PQ_Trial", dal.GetBaseTest("PQ_Trial2"))
        PilotQuest.Common._objApp.Tests = Nothing
        Dim options As New TestOptions(1)
        options.Show()
        ' Index 1 selects the custom test. Starting it must draw only category 2 questions, two in
        ' this data.
        options.cmbTests.SelectedIndex = 1
        TestDevice.CallPrivate(options, "btnTest_Click", Nothing, EventArgs.Empty)
        Dim asked = PilotQuest.Common.objTest.QuestStatusList.Cast(Of QStatus)()
        Assert.Equal({2, 2}, asked.Select(Function(q) q.CatId))
        options.Close()
        Dim view As New TestView(False)
        view.Show()
        ' The first question's heading must name category 2.
        Assert.Equal("Meteorology", TestDevice.FieldOf(Of Panel)(view, "objPanel").Controls.OfType(Of CustomBox).First().Text)
        view.Close()
    End Sub

    <Fact>
    Public Sub CustomTest_UpdatedToAnotherCategoryThenRemoved()
        Assert.True(dal.AddCTest("PQ_Trial", "Weather only", "1.0", "Category", "2"))
        PilotQuest.Common._objApp.Tests = Nothing
        Dim screen As New Tests
        screen.Show()
        ' The custom-tests tab header must be uncovered at a point 5 pixels inside tab 1's
        ' rectangle.
        Assert.True(TestForms.Uncovered(screen, screen.tbTests, screen.tbTests.GetTabRect(1).Left + 5, screen.tbTests.GetTabRect(1).Top + 5))
        ' Setting objTest to the selected custom test makes CustomTest edit that test, preloading
        ' its category 2.
        PilotQuest.Common.objTest = CType(screen.lstboxCTests.SelectedItem, Test)
        Dim form As New CustomTest
        form.Show()
        Assert.Equal(2, CInt(form.lstbCategory.SelectedValue))
        form.txtTestName.Text = "Navigation only"
        ' Both the name and the category change. The saved attributes row must then read Type
        ' "Category" and Code 3.
        form.lstbCategory.SelectedValue = 3

        Assert.Empty(Click(form, "btnCreate_Click", DialogResult.OK))
        form.Close()
        Dim attrs = dal.GetAttributes("PQ_Trial2")
        Assert.True(attrs.Read())
        Assert.Equal("Category 3 Navigation only", attrs("Type") & " " & attrs("Code") & " " & dal.GetTestDescription("PQ_Trial2"))
        ' ReLoad refreshes the screen's lists before the custom test is removed.
        screen.ReLoad()

        Assert.Equal({"Are you sure you want to remove this test?"}, Click(screen, "btnRemoveC_Click", DialogResult.Yes))
        Assert.Equal(0, screen.lstboxCTests.Items.Count)
        Assert.Equal(1, screen.lstboxSTests.Items.Count)
        ' After the removal, the description lookup returns an empty string, while the standard
        ' test stays listed.
        Assert.Equal("", dal.GetTestDescription("PQ_Trial2"))
        screen.Close()
    End Sub

    <Fact>
    Public Sub Settings_GeneralTabShowsAndSavesTheQuestionFont()
        Dim form As New TSettings
        form.Show()
        ' These are the defaults before any change: Tahoma at size 9.
        Assert.Equal("Tahoma 9", form.FontBox.SelectedItem & " " & form.SizeBox.SelectedItem)
        form.FontBox.SelectedItem = "Verdana"
        ' The size is selected as the string "11", but GetSizeFont must return the integer 11.
        form.SizeBox.SelectedItem = "11"

        Assert.Equal({"Layout changed sucessfully!"}, Click(form, "btnLSave_Click", DialogResult.OK))

        Assert.Equal("Verdana", dal.GetFaceFont())
        Assert.Equal(11, dal.GetSizeFont())
        form.Close()
    End Sub

    <Fact>
    Public Sub Settings_TestsTabSavesToBothDatabasesAndLeavesTheTestListAlone()
        Dim form As New TSettings
        form.Show()
        ' Tab 2 holds the per-test settings. Its combo starts on the "Select Test" entry, so index
        ' 1 is PQ_Trial.
        form.tbcSettings.SelectedIndex = 2
        Assert.Equal(1, PilotQuest.Common._objApp.Tests.Count)
        Assert.Equal("Select Test", form.cmbTests.Text)
        form.cmbTests.SelectedIndex = 1
        form.ckbDisplayImgs.Checked = False
        form.cmbPercentage.SelectedItem = "80"
        form.cmbTimerValue.SelectedItem = "01:00:00"

        ' Saving writes the pass mark to the program database, read through GetPercentageToPass.
        ' It also writes pass mark, timer and image flag to the test's own file, read through
        ' OwnPassMark.
        Assert.Equal({"Test settings changed sucessfully!"}, Click(form, "btnTSave_Click", DialogResult.OK))

        form.Close()
        Assert.Equal(80, dal.GetPercentageToPass("PQ_Trial"))
        Assert.Equal("80 01:00:00 False", OwnPassMark())
    End Sub

    <Fact>
    Public Sub Settings_UsersTabAddsSetsDefaultSelectsAndDeletes()
        ' The user picture on the menu opens the Users tab for a choice.
        PilotQuest.Common.SelectUser = True
        Dim form As New TSettings
        form.Show()
        ' Tab index 1 is the Users tab.
        Assert.Equal(1, form.tbcSettings.SelectedIndex)
        ' Add, then save a user whose nickname "Pilot" belongs to the existing default user; the
        ' save is refused.
        TestDevice.CallPrivate(form, "btnUadd_Click", Nothing, EventArgs.Empty)
        form.tpUBox1.Text = "Jane Doe"
        form.tpUBox2.Text = "Pilot"
        Assert.Equal({"The nickname that you entered already exists!"}, Click(form, "btnUsave_Click", DialogResult.OK))
        TestDevice.CallPrivate(form, "btnUadd_Click", Nothing, EventArgs.Empty)
        form.tpUBox1.Text = "Jane Doe"
        form.tpUBox2.Text = ""
        ' An empty nickname is refused, while the typed name stays in its box for the next try.
        Assert.Equal({"Please fill all the fields!"}, Click(form, "btnUsave_Click", DialogResult.OK))
        form.tpUBox2.Text = "JD"
        ' With the nickname "JD" the save raises no message, and the new user is given ID 2.
        Assert.Empty(Click(form, "btnUsave_Click", DialogResult.OK))

        form.listUusers.SelectedValue = "2"
        ' Making user 2 the default and then selecting it as current also clears SelectUser.
        Assert.Equal({"Default User Selected"}, Click(form, "btnUdefault_Click", DialogResult.OK))
        Assert.Equal({"Current user selected!"}, Click(form, "btnUselect_Click", DialogResult.OK))
        Assert.Equal("JD", PilotQuest.Common.CurrentUser.CallSign)
        Assert.Equal("JD", dal.GetDefaultUser())
        Assert.False(PilotQuest.Common.SelectUser)

        ' Deleting the current user, also the default, hands both roles on.
        form.listUusers.SelectedValue = "2"
        ' The prompt is answered OK and the user is deleted, leaving "Pilot" as the only entry.
        Assert.Equal({"Are you sure you want to delete this user?"}, Click(form, "btnUremove_Click", DialogResult.OK))
        Assert.Equal("Pilot", dal.GetDefaultUser())
        Assert.Equal("Pilot", PilotQuest.Common.CurrentUser.CallSign)
        Assert.Equal(1, form.listUusers.Items.Count)
        form.Close()
    End Sub

    <Fact>
    Public Sub Settings_ReviewsTabWithoutUsersDeletesNothing()
        ' The Users table is emptied and the cached user list reset. After that, neither delete
        ' handler raises any prompt.
        TestDevice.Exec(PilotQuest.Common.SQL_CE_PilotQuestDB, "DELETE FROM Users")
        PilotQuest.Common._objApp.Users = Nothing
        Dim form As New TSettings
        form.Show()
        form.tbcSettings.SelectedIndex = 3

        Assert.Empty(Click(form, "btnRDelete_Click", DialogResult.Yes))
        Assert.Empty(Click(form, "btnRDeleteAll_Click", DialogResult.Yes))
        form.Close()
    End Sub

    <Fact>
    Public Sub Users_TheDefaultPassesOnWhenItsUserIsDeletedButTheLastOneStays()
        ' Renaming by nickname changes both fields. Later lookups use the new nickname "JS" and
        ' user ID 2.
        Assert.True(dal.AddUser("Jane Doe", "JD"))
        Assert.True(dal.UpdateUser("JD", "Jane Smith", "JS"))
        Assert.Equal("Jane Smith", dal.GetUserName(2))

        ' Removing the default user "Pilot" passes the default to the remaining user. Removing
        ' that last user then fails and leaves the user in place.
        Assert.True(dal.RemoveUser("Pilot"))
        Assert.Equal("JS", dal.GetDefaultUser())
        Assert.False(dal.RemoveUser("JS"))
        Assert.True(dal.UserExists("JS"))
    End Sub

    <Fact>
    Public Sub Settings_ReviewsTabDeletesOneResultThenAll()
        AddResult("PQ_Trial", 1)
        AddResult("PQ_Trial", 2)
        AddResult("PQ_Trial", 3)
        Dim form As New TSettings
        form.Show()
        form.tbcSettings.SelectedIndex = 3
        ' With no user chosen yet, Delete raises no prompt.
        Assert.Empty(Click(form, "btnRDelete_Click", DialogResult.Yes))
        form.cmbRUsers.SelectedValue = "1"
        ' Grid row 1 is the second result. Deleting it leaves RIDs 1 and 3 and removes the reviews
        ' of RID 2.
        form.dgReviews.CurrentRowIndex = 1

        Assert.Equal({"Are you sure you want to remove this test?"}, Click(form, "btnRDelete_Click", DialogResult.Yes))
        Assert.Equal({1, 3}, dal.GetTestsByUserID(1).Cast(Of ObjHistory).Select(Function(h) h.RID))
        Assert.False(dal.GetReviews(2).Read())

        ' Delete all removes every remaining result of user 1.
        Assert.Equal({"Are you sure you want to remove all tests?"}, Click(form, "btnRDeleteAll_Click", DialogResult.Yes))
        Assert.Empty(dal.GetTestsByUserID(1))
        form.Close()
    End Sub

End Class
