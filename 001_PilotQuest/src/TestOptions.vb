' A Windows Forms dialog where a user picks an installed test and a mode, then starts that test.
' On load the test list is bound to cmbTests; choosing a test runs SetControls with "Test" or
' "CustomTest", and changing cmbMode runs it again with the chosen mode name. Checkbox and
' question-count handlers keep related options in step, so settings made inside SetControls pass
' through them too. Start Test builds a Test and a ViewOption from the current choices and raises
' Button_StartTest_Clicked for whoever shows the test.
Option Explicit On 

Public Class TestOptions

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Adds the custom buttons and header after the designer controls exist, and keeps the user ID
    ''' for building the Test later.
    ''' </summary>
    Public Sub New(ByVal UserID As Integer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Text = Common.AppHeaderName
        InitializeComponentPanel()


        'Add any initialization after the InitializeComponent() call
        _UserID = UserID
    End Sub

#End Region

    ''' <summary>
    ''' Passed to every Test built by btnTest_Click.
    ''' </summary>
    Private _UserID As Integer
    Friend WithEvents btnTest As CustomButton
    Friend WithEvents btnExit As CustomButton
    Private topSLabel As CustomBox
    Private topSLine As CustomBox
    Private Sub InitializeComponentPanel()
        btnExit = New CustomButton("Exit", CustomButton.bg56x19(), Color.Black)
        btnTest = New CustomButton("Start Test", CustomButton.bg85x19(), Color.Black)

        btnExit.Location = New Point(16, 253) : btnExit.Size = New Size(56, 19)
        btnTest.Location = New Point(145, 253) : btnTest.Size = New Size(85, 19)

        Me.Controls.Add(btnExit)
        Me.Controls.Add(btnTest)

        ' label
        topSLabel = New CustomBox()
        topSLabel.Text = "   Test Options"
        topSLabel.Font = New Font("Arial", 8.5, FontStyle.Bold)
        topSLabel.TextWidth = 250
        topSLabel.ForeColor = Color.DarkBlue
        topSLabel.Location = New Point(0, 7)
        topSLabel.Size = New Size(250, topSLabel.TextHeight)
        topSLabel.Refresh()

        'top line
        topSLine = New CustomBox()
        topSLine.Text = "________________________________"
        topSLine.Font = New Font("Tahoma", 9, FontStyle.Bold)
        topSLine.TextWidth = 250
        topSLine.ForeColor = Color.Black
        topSLine.Location = New Point(0, topSLabel.TextHeight - 2)
        topSLine.Size = New Size(250, 30)
        topSLine.Refresh()

        Me.Controls.Add(topSLabel) : Me.Controls.Add(topSLine)
    End Sub

#Region "Event"
    ''' <summary>
    ''' Raised only after objTest and objViewOption have been assigned, so a handler can read both
    ''' at once.
    ''' </summary>
    Public Event Button_StartTest_Clicked()

#End Region


#Region "Form related"
    Private Sub TestOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Leaves Start Test disabled; only a later test selection enables it again.
        SetControls("Initialize")

        ' The property is set to Nothing here, then read back by FillTests.
        _objApp.Tests = Nothing
        FillTests(Me.cmbTests)

    End Sub

    ''' <summary>
    ''' Mode is matched against exact strings, such as the trimmed cmbMode text; any other value
    ''' changes nothing. Each Checked or SelectedIndex set here can fire the handlers below, which
    ''' change partner controls, so the order of assignments decides the final state.
    ''' </summary>
    Private Sub SetControls(ByVal Mode As String)
        Select Case Mode
            Case "Initialize"
                ' If this changes the selection, cmbMode_SelectedIndexChanged first runs the
                ' "Test" case, and the lines after it then disable the controls again.
                Me.cmbMode.SelectedItem = "Test"
                Me.cmbMode.Enabled = False

                Me.ckbShowChapter.Enabled = False
                Me.ckbShowTimer.Enabled = False
                Me.ckbShowCorrectAnsOnly.Enabled = False
                Me.ckbShowCorrectAnsAfter.Enabled = False
                Me.ckbShowRandom.Enabled = False
                Me.lblDisplay.Enabled = False

                Me.cmbNumberOfQs.SelectedIndex = 1
                Me.cmbNumberOfQs.Enabled = False
                Me.lblQuestions.Enabled = False

                Me.btnTest.Enabled = False
            Case "Select Test", "Test"
                Me.cmbMode.Enabled = True
                Me.cmbMode.SelectedItem = "Test"

                Me.ckbShowChapter.Enabled = False
                ' Unchecking Chapter makes its handler check Random, which matches the value set a
                ' few lines below.
                Me.ckbShowChapter.Checked = False
                Me.ckbShowTimer.Enabled = False
                ' Checking the timer makes its handler set the question count to index 1, the same
                ' index set below.
                Me.ckbShowTimer.Checked = True
                Me.ckbShowCorrectAnsOnly.Enabled = False
                Me.ckbShowCorrectAnsOnly.Checked = False
                Me.ckbShowCorrectAnsAfter.Enabled = False
                Me.ckbShowCorrectAnsAfter.Checked = False
                Me.ckbShowRandom.Enabled = False
                Me.ckbShowRandom.Checked = True
                Me.lblDisplay.Enabled = False

                Me.cmbNumberOfQs.Enabled = False
                Me.cmbNumberOfQs.SelectedIndex = 1
                Me.lblQuestions.Enabled = False

                Me.btnTest.Enabled = True

            Case "Learning"
                Me.ckbShowChapter.Enabled = True
                Me.ckbShowChapter.Checked = True
                Me.ckbShowTimer.Enabled = False
                Me.ckbShowTimer.Checked = False
                Me.ckbShowCorrectAnsOnly.Enabled = True
                Me.ckbShowCorrectAnsOnly.Checked = True
                Me.ckbShowCorrectAnsAfter.Enabled = True
                Me.ckbShowCorrectAnsAfter.Checked = False
                Me.ckbShowRandom.Enabled = False
                Me.ckbShowRandom.Checked = False
                Me.lblDisplay.Enabled = True

                Me.cmbNumberOfQs.Enabled = True
                Me.cmbNumberOfQs.SelectedIndex = 4
                Me.lblQuestions.Enabled = True

                Me.btnTest.Enabled = True
            Case "Pre-Test"
                Me.ckbShowChapter.Enabled = True
                Me.ckbShowChapter.Checked = False
                Me.ckbShowTimer.Enabled = True
                Me.ckbShowTimer.Checked = True
                Me.ckbShowCorrectAnsOnly.Enabled = True
                Me.ckbShowCorrectAnsOnly.Checked = False
                Me.ckbShowCorrectAnsAfter.Enabled = True
                Me.ckbShowCorrectAnsAfter.Checked = True
                Me.ckbShowRandom.Enabled = True
                Me.ckbShowRandom.Checked = False
                Me.lblDisplay.Enabled = True

                Me.cmbNumberOfQs.Enabled = True
                Me.cmbNumberOfQs.SelectedIndex = 4
                Me.lblQuestions.Enabled = True

                Me.btnTest.Enabled = True
            Case "CustomTest"
                Me.cmbMode.Enabled = True
                ' Only switches the mode combo; if the selection changes, its handler then applies
                ' the "Learning" settings.
                Me.cmbMode.SelectedItem = "Learning"
        End Select
    End Sub

    Private Sub FillTests(ByRef ComboBox As ComboBox)
        With ComboBox
            ' The combo is hidden while it is rebound, and the Finally block shows it again even
            ' after an error.
            .Visible = False
            ' DataSource is cleared before Items.Clear, because WinForms does not allow editing
            ' Items while a DataSource is bound.
            .DataSource = Nothing
            .Items.Clear()
        End With

        Try
            Dim arrTests As ArrayList = _objApp.Tests
            If arrTests.Count > 0 Then
                With ComboBox
                    .DataSource = arrTests
                    .DisplayMember = "Description"
                    .ValueMember = "TestID"
                    ' Setting the index can raise cmbTests_SelectedIndexChanged, which picks the
                    ' mode for the first test.
                    .SelectedIndex = 0
                End With
            Else
                ' With no tests nothing is selected, so Start Test stays disabled from the
                ' "Initialize" case.
                MessageBox.Show("No tests installed!", Common.AppHeaderName)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Common.AppHeaderName)
        Finally
            ComboBox.Visible = True
        End Try
    End Sub

    Private Sub cmbTests_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTests.SelectedIndexChanged
        ' SelectedIndex is -1 while nothing is selected, and the cast below would then fail.
        If cmbTests.SelectedIndex >= 0 Then
            Dim objTest As Test = CType(cmbTests.SelectedItem, Test)

            ' An empty Base gives plain test mode; any other Base switches the mode to Learning.
            If objTest.Base = "" Then SetControls("Test") Else SetControls("CustomTest")
        End If
    End Sub

    Private Sub cmbMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMode.SelectedIndexChanged
        SetControls(Trim(CType(cmbMode.SelectedItem, String)))
    End Sub

    ''' <summary>
    ''' Chapter and Random are kept opposite; the handler pair stops because setting Checked to its
    ''' current value raises no event.
    ''' </summary>
    Private Sub ckbShowChapter_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ckbShowChapter.CheckStateChanged
        ckbShowRandom.Checked = Not ckbShowChapter.Checked
    End Sub

    Private Sub ckbShowTimer_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ckbShowTimer.CheckStateChanged
        If ckbShowTimer.Checked Then cmbNumberOfQs.SelectedIndex = 1
    End Sub

    Private Sub ckbShowCorrectAnsOnly_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ckbShowCorrectAnsOnly.CheckStateChanged
        ' Outside "Test" mode the two answer options stay opposite; in "Test" mode both may be off
        ' together.
        If cmbMode.SelectedItem <> "Test" Then ckbShowCorrectAnsAfter.Checked = Not ckbShowCorrectAnsOnly.Checked
    End Sub

    Private Sub ckbShowCorrectAnsAfter_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ckbShowCorrectAnsAfter.CheckStateChanged
        If cmbMode.SelectedItem <> "Test" Then ckbShowCorrectAnsOnly.Checked = Not ckbShowCorrectAnsAfter.Checked
    End Sub

    Private Sub ckbShowRandom_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ckbShowRandom.CheckStateChanged
        ckbShowChapter.Checked = Not ckbShowRandom.Checked
    End Sub

    ''' <summary>
    ''' Any count other than index 1 turns the timer off, and turning the timer on moves the count
    ''' back to index 1.
    ''' </summary>
    Private Sub cmbNumberOfQs_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNumberOfQs.SelectedIndexChanged
        If cmbNumberOfQs.SelectedIndex <> 1 Then
            ckbShowTimer.Checked = False
        End If
    End Sub

    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExit.Click
        _objApp.Tests = Nothing
        btnExit.bFormClosed = True
        Me.Close()
    End Sub

    Private Sub btnTest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTest.Click
        Cursor.Current = Cursors.WaitCursor
        Dim objTestSel As Test = CType(cmbTests.SelectedItem, Test)
        ' A test ID of "0" starts nothing.
        If objTestSel.TestID = "0" Then Exit Sub
        ' The question count is passed as the trimmed text of the selected item, not as its index.
        objTest = New Test(objTestSel.TestID, _UserID _
                                , ckbShowRandom.Checked _
                                , Trim(CType(cmbNumberOfQs.SelectedItem, String)) _
                                , objTestSel.Base, objTestSel.DisplayImgs, objTestSel.PercentageToPass, objTestSel.ElapseTime)

        If objTest.HaveQuestions Then
            objViewOption = New ViewOption(ckbShowChapter.Checked _
                                        , ckbShowTimer.Checked _
                                        , ckbShowCorrectAnsOnly.Checked _
                                        , ckbShowCorrectAnsAfter.Checked)
            RaiseEvent Button_StartTest_Clicked()
        Else
            ' No ViewOption is built and no event is raised, so the user stays on this form.
            MsgBox("Error: No questions for this test in the database!", MsgBoxStyle.OkOnly)
        End If
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        ' Opens the help chapter under the key "TestOptions".
        Dim objHelp As HelpChapter = New HelpChapter("TestOptions", False)
        objHelp.ShowHelpChapter()
    End Sub

    Private Sub TestOptions_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Me.Dispose(True)
    End Sub
#End Region

End Class
