Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Microsoft.Win32

''' <summary>
''' The E6-B from a question; test packages: Start brings in a package its own installer put
''' elsewhere, and UpdateTests asks for registration before anything is installed; the registration
''' form's refusals.
''' </summary>
<Collection("registry")>
Public Class PackageTests

    ''' <summary>
    ''' Root of the fresh data copy. PlacePackage records it as the program's install folder.
    ''' </summary>
    Private ReadOnly dir As String

    ''' <summary>
    ''' Besides clearing the registry and copying the data, this creates the current-user key and
    ''' the trial test's entry with Tr = 1, which every test here starts from.
    ''' </summary>
    Public Sub New()
        TestDevice.ClearRegistry()
        dir = TestDevice.UseFreshData()
        Registry.CurrentUser.CreateSubKey("Security\Software\Microsoft").Close()
        Dim trial As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\ZALRARO CORP\PQ\Tests\PQ_Trial")
        trial.SetValue("Tr", 1)
        trial.Close()
    End Sub

    <Fact>
    Public Sub Calculator_GetsTheQuestionItsPictureFolderAndItsCalculatorPictures()
        Dim args As String() = Nothing
        ' Start Test on the menu and on its options, then toolbar button 5 on the question with pictures.
        TestDevice.OnOwnThread(Sub()
                                   ' The menu's start-up prompt is answered No. Start Test then
                                   ' creates the options form, which is read from the menu's
                                   ' private field.
                                   Dim menu As New BaseUIObject
                                   TestDevice.Answering(DialogResult.No, Sub() menu.Show())
                                   TestDevice.CallPrivate(menu, "btnStartTest_Click", menu, EventArgs.Empty)
                                   Dim options As TestOptions = TestDevice.FieldOf(Of TestOptions)(menu, "_objFrmTestOption")
                                   TestDevice.CallPrivate(options, "btnTest_Click", options, EventArgs.Empty)
                                   Dim view As TestView = TestDevice.FieldOf(Of TestView)(menu, "_objFrmTest")
                                   ' AVCalc passes the question text, the picture folder and the
                                   ' picture list. The handler keeps them for the assertion after
                                   ' the thread ends.
                                   AddHandler view.AVCalc, Sub(question, folder, pictures) args = {question, folder, pictures}
                                   ' Presses Next until the current question has a non-empty mImg,
                                   ' so the calculator is opened on a question with pictures.
                                   While TestDevice.FieldOf(Of Question)(view, "objQuestion").mImg = ""
                                       TestDevice.CallPrivate(view, "ToolBar1_ButtonClick", view.TBView, New ToolBarButtonClickEventArgs(view.ToolBarBtnNext))
                                   End While
                                   TestDevice.CallPrivate(view, "ToolBar1_ButtonClick", view.TBView, New ToolBarButtonClickEventArgs(view.ToolBarCalculator))
                                   view.Close()
                                   menu.Close()
                               End Sub)

        ' The folder is the trial's picture folder with a trailing backslash, and the picture list
        ' starts with a comma.
        Assert.Equal({"At a ground speed of 120 kt, how far does an aircraft fly in 1 h 30 min?", dir & "\TImg\PQ_Trial\", ",chart.jpg"}, args)
    End Sub

    ''' <summary>
    ''' What the package's installer leaves: PQ_Nav (PQ_Nav.sql beside this file) and its picture in
    ''' \tmp\pqpkg-…\Updates, and both programs' install entries, with the device's "\" paths.
    ''' </summary>
    Private Function PlacePackage(Optional ByVal pkg As String = Nothing, <CallerFilePath> Optional source As String = "") As String
        ' Without a path, a unique folder under /tmp is used; format "N" gives 32 hex digits
        ' without dashes.
        If pkg Is Nothing Then pkg = "/tmp/pqpkg-" & Guid.NewGuid().ToString("N")
        Directory.CreateDirectory(pkg & "/Updates/TImg")
        File.WriteAllText(pkg & "/Updates/TImg/nav1.jpg", "")
        ' Builds PQ_Nav.sdf with the sqlite3 tool, reading the trial's SQL script and then
        ' PQ_Nav.sql, both located relative to this source file through CallerFilePath. "-bail"
        ' stops at the first failing statement, and WaitForExit ensures the file exists before the
        ' registry is written.
        Process.Start("sqlite3", String.Format("-bail ""{0}/Updates/PQ_Nav.sdf"" "".read '{1}'"" "".read '{2}'""", pkg, Path.Combine(Path.GetDirectoryName(source), "../../001_PilotQuest/src/Data/PQ_Trial.sql"), Path.Combine(Path.GetDirectoryName(source), "PQ_Nav.sql"))).WaitForExit()
        ' Writes two install entries: the program's pointing at the data copy, and the package's
        ' pointing at pkg. Both paths are stored with backslashes.
        For Each entry As String() In {({"ZALRARO CORP PilotQuest", dir}), ({"ZALRARO CORP PilotQuest Test", pkg})}
            Dim key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Apps\" & entry(0))
            key.SetValue("Instl", 1)
            key.SetValue("InstlDir", entry(1).Replace("/", "\"))
            key.Close()
        Next
        Return pkg
    End Function

    <Fact>
    Public Sub Package_ComesInAndNothingIsInstalledWhenRegistrationIsDeclined()
        Dim pkg As String = PlacePackage()
        Call New Settings.Support().FirstRun() ' an earlier start: the trial is running

        ' SetUpdates is private and Shared, so it is invoked by reflection and must return True.
        ' It moves the package's Updates folder into the data copy and deletes the package folder.
        Assert.True(GetType(Start).GetMethod("SetUpdates", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing))
        Assert.True(File.Exists(dir & "/Updates/PQ_Nav.sdf") And File.Exists(dir & "/Updates/TImg/nav1.jpg"))
        Assert.False(Directory.Exists(pkg))
        ' What Start's look into Updates then sets.
        PilotQuest.Common.UTest = "PQ_Nav"
        PilotQuest.Common.SQL_CE_PQDB = dir & "\Updates\PQ_Nav.sdf"

        Dim shown As List(Of String) = Nothing
        ' UpdateTests is shown on its own thread, and its registration prompt is answered No.
        TestDevice.OnOwnThread(Sub() shown = TestDevice.Answering(DialogResult.No, Sub() Call New UpdateTests().Show()))

        Assert.Equal({"A test can be installed only if the application is registred. If you choose not to register the test installation process must be repeated. Register? "}, shown)
        ' Declining removes the Updates folder and installs nothing: no database, no pictures, no
        ' registry entry. A new ObjApp still lists only the trial.
        Assert.False(Directory.Exists(dir & "/Updates"))
        Assert.False(File.Exists(dir & "/Data/PQ_Nav.sdf") Or Directory.Exists(dir & "/TImg/PQ_Nav"))
        Assert.False(New Settings.InterfaceR().CheckTestEntry("PQ_Nav"))
        Assert.Equal({"PQ_Trial"}, New ObjApp().Tests.Cast(Of Test).Select(Function(t) t.TestID))
    End Sub

    ''' <summary>
    ''' Runs SetUpdates with every prompt answered OK, asserts that it returned True, and returns
    ''' the prompt texts.
    ''' </summary>
    Private Shared Function SetUpdates() As List(Of String)
        Return TestDevice.Answering(DialogResult.OK, Sub() Assert.True(GetType(Start).GetMethod("SetUpdates", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)))
    End Function

    <Fact>
    Public Sub Package_ComesInFromItsOwnFolderOnly()
        ' Three levels deep, in a folder beside the application's own files.
        Dim pkg As String = PlacePackage(dir & "/Packages/PQTest")
        Call New Settings.Support().FirstRun()
        ' No prompts appear. The package folder is gone, and both the moved database and the
        ' program database are present.
        Assert.Empty(SetUpdates())
        Assert.False(Directory.Exists(pkg))
        Assert.True(File.Exists(dir & "/Updates/PQ_Nav.sdf") And File.Exists(dir & "/Data/PilotQuest.sdf"))

        ' From other storage, without pictures.
        pkg = PlacePackage("/var/tmp/pqpkg-" & Guid.NewGuid().ToString("N"))
        ' Deleting TImg checks that a package without pictures is still brought in.
        Directory.Delete(pkg & "/Updates/TImg", True)
        Assert.Empty(SetUpdates())
        Assert.False(Directory.Exists(pkg))
        Assert.True(File.Exists(dir & "/Updates/PQ_Nav.sdf"))
    End Sub

    <Fact>
    Public Sub Package_OfTheTrialReplacesItsPicturesBeforeTheFirstStart()
        Dim pkg As String = PlacePackage()
        ' A package carrying TImg/PQ_Trial, placed without FirstRun. SetUpdates must copy its
        ' picture into the data copy's trial folder.
        Directory.CreateDirectory(pkg & "/TImg/PQ_Trial")
        File.WriteAllText(pkg & "/TImg/PQ_Trial/new.jpg", "")

        Assert.Empty(SetUpdates())

        Assert.True(File.Exists(dir & "/TImg/PQ_Trial/new.jpg"))
        Assert.False(Directory.Exists(pkg))
    End Sub

    <Fact>
    Public Sub PackageTest_AnyQuestionMayBeDrawnFirst()
        ' Points the update DAL at the trial database, so TestUpdate draws from it.
        PilotQuest.Common.UTest = "PQ_Trial"
        PilotQuest.Common.SQL_CE_PQDB = dir & "\Data\PQ_Trial.sdf"
        PilotQuest.Common.objUpdateDAL = New AppObjUpdateDAL
        ' Unfair drawing always leaves the last question read for last.
        Dim lasts As New HashSet(Of Integer)
        ' Ten draws are made. If question 8 came last every time, the set would be exactly {8}, so
        ' any other last ID makes the test pass.
        For i As Integer = 1 To 10
            lasts.Add(New TestUpdate("PQ_Trial", 1, True, "All", "", True, 70, TimeSpan.Zero).QuestStatusList.Cast(Of QStatus).Last().QuestID)
        Next
        Assert.NotEqual({8}, lasts)
    End Sub

    <Fact>
    Public Sub Registration_RefusesAMalformedSerialAnEmptyLicenseeAndAWrongKey()
        Dim shown As New List(Of String)
        Dim result As DialogResult
        TestDevice.OnOwnThread(Sub()
                                   Dim form As New Registration
                                   form.Show()
                                   ' Three tries in order: a serial part containing a letter, an
                                   ' empty licensee, and a well-formed but wrong key. Each try
                                   ' yields one message.
                                   For Each entry As String() In {({"Test Pilot", "12G4"}), ({"", "1234"}), ({"Test Pilot", "1234"})}
                                       form.LicenseeBox.Text = entry(0)
                                       form.p1box.Text = entry(1)
                                       form.p2box.Text = "0000"
                                       form.p3box.Text = "0000"
                                       form.p4box.Text = "ABCD"
                                       shown.AddRange(TestDevice.Answering(DialogResult.OK, Sub() form.btnRegister.PerformClick()))
                                   Next
                                   ' Cancel must close with DialogResult.Cancel.
                                   form.btnCancel.PerformClick()
                                   result = form.DialogResult
                                   form.Close()
                               End Sub)

        Assert.Equal({"Invalid activation key format!", "Please enter all the registration data!", "Invalid ActivationKey!"}, shown)
        Assert.Equal(DialogResult.Cancel, result)
        ' The parent key exists because the constructor created a subkey beneath it, but it must
        ' hold no "Registred" value.
        Assert.Null(Registry.LocalMachine.OpenSubKey("SOFTWARE\ZALRARO CORP\PQ").GetValue("Registred"))
    End Sub

End Class
