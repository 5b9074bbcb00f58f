Imports Microsoft.Win32

''' <summary>
''' The start: BaseUIObject's constructor and Load, on the registry the device's installers leave.
''' </summary>
<Collection("registry")>
Public Class StartTests

    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so every test here starts from an emptied
    ''' registry and a new copy of the databases. Only then are the keys laid down, because
    ''' ClearRegistry deletes every subkey of both roots.
    ''' </summary>
    Public Sub New()
        TestDevice.ClearRegistry()
        TestDevice.UseFreshData()
        ' Only this key's existence is set up under the current user; the handle is closed at
        ' once.
        Registry.CurrentUser.CreateSubKey("Security\Software\Microsoft").Close()
        ' The trial test's key, holding Tr = 1. Start_RefusesATestWithoutItsRegistryEntry deletes
        ' this tree to show what Load does without it.
        Dim trial As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\ZALRARO CORP\PQ\Tests\PQ_Trial")
        trial.SetValue("Tr", 1)
        trial.Close()
    End Sub

    ''' <summary>
    ''' Builds and shows the menu on a thread of its own, answering every message box with No, and
    ''' returns the boxes' texts in the order shown. OnOwnThread joins before returning, so shown is
    ''' filled by then. Any failed Assert inside, thenDo's too, comes back wrapped in a new
    ''' Exception.
    ''' </summary>
    Private Function LoadMenu(Optional ByVal thenDo As Action(Of BaseUIObject) = Nothing) As List(Of String)
        Dim shown As List(Of String) = Nothing
        TestDevice.OnOwnThread(Sub()
                                   Dim menu As New BaseUIObject
                                   ' The constructor alone must already have set the current user,
                                   ' before Show runs Load.
                                   Assert.Equal("Pilot", CurrentUser.CallSign)
                                   shown = TestDevice.Answering(DialogResult.No, Sub() menu.Show())
                                   ' thenDo runs on the menu's thread while the menu is still
                                   ' loaded, so forms it opens share that thread's message loops.
                                   If thenDo IsNot Nothing Then thenDo(menu)
                                   menu.Close()
                               End Sub)
        Return shown
    End Function

    <Fact>
    Public Sub Start_RecordsTheTrialAndLetsTheShippedTrialTestIn()
        ' With the key in place, Load shows exactly one box, the day-1 trial prompt, and the No
        ' answer leaves the program running.
        Assert.Equal({"Day 1 from the 30 days trial period. Register now?"}, LoadMenu())
        Assert.True(New Settings.Support().Installed())
    End Sub

    <Fact>
    Public Sub Start_RefusesATestWithoutItsRegistryEntry()
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\ZALRARO CORP\PQ\Tests\PQ_Trial")

        ' Without the key, the trial prompt still comes first and the test error follows it.
        Assert.Equal({"Day 1 from the 30 days trial period. Register now?", "Test error(2)! Pilot Quest will now close!"}, LoadMenu())
    End Sub

    <Fact>
    Public Sub Button_WithOneImageKeepsItWhenPressedAndDisabled()
        Dim button As New CustomButton("OK", New Bitmap(20, 10))
        ' Each change runs in turn on the same button: a left press through its private handler
        ' (one click at 1, 1), then disabling, then re-enabling.
        For Each change As Action In {Sub() TestDevice.CallPrivate(button, "CustomButton_MouseDown", button, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)),
                                      Sub() button.Enabled = False, Sub() button.Enabled = True}
            change()
            Assert.NotNull(TestDevice.FieldOf(Of Image)(button, "ImageBack"))
        Next
    End Sub

    <Fact>
    Public Sub LearningEnd_ClosesTheTestAndShowsTheMenuAgain()
        LoadMenu(Sub(menu)
                     Dim trial As Test = CType(PilotQuest.Common._objApp.Tests(0), Test)
                     ' A running test made from the shipped trial: user 1, not randomized, all
                     ' questions, 70 to pass.
                     objTest = New Test(trial.TestID, 1, False, "All", "", True, 70, trial.ElapseTime)
                     objViewOption = New ViewOption(True, False, True, False)
                     Dim view As New TestView(False)
                     ' objFrmTest is a non-public instance property, so reflection sets it to make
                     ' the menu hold this view as its open test, hidden as it is while a test
                     ' runs.
                     menu.GetType().GetProperty("objFrmTest", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(menu, view)
                     view.Show()
                     menu.Hide()

                     ' The Yes answer accepts closing the test.
                     Dim shown = TestDevice.Answering(DialogResult.Yes, Sub() TestDevice.CallPrivate(menu, "EndOfQuestions"))

                     Assert.Equal({"You have reached the end of the test. Do you want to close it?"}, shown)
                     Assert.True(menu.Visible)
                     Assert.True(view.IsDisposed)
                     Assert.Null(objTest)
                 End Sub)
    End Sub

    <Fact>
    Public Sub StartTest_AViewThatCannotBeBuiltLeavesTheMenu()
        LoadMenu(Sub(menu)
                     Dim options As New TestOptions(1)
                     menu.GetType().GetProperty("objFrmTestOption", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(menu, options)
                     options.Show()
                     objViewOption = Nothing ' the view reads its options as it is built

                     ' The OK answer clears the error box. Its text starts with the method's
                     ' prefix, and the menu must end up visible, not hidden behind the failed
                     ' view.
                     Dim shown = TestDevice.Answering(DialogResult.OK, Sub() TestDevice.CallPrivate(menu, "StartTest"))

                     Assert.StartsWith("BaseUIObject:StartTest: ", shown.Single())
                     Assert.True(menu.Visible)
                 End Sub)
    End Sub

End Class
