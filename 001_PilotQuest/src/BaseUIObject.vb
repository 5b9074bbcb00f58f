' Runs the main menu form of the quiz application: the constructor builds the custom button panel
' and the application object, and the Load handler shows the splash image, runs licence and
' test-database checks, then draws the current user onto the background. The form then drives the
' whole test session through WithEvents child forms: options start a TestView, whose events open
' the end-of-test, score, question-grid and review forms, and each of these calls back here. The
' shared globals objViewOption, objTest, _objApp and CurrentUser carry state between forms and are
' set to Nothing whenever a test is closed.
Imports System.IO
Imports System.Convert
Imports System.Text
Public Class BaseUIObject
    ''' <summary>
    ''' Native process launch from coredll. Only AVCalc calls it, with no security attributes, no
    ''' inheritance, no creation flags and a default environment and directory; the result code is
    ''' ignored.
    ''' </summary>
    Public Declare Function CreateProcess Lib "coredll.Dll" (ByVal strImageName As String, ByVal strCmdLine As String, ByVal pProcessAttributes As IntPtr, ByVal pThreadAttributes As IntPtr, ByVal bInheritsHandle As Integer, ByVal dwCreationFlags As Integer, ByVal pEnvironment As IntPtr, ByVal pCurrentDir As IntPtr, ByVal bArray() As Byte, ByVal oProc As ProcessInfo) As Integer
    ''' <summary>
    ''' Sequential layout keeps the four integers in the order the native call writes them. Being a
    ''' class, the instance is passed by reference, so the callee can fill in its fields.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> Public Class ProcessInfo
        Public Process As Integer
        Public Thread As Integer
        Public ProcessID As Integer
        Public ThreadID As Integer
    End Class
#Region " Variables Declaration "
    ''' <summary>
    ''' Every child form is held WithEvents so that the Handles clauses below follow whichever
    ''' instance the field holds. Assigning a new form rewires its events to this class.
    ''' </summary>
    Private WithEvents objFrmTests As Tests
    Private WithEvents objFrmCustomTests As CustomTest
    Private WithEvents objFrmTestOption As TestOptions
    Private WithEvents objFrmTest As TestView
    Private WithEvents objFrmEndTestNotification As EndTest
    Private WithEvents objQuestionsGrid As QuestionsGrid
    Private WithEvents objFrmTestScore As TestScore
    Private WithEvents objFrmReview As Review
    ''' <summary>
    ''' Drawing surface over the background image. Load_Background creates it and disposes it again.
    ''' </summary>
    Private g As Graphics
#End Region
#Region "Initializers"
    ''' <summary>
    ''' Designer setup runs first so the panel controls exist before the custom buttons are added.
    ''' If ObjApp cannot be built, a critical message is shown and the application exits.
    ''' </summary>
    Public Sub New()
        ' Designer code
        InitializeComponent()
        Me.Text = AppHeaderName
        ' Custom code
        InitializeComponentPanel()
        Try
            _objApp = New ObjApp
        Catch ex As Exception
            If MsgBox("BaseUIObject_Load:" & ex.Message, MsgBoxStyle.Critical) = MsgBoxResult.Ok Then
                Application.Exit()
            End If
        End Try
        CurrentUser = New IDName
        ' The default user from the data layer replaces the empty IDName just assigned.
        CurrentUser = objDAL.GetDefaultUserIDname
    End Sub
    Private Sub InitializeComponentPanel()
        ' Custom Code
        Button1 = New CustomButton("About", CustomButton.bg90x19, Color.Black)
        btnStartTest = New CustomButton("Start Test", CustomButton.bg110x19, Color.Black, New Font("Tahoma", 9, FontStyle.Bold))
        btnSettings = New CustomButton("Settings", CustomButton.bg90x19, Color.Black)
        btnHelp = New CustomButton("Help", CustomButton.bg90x19, Color.Black)
        btnStats = New CustomButton("Reviews", CustomButton.bg90x19, Color.Black)
        Button3 = New CustomButton("Quit", CustomButton.bg90x19, Color.Black)
        btnTests = New CustomButton("Tests", CustomButton.bg90x19, Color.Black)
        Me.ControlPanel.Controls.Add(Button1)
        Me.ControlPanel.Controls.Add(btnStartTest)
        Me.ControlPanel.Controls.Add(btnSettings)
        Me.ControlPanel.Controls.Add(btnHelp)
        Me.ControlPanel.Controls.Add(btnStats)
        Me.ControlPanel.Controls.Add(Button3)
        Me.ControlPanel.Controls.Add(btnTests)
        Button1.BringToFront()
        btnStartTest.BringToFront()
        btnSettings.BringToFront()
        btnHelp.BringToFront()
        btnStats.BringToFront()
        Button3.BringToFront()
        btnTests.BringToFront()
        Button1.Location = New System.Drawing.Point(144, 216)
        Button1.Size = New System.Drawing.Size(90, 19)
        btnStartTest.Location = New System.Drawing.Point(15, 88)
        btnStartTest.Size = New System.Drawing.Size(110, 19)
        btnSettings.Location = New System.Drawing.Point(144, 120)
        btnSettings.Size = New System.Drawing.Size(90, 19)
        btnHelp.Location = New System.Drawing.Point(144, 184)
        btnHelp.Size = New System.Drawing.Size(90, 19)
        btnStats.Location = New System.Drawing.Point(144, 152)
        btnStats.Size = New System.Drawing.Size(90, 19)
        Button3.Location = New System.Drawing.Point(144, 248)
        Button3.Size = New System.Drawing.Size(90, 19)
        btnTests.Location = New System.Drawing.Point(144, 88)
        btnTests.Size = New System.Drawing.Size(90, 19)
    End Sub
    ''' <summary>
    ''' Load runs the startup gates in a fixed order: splash, database presence, licence state, then
    ''' per-test integrity. Any gate can call Application.Exit, and Load_Background runs last.
    ''' </summary>
    Public Sub BaseUIObject_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Custom Code
        Dim strSplashPath As String = strBaseAImgPath & strImSplash
        Dim splashImage As Image
        ' The splash is shown only if the image file exists, and it is sized to fill the 240x320
        ' form.
        If File.Exists(strSplashPath) Then
            With pbSplash
                If Not splashImage Is Nothing Then
                    splashImage.Dispose()
                End If
                splashImage = New Bitmap(IO.Path.GetFullPath(strSplashPath))
                .Image = splashImage
                .Size = New Size(240, 320)
            End With
        End If
        '---------------------------------------------------------------------------------------------------------
        Try
            ' If the database is absent, a settings form is opened instead of failing. An
            ' exception here is shown and ends the application.
            CheckDBExistence()
            '---------------------------------------------------------------------------------
        Catch ex As Exception
            If MsgBox("BaseUIObject_Load:" & ex.Message, MsgBoxStyle.Critical) = MsgBoxResult.Ok Then
                Application.Exit()
            End If
        End Try
        Me.Visible = True
        ' The licence branch picks the check argument from State: 0 checks with Check(0), and any
        ' other value checks with Check(1). A failed check offers registration, and both No and a
        ' cancelled registration dialog exit.
        Dim objSupportManager As New Settings.Support
        If objSupportManager.Installed Then ' already installed
            If objSupportManager.State = 0 Then    ' ver. tr.
                If Not objSupportManager.Check(0) Then
                    Dim mDlgRes As DialogResult
                    Dim objFrmRegistration As Registration
                    mDlgRes = MessageBox.Show("Trial period expired. Register? ", AppHeaderName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                    If mDlgRes = DialogResult.Yes Then
                        objFrmRegistration = New Registration
                        If objFrmRegistration.ShowDialog = DialogResult.Cancel Then
                            Application.Exit()
                        End If
                    Else
                        Application.Exit()
                    End If
                End If
            Else ' ver. reg.
                If Not objSupportManager.Check(1) Then
                    Dim mDlgRes As DialogResult
                    Dim objFrmRegistration As Registration
                    mDlgRes = MessageBox.Show("Registration period expired. Register? ", AppHeaderName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                    If mDlgRes = DialogResult.Yes Then
                        objFrmRegistration = New Registration
                        If objFrmRegistration.ShowDialog = DialogResult.Cancel Then
                            Application.Exit()
                        End If
                    Else
                        Application.Exit()
                    End If
                End If
            End If
        Else ' it's the very first run
            ' First run initialises the support state and then applies the same Check(0) path as
            ' State 0.
            objSupportManager.FirstRun()
            If Not objSupportManager.Check(0) Then
                Dim mDlgRes As DialogResult
                Dim objFrmRegistration As Registration
                mDlgRes = MessageBox.Show("Registration period expired. Register? ", AppHeaderName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                If mDlgRes = DialogResult.Yes Then
                    objFrmRegistration = New Registration
                    If objFrmRegistration.ShowDialog = DialogResult.Cancel Then
                        Application.Exit()
                    End If
                Else
                    Application.Exit()
                End If
            End If
        End If
        ' Each test whose Base is empty is validated against stored values before the menu is
        ' used.
        Dim arrTest As New ArrayList
        Dim LocalObjTest As New Test
        Dim objInterface As New Settings.InterfaceR
        Try
            arrTest = _objApp.Tests
            For Each LocalObjTest In arrTest
                If LocalObjTest.Base = "" Then
                    ' If vs is True, the test's .sdf file must exist under BaseDir\Data. If vs is
                    ' False, the application exits unless the PQ_Trial exception below holds.
                    If objInterface.vs(LocalObjTest.TestID) Then
                        '------- Ver. check started-------
                        If File.Exists(BaseDir & "\Data\" & LocalObjTest.TestID & ".sdf") Then
                            ' PQ_Trial with a stored creation value of 1 skips the timestamp
                            ' comparison.
                            If Not (LocalObjTest.TestID = "PQ_Trial" And objInterface.GetCreationTime(LocalObjTest.TestID) = 1) Then
                                Dim TimeStr As String = File.GetCreationTime(BaseDir & "\Data\" & LocalObjTest.TestID & ".sdf").ToString
                                Dim device As New Settings.Device
                                ' The file's creation time text is turned into ASCII bytes, passed
                                ' through Encript, and converted to Int32. The result must equal
                                ' the value stored for the test, or the application exits.
                                Dim te As Int32 = ToInt32(device.Encript(System.Text.Encoding.ASCII.GetBytes(TimeStr)))
                                If objInterface.GetCreationTime(LocalObjTest.TestID) <> te Then
                                    MessageBox.Show("Test error(1)! Pilot Quest will now close!", AppHeaderName)
                                    Application.Exit()
                                End If
                            End If
                        Else
                            MessageBox.Show("Test database missing! Pilot Quest will now close!", AppHeaderName)
                            Application.Exit()
                        End If
                        '-------End-------- Ver. check ended
                    Else
                        ' Without vs, only PQ_Trial with a stored value of 1 is accepted.
                        If Not (LocalObjTest.TestID = "PQ_Trial" And objInterface.GetCreationTime(LocalObjTest.TestID) = 1) Then
                            MessageBox.Show("Test error(2)! Pilot Quest will now close!", AppHeaderName)
                            Application.Exit()
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
        Load_Background()
    End Sub
    ''' <summary>
    ''' Only opens TSettings non-modally; the load sequence continues at once.
    ''' </summary>
    Private Sub CheckDBExistence()
        If Not _objApp.DBExist Then
            Dim objFrmTSettings As New TSettings
            objFrmTSettings.Show()
        End If
    End Sub
#End Region
#Region "Controls code"
    ''' <summary>
    ''' The box is hidden while it is rebound. DataSource is cleared before Items.Clear because
    ''' WinForms does not allow the item list to change while it is bound.
    ''' </summary>
    Private Sub PopulateComboBox(ByRef ComboBox As System.Windows.Forms.ComboBox)
        With ComboBox
            .Visible = False
            .DataSource = Nothing
            .Items.Clear()
        End With
        Dim UserList As ArrayList
        Try
            UserList = _objApp.Users
            With ComboBox
                .DataSource = UserList
                .DisplayMember = "CallSign"
                .ValueMember = "UserID"
                ' On an empty user list, selecting index 0 throws. The message box then reports
                ' it, and Finally still shows the box again.
                .SelectedIndex = 0
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message, AppHeaderName)
        Finally
            ComboBox.Visible = True
        End Try
    End Sub
#End Region
#Region "Panel button code"
    '------------------------------------Settings opening-------------------------------------------
    Private Sub btnSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSettings.Click
        Dim objFrmTsettings As New TSettings
        ' Settings may change the current user, so the background with the user name is redrawn
        ' afterwards.
        objFrmTsettings.ShowTSettings(Me)
        Load_Background()
        Me.Refresh()
    End Sub
    '---------------------------------------------Help code----------------------------------------
    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        ' Opens every help chapter.
        Dim objHelpChapter As New HelpChapter("All", True)
        objHelpChapter.ShowHelpChapter()
    End Sub
    Private Sub btnTests_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTests.Click
        ' A new Tests form is created on each click, so AddUpdate_CustomTests is wired to this
        ' instance.
        objFrmTests = New Tests
        objFrmTests.ShowTests(Me)
    End Sub
    Private Sub AddUpdate_CustomTests() Handles objFrmTests.AddUpdateCustomTests
        objFrmCustomTests = New CustomTest
        objFrmCustomTests.ShowDialog()
    End Sub
    ''' <summary>
    ''' Closes the custom test editor and reloads the test list if the Tests form exists.
    ''' </summary>
    Private Sub TestDB_Changed() Handles objFrmCustomTests.TestsDB_Changed
        objFrmCustomTests.Close()
        If Not objFrmTests Is Nothing Then
            objFrmTests.ReLoad()
        End If
    End Sub
    '----------------------------------------------------------Start test selection----------------------------------------------------------
    Private Sub btnStartTest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStartTest.Click
        ' The wait cursor covers the construction of TestOptions, which receives the current
        ' user's ID.
        Cursor.Current = Cursors.WaitCursor
        Cursor.Show()
        objFrmTestOption = New TestOptions(CInt(CurrentUser.UserID))
        Cursor.Current = Cursors.Default
        objFrmTestOption.Show()
    End Sub
    ''' <summary>
    ''' The options form is closed before TestView is built. If construction fails, the message is
    ''' shown and the menu stays visible.
    ''' </summary>
    Private Sub StartTest() Handles objFrmTestOption.Button_StartTest_Clicked
        objFrmTestOption.btnTest.bFormClosed = True
        objFrmTestOption.Close()
        Try
            objFrmTest = New TestView(False)
        Catch ex As Exception
            MsgBox("BaseUIObject:StartTest: " & ex.Message, , vbCritical)
            ' No test view: the menu stays.
            Exit Sub
        Finally
        End Try
        objFrmTest.ControlBox = False
        objFrmTest.Show()
        ' The menu is hidden while the test runs. The handlers that end the test show it again.
        Me.Hide()
    End Sub
    Private Sub TestView_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs)
        If MessageBox.Show("Do you really want to end the test?", AppHeaderName, MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
            objFrmTest.Close()
        Else
            objFrmTest.Show()
        End If
    End Sub
    ''' <summary>
    ''' In show-correct-answer mode, the user is asked and the test is closed on Yes. Otherwise the
    ''' EndTest notification form takes over with its Resume, Grade, Terminate and grid choices.
    ''' </summary>
    Private Sub EndOfQuestions() Handles objFrmTest.EndOfQuestions
        If objViewOption.ShowCorrectAnswerOnly Then
            If MessageBox.Show("You have reached the end of the test. Do you want to close it?", AppHeaderName, MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                Me.Show()
                objFrmTest.Close()
                objViewOption = Nothing
                objTest = Nothing
            End If
        Else
            objFrmEndTestNotification = New EndTest
            objFrmEndTestNotification.EndTestMessage = "You have reached the end of the test!"
            objFrmEndTestNotification.ControlBox = False
            objFrmEndTestNotification.Show()
        End If
    End Sub
    Private Sub AnalyzeQuestionGridTest() Handles objFrmTest.AnalyzeQuestionsGrid
        objQuestionsGrid = New QuestionsGrid
        objQuestionsGrid.Show()
    End Sub
    ''' <summary>
    ''' Same two paths as EndOfQuestions, but the notification is marked with EndTestWay = True.
    ''' TestWay later reads that flag to pause the timer.
    ''' </summary>
    Private Sub EndTest() Handles objFrmTest.EndTest
        If objViewOption.ShowCorrectAnswerOnly Then
            If MessageBox.Show("Are you sure you want to close the test?", AppHeaderName, MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                Cursor.Current = Cursors.Default
                Me.Show()
                objFrmTest.Close()
                objViewOption = Nothing
                objTest = Nothing
            End If
        Else
            objFrmEndTestNotification = New EndTest
            objFrmEndTestNotification.ControlBox = False
            objFrmEndTestNotification.EndTestWay = True
            objFrmEndTestNotification.Show()
        End If
    End Sub
    ''' <summary>
    ''' Opens a calculator for the current question. If the registry integer Instl is 1 and an
    ''' install directory is found, aviaE6B.exe is launched with three arguments; otherwise Calc.exe
    ''' is launched.
    ''' </summary>
    Private Sub AVCalc(ByVal Q_Overview As String, ByVal Path As String, ByVal Pictures As String) Handles objFrmTest.AVCalc
        Dim objInterface As New Settings.InterfaceR
        If objInterface.GetIKeyValueLM("SOFTWARE\\Apps\\ASITCON CORP AVIA (E6-B)", "Instl") = 1 Then
            Dim E6BPath As String = objInterface.GetSKeyValueLM("SOFTWARE\\ASITCON CORP\\FC", "InstallDirectory")
            Dim proc As New ProcessInfo()
            If E6BPath <> "" Then
                ' Embedded quotes are stripped before each argument is wrapped in quotes. For
                ' example, an overview of a"b becomes "ab", so each argument stays one token.
                Dim strCmdLine As String = String.Format("""{0}""  ""{1}"" ""{2}""", Replace(Q_Overview, """", ""), Replace(Path, """", ""), Replace(Pictures, """", ""))
                Dim strImageName As String = E6BPath & "\aviaE6B.exe"
                CreateProcess(strImageName, strCmdLine, Nothing, Nothing, _
                0, 0, Nothing, Nothing, New Byte(128) {}, proc)
            Else
                CreateProcess("Calc.exe", "", Nothing, Nothing, _
                0, 0, Nothing, Nothing, New Byte(128) {}, proc)
            End If
        Else
            Dim proc As New ProcessInfo()
            CreateProcess("Calc.exe", "", Nothing, Nothing, _
            0, 0, Nothing, Nothing, New Byte(128) {}, proc)
        End If
    End Sub
    Private Sub AnalyzeQuestionGrid() Handles objFrmEndTestNotification.AnalyzeQuestionsGrid
        objQuestionsGrid = New QuestionsGrid
        objQuestionsGrid.Show()
    End Sub
    ''' <summary>
    ''' Clears EndTestWay, closes the notification and restarts the test timer.
    ''' </summary>
    Private Sub ResumeTest() Handles objFrmEndTestNotification.ResumeTest
        objFrmEndTestNotification.EndTestWay = False
        objFrmEndTestNotification.btnCancel.bFormClosed = True
        objFrmEndTestNotification.Close()
        objFrmTest.ResumeTimer()
    End Sub
    ''' <summary>
    ''' The notification is replaced by a TestScore form with no control box, so the score form's
    ''' own events decide what happens next.
    ''' </summary>
    Private Sub GradeTest() Handles objFrmEndTestNotification.GradeTest
        objFrmEndTestNotification.btnGrade.bFormClosed = True
        objFrmEndTestNotification.Close()
        objFrmTestScore = New TestScore
        objFrmTestScore.ControlBox = False
        objFrmTestScore.Show()
    End Sub
    ''' <summary>
    ''' Clears the shared test state, returns to the menu and closes the test view.
    ''' </summary>
    Private Sub TerminateTest1() Handles objFrmEndTestNotification.TerminateTest
        objFrmEndTestNotification.btnEnd.bFormClosed = True
        objFrmEndTestNotification.Close()
        objViewOption = Nothing
        objTest = Nothing
        Me.Show()
        objFrmTest.Close()
    End Sub
    ''' <summary>
    ''' Jumping to a question from the grid dismisses any end-of-test notice. The ID is read before
    ''' the grid closes, then the timer resumes and the view moves to that question.
    ''' </summary>
    Private Sub RequestQuestion() Handles objQuestionsGrid.RequestQuestion
        If Not objFrmEndTestNotification Is Nothing Then
            objFrmEndTestNotification.EndTestWay = False
            objFrmEndTestNotification.Close()
        End If
        Dim ID As Integer = objQuestionsGrid.QuestionID
        objQuestionsGrid.Close()
        objFrmTest.ResumeTimer()
        objFrmTest.DisplayView(ID)
    End Sub
    ''' <summary>
    ''' While the notification is marked EndTestWay, the test timer is paused.
    ''' </summary>
    Private Sub TestWay() Handles objQuestionsGrid.TestWay
        If Not objFrmEndTestNotification Is Nothing Then
            If objFrmEndTestNotification.EndTestWay Then
                objFrmTest.PauseTimer()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Ends the test from the score form the same way TerminateTest1 does.
    ''' </summary>
    Private Sub TerminateTest2() Handles objFrmTestScore.TerminateTest
        objFrmTestScore.Close()
        objViewOption = Nothing
        objTest = Nothing
        Me.Show()
        objFrmTest.Close()
    End Sub
    ''' <summary>
    ''' Returns to the menu and closes both the test view and the options form. The shared test
    ''' state is not cleared here.
    ''' </summary>
    Private Sub TerminateTest3() Handles objFrmTest.TerminateTest
        Me.Show()
        objFrmTest.Close()
        objFrmTestOption.Close()
    End Sub
    ''' <summary>
    ''' When time runs out, the score form opens directly without a notification.
    ''' </summary>
    Private Sub TimeExpired() Handles objFrmTest.TimeExpired
        objFrmTestScore = New TestScore
        objFrmTestScore.ControlBox = False
        objFrmTestScore.Show()
    End Sub
    Private Sub CategoryReview() Handles objFrmTestScore.ReviewCategory
        ' The review form opens modally for the category selected on the score form.
        objFrmReview = New Review(objFrmTestScore.SelectedCatID)
        objFrmReview.ShowDialog()
    End Sub
    Private Sub ReviewQuestion() Handles objFrmReview.ReviewQuestion
        ' The second TestView is built in review mode. It shows the question from the shared
        ' objTest that matches the ID selected in the review form.
        Dim lObjFrmTestView As New TestView(True)
        lObjFrmTestView.Question = objTest.GetQuestionByID(CInt(objFrmReview.SelectedQuestID))
        lObjFrmTestView.ShowAsReview()
    End Sub
#End Region
    ''' <summary>
    ''' The shared objects are released before the application exits.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click
        objViewOption = Nothing
        objTest = Nothing
        _objApp = Nothing
        Application.Exit()
    End Sub
    ''' <summary>
    ''' Tapping the splash hides it and moves the control panel up to the top of the form.
    ''' </summary>
    Private Sub HideSplash(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbSplash.Click
        pbSplash.Hide()
        Me.ControlPanel.Top = 0
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim obj As New About
        obj.Show()
    End Sub
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        ' SelectUser is set before opening settings, then the background is redrawn with the
        ' possibly changed user.
        SelectUser = True
        Dim objFrmTsettings As New TSettings
        objFrmTsettings.ShowTSettings(Me)
        Load_Background()
    End Sub
    Private Sub btnStats_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStats.Click
        ' Opens the stats form and passes this form to ShowReviews.
        Dim lObjReviews As New Stats
        lObjReviews.ShowReviews(Me)
    End Sub
    ''' <summary>
    ''' Reloads mainbk.jpg into PictureBox2 when the file exists, then writes the current call sign
    ''' onto that image.
    ''' </summary>
    Private Sub Load_Background()
        Dim strBKP As String = strBaseAImgPath & "mainbk.jpg"
        Dim bkImage As Image
        If File.Exists(strBKP) Then
            With PictureBox2
                If Not bkImage Is Nothing Then
                    bkImage.Dispose()
                End If
                bkImage = New Bitmap(IO.Path.GetFullPath(strBKP))
                .Image = bkImage
                .Size = New Size(240, 320)
            End With
        End If
        ' Graphics.FromImage needs PictureBox2 to hold an image. If the file is missing, the image
        ' already in the box is drawn on.
        g = Graphics.FromImage(PictureBox2.Image)
        ' The default user gets a suffix; for call sign Ace the text is "Ace: Default". The label
        ' objects are not kept, and each receives g with position (41, 46).
        If objDAL.GetDefaultUser = CurrentUser.CallSign Then
            Dim UserDefault As New CustomLabel(CurrentUser.CallSign & ": " & "Default", New Font("Tahoma", 8, FontStyle.Bold), Color.DarkBlue, New Point(41, 46), g)
        Else
            Dim User As New CustomLabel(CurrentUser.CallSign, New Font("Tahoma", 8, FontStyle.Bold), Color.DarkBlue, New Point(41, 46), g)
        End If
        g.Dispose()
    End Sub
    ''' <summary>
    ''' Press and release swap between images 1 and 0 of ImageList2 to give PictureBox1 a button
    ''' feel.
    ''' </summary>
    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        PictureBox1.Image = ImageList2.Images(1)
    End Sub
    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        PictureBox1.Image = ImageList2.Images(0)
    End Sub

End Class
