' A modal dialog for browsing a pilot's reviews: the user picks a pilot, then a test that pilot
' added, then either one dated review or an overall or per-category chart. Loading fills the pilot
' list. Choosing a pilot fills the test list and UTestIDs. Choosing a test fills objTestsArray and
' the date list and enables the button. The button opens a chart or a single review depending on
' the two checkboxes. Both test-list handlers rely on the "Select test" placeholder at index 0, so
' list index i maps to UTestIDs(i - 1).
Imports Asitcon.Charts

Public Class Stats
    ''' <summary>
    ''' A placeholder entry with ID "0" sits at index 0, followed by the users in the order
    ''' Common._objApp.Users gives them.
    ''' </summary>
    Private IDNameArray As ArrayList
    ''' <summary>
    ''' Records of the chosen test for the chosen pilot, bound to dateSCbox and passed to either
    ''' chart dialog.
    ''' </summary>
    Private objTestsArray As ArrayList
    ''' <summary>
    ''' Test IDs in the same order as the descriptions in testsSCBox, minus that list's leading
    ''' placeholder.
    ''' </summary>
    Private UTestIDs As ArrayList
    Private objUniqueTests As Arraylist
    Private dt As System.Data.DataTable
    Dim topLabel, topLine As CustomBox
    Friend WithEvents btnDisplayGraph As CustomButton

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.Text = Common.AppHeaderName

        ' Starts disabled; only the test handler enables it, once at least one record is found.
        btnDisplayGraph = New CustomButton("Display Graph", CustomButton.bg120x19, Color.Black)
        btnDisplayGraph.Enabled = False
        btnDisplayGraph.Location = New Point(60, 240)
        btnDisplayGraph.Size = New Size(120, 19)

        Me.Controls.Add(btnDisplayGraph)


        topLabel = New CustomBox
        topLabel.Text = "   Reviews"
        topLabel.Font = New Font("Arial", 8.5, FontStyle.Bold)
        topLabel.TextWidth = 250
        topLabel.ForeColor = Color.DarkBlue
        topLabel.Location = New Point(0, 7)
        topLabel.Size = New Size(160, topLabel.TextHeight)
        topLabel.Refresh()

        topLine = New CustomBox
        topLine.Text = "________________________________"
        topLine.Font = New Font("Tahoma", 9, FontStyle.Bold)
        topLine.TextWidth = 250
        topLine.ForeColor = Color.Black
        ' The underscores are placed two pixels above the bottom of the heading text, so the rule
        ' sits just under it.
        topLine.Location = New Point(0, topLabel.TextHeight - 2)
        topLine.Size = New Size(250, 30)
        topLine.Refresh()
        Me.Controls.Add(topLabel)
        Me.Controls.Add(topLine)
    End Sub


#Region " Custom methods "

    Private Sub Stats_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        IDNameArray = New ArrayList
        Try
            'Get all users from the database, and add them to the arraylist
            'Fill the testSC with the usersArray
            IDNameArray.Add(New IDName("0", "Select User", "Select User"))

            For Each objIDName As IDName In Common._objApp.Users
                IDNameArray.Add(objIDName)
            Next

            With usersSCbox
                ' The members are set before DataSource, so any SelectedValue read while binding
                ' is already the UserID rather than the whole IDName object.
                .ValueMember = "UserID"
                .DisplayMember = "CallSign"
                .DataSource = IDNameArray
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message, Common.AppHeaderName)
        Finally
        End Try
    End Sub

    Private Sub usersSCbox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles usersSCbox.SelectedIndexChanged
        UTestIDs = New ArrayList
        objUniqueTests = New ArrayList

        Try
            ' "0" is the placeholder's ID, so picking the placeholder takes the reset branch.
            If usersSCbox.SelectedValue <> "0" Then 'a user has been selected
                'Get the unique tests added by the selected user
                UTestIDs = Common.objDAL.GetUniqueTestsID(usersSCbox.SelectedValue)

                If UTestIDs.Count > 0 Then 'Analyze only users with at least one test added
                    testsSCBox.Enabled = True
                    OverallCheckBox.Enabled = True
                    CatCheckBox.Enabled = True

                    ' The placeholder shifts every description up by one. With IDs {A, B}, the
                    ' list is {"Select test", descA, descB}, and picking index 2 maps to
                    ' UTestIDs(1) = B.
                    objUniqueTests.Add("Select test")
                    For Each objid As String In UTestIDs
                        objUniqueTests.Add(Common.objDAL.GetTestDescription(objid))
                    Next objid

                    With testsSCBox
                        .DataSource = objUniqueTests
                    End With
                Else 'no tests found
                    ' A pilot without tests leaves nothing to display, as the placeholder does.
                    ResetSelection()
                End If

            Else 'A specific user not selected
                ResetSelection()
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, Common.AppHeaderName)
        Finally
        End Try
    End Sub

    ' Resets the whole dialog to its initial disabled state.
    Private Sub ResetSelection()
        objTestsArray = Nothing
        objUniqueTests = Nothing
        testsSCBox.DataSource = Nothing
        testsSCBox.Enabled = False
        dateSCbox.DataSource = Nothing
        OverallCheckBox.CheckState = CheckState.Unchecked
        CatCheckBox.CheckState = CheckState.Unchecked
        OverallCheckBox.Enabled = False
        CatCheckBox.Enabled = False
        dateSCbox.Enabled = False
        btnDisplayGraph.Enabled = False
    End Sub

    Private Sub btnDisplayGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDisplayGraph.Click
        If OverallCheckBox.Checked Then
            ' Index 0 is the "Select test" placeholder, which has no test ID; -1 is no selection.
            If testsSCBox.SelectedIndex > 0 Then
                ' This reuses the records already fetched by the test handler, not a new lookup.
                Dim objSel As New nTestChart(UTestIDs(testsSCBox.SelectedIndex - 1), objTestsArray)
                objSel.ShowDialog()
            End If
        ElseIf CatCheckBox.Checked Then
            If testsSCBox.SelectedIndex > 0 Then
                Dim objSel As New nCatChart(UTestIDs(testsSCBox.SelectedIndex - 1), objTestsArray)
                objSel.ShowDialog()
            End If
        Else 'Single review
            'Show the review
            Dim objCR As New CReview(dateSCbox.SelectedValue)
            objCR.ShowReview(Me)
        End If
    End Sub

    Private Sub testsSCBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles testsSCBox.SelectedIndexChanged
        objTestsArray = New ArrayList
        Try
            ' -1 comes with a cleared list (the placeholder pilot or one without tests).
            If testsSCBox.SelectedIndex > 0 Then
                'Get the tests for the selected user and the selected test ID:
                objTestsArray = Common.objDAL.GetTestsByUserID(UTestIDs(testsSCBox.SelectedIndex - 1), usersSCbox.SelectedValue)
                If UTestIDs.Count > 0 Then
                    If objTestsArray.Count > 0 Then
                        btnDisplayGraph.Enabled = True
                        ' The overall chart covers every date, so the date picker stays disabled
                        ' while Overall is checked.
                        If OverallCheckBox.CheckState = CheckState.Unchecked Then 'Only enable the combobox with dates if the single review is selected
                            dateSCbox.Enabled = True
                        End If

                        With dateSCbox
                            ' DisplayMember and ValueMember come after DataSource here, unlike the
                            ' pilot list.
                            .DataSource = objTestsArray
                            .DisplayMember = "TestDate"
                            .ValueMember = "RID"
                        End With
                    End If

                Else 'No tests available
                    ' The date list empties, but the button keeps whatever state it had.
                    dateSCbox.DataSource = Nothing
                End If
            Else 'A specific test has not been selected
                dateSCbox.DataSource = Nothing
                btnDisplayGraph.Enabled = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Common.AppHeaderName)
        Finally
        End Try
    End Sub

    Private Sub OverallCheckBox_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OverallCheckBox.CheckStateChanged
        If Not OverallCheckBox.Checked Then
            dateSCbox.Enabled = True
            Label3.Enabled = True
        Else
            ' Unchecking the other box raises its handler, which re-enables the dates. Disabling
            ' them must therefore come after this line, or the other handler would undo it.
            CatCheckBox.CheckState = CheckState.Unchecked
            dateSCbox.Enabled = False
            Label3.Enabled = False
        End If
    End Sub
    Private Sub CatCheckBox_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CatCheckBox.CheckStateChanged
        If Not CatCheckBox.Checked Then
            dateSCbox.Enabled = True
            Label3.Enabled = True
        Else
            ' Same ordering as in the Overall handler: the other box is unchecked first so that
            ' the disabling below is the last word.
            OverallCheckBox.CheckState = CheckState.Unchecked
            dateSCbox.Enabled = False
            Label3.Enabled = False
        End If
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        ' The chapter name "Reviews" matches this dialog's heading.
        Dim objHC As New HelpChapter("Reviews", False)
        objHC.ShowHelpChapter()
    End Sub

    Public Function ShowReviews(ByVal caller As BaseUIObject)
        ' Blocks until the dialog closes; caller is not used.
        Me.ShowDialog()
    End Function

    Private Sub Stats_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Every close, including the window's close box, reports Cancel to the code that opened
        ' the dialog.
        Me.DialogResult = DialogResult.Cancel
    End Sub

#End Region
End Class
