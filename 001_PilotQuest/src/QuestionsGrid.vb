' Shows the current test's questions as icons marked answered, unanswered or marked, and reports
' the user's pick through events. The constructor fills imList from image files in
' Common.strBaseAImgPath. On load, the list view and the three legend boxes draw from that list,
' and one item is added per QStatus. Picking exactly one item stores its ID in QuestionID before
' RequestQuestion is raised, so handlers can read the ID then. Closing raises TestWay and then
' disposes the form.
Imports System.ComponentModel

Public Class QuestionsGrid
    Inherits System.Windows.Forms.Form

    Private topLabel As CustomBox
    Private topLine As CustomBox
    Private oldEndTestForm As New EndTest
    Private flag As Integer = 0

#Region "Start tutorial"
#End Region

#Region "Events"
    Public Event TestWay()
    Public Event RequestQuestion()
#End Region

#Region " Vars Declaration "
    Private _QuestionID As Integer
#End Region

#Region " Properties Declaration "
    Public ReadOnly Property QuestionID() As Integer
        Get
            Return _QuestionID
        End Get
    End Property
#End Region

#Region " Constructor "
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.Text = Common.AppHeaderName

        Dim ImageFileNames As New ArrayList
        ImageFileNames.Add("aqs1.jpg")
        ImageFileNames.Add("uqs.jpg")
        ImageFileNames.Add("mqs1.jpg")
        ImageFileNames.Add("help_bt.jpg")

        Dim sFile, ImagePath As String
        Dim SmallImage As System.Drawing.Image
        ' Only files that exist are added, so image indexes shift when one is missing; if aqs1.jpg
        ' is absent, uqs.jpg becomes index 0.
        For Each sFile In ImageFileNames
            ImagePath = Common.strBaseAImgPath & sFile
            If System.IO.File.Exists(ImagePath) Then
                ' The bitmap from the previous pass is disposed before the next file is loaded,
                ' since the list holds its own copy.
                If SmallImage Is Nothing = False Then
                    SmallImage.Dispose()
                End If
                SmallImage = New Bitmap(IO.Path.GetFullPath(ImagePath))
                imList.Images.Add(New Bitmap(SmallImage)) ' a copy: Mono's ImageList reads the image only when drawn, after the loop disposed it
            End If
        Next

        ' Load the top label
        topLabel = New CustomBox
        topLabel.Text = "   Question List"
        topLabel.Font = New Font("Arial", 8.5, FontStyle.Bold)
        topLabel.TextWidth = 250
        topLabel.ForeColor = Color.DarkBlue

        topLabel.Location = New Point(0, 7)
        topLabel.Size = New Size(250, topLabel.TextHeight)
        topLabel.Refresh()

        topLine = New CustomBox
        topLine.Text = "________________________________"
        topLine.Font = New Font("Tahoma", 9, FontStyle.Bold)
        topLine.TextWidth = 250
        topLine.ForeColor = Color.Black

        ' The rule sits just under the label text: a label height of 14 puts it at y 12.
        topLine.Location = New Point(0, topLabel.TextHeight - 2)
        topLine.Size = New Size(250, 30)
        topLine.Refresh()
        Me.Controls.Add(topLabel)
        Me.Controls.Add(topLine)

        TBar.ImageList = imList
        ' Index 3 is help_bt.jpg only when all four files loaded.
        ToolBarBtnHelp.ImageIndex = 3
    End Sub
#End Region

#Region "Form_Load"
    Private Sub QuestionGrid_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadApplicationImages()
        AssessTestStatus()
        Cursor.Current = Cursors.Default
    End Sub
#End Region

#Region "LoadApplicationImages"
    Private Sub LoadApplicationImages()
        lvQuestions.LargeImageList = imList

        Dim numImages As Integer = imList.Images.Count

        ' Each guard keeps the index below the image count; with two images only the answered and
        ' unanswered boxes get pictures.
        If 0 <= numImages - 1 Then
            pbAnswered.Image = imList.Images(0)
        End If
        If 1 <= numImages - 1 Then
            pbUnanswered.Image = imList.Images(1)
        End If
        If 2 <= numImages - 1 Then
            pbMarked.Image = imList.Images(2)
        End If
    End Sub
#End Region

#Region "AssessTestStatus"
    Private Sub AssessTestStatus()
        If Common.objTest.QuestStatusList.Count > 0 Then
            For Each _QS As QStatus In Common.objTest.QuestStatusList
                Dim LVItem As New ListViewItem
                LVItem.Text = _QS.QuestID
                ' Indexes follow the load order of the constructor's file list.
                If _QS.Answered Then
                    LVItem.ImageIndex = 0
                End If

                If Not _QS.Answered Then
                    LVItem.ImageIndex = 1
                End If

                ' Marked is checked last, so a marked question shows the marked icon whether
                ' answered or not.
                If _QS.Marked Then
                    LVItem.ImageIndex = 2
                End If

                lvQuestions.Items.Add(LVItem)
            Next
        End If
    End Sub
#End Region

#Region "ListView_SelectedIndexChanged"
    Private Sub ListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvQuestions.SelectedIndexChanged
        Dim theCollection As ListView.SelectedIndexCollection = lvQuestions.SelectedIndices
        Dim selectedQuestion As ListViewItem

        ' The count can be 0 while the selection changes, which is ignored.
        Select Case theCollection.Count
            Case 0
                Exit Sub
            Case Is > 1
                MsgBox("Selecting more than one item is not allowed!")
                Exit Sub
            Case 1
                selectedQuestion = lvQuestions.Items(theCollection(0))
                ' The ID is read back from the item text set from QuestID; CInt throws if that
                ' text isn't numeric.
                _QuestionID = CInt(Trim(selectedQuestion.Text))
                RaiseEvent RequestQuestion()
        End Select
    End Sub
#End Region

#Region "TBarButtonClick"
    Private Sub TBar_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles TBar.ButtonClick
        ' Only the first toolbar button is handled, and it opens the help chapter for this grid.
        Dim idx As Integer = TBar.Buttons.IndexOf(e.Button)
        Select Case idx
            Case 0
                Dim newForm As New HelpChapter("QuestionGrid", False)
                newForm.ShowHelpChapter()
        End Select
    End Sub
#End Region

#Region "FormClosing"
    Private Sub QuestionsGrid_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        ' TestWay is raised before Dispose, so its handlers run while the form still exists.
        RaiseEvent TestWay()
        Me.Dispose()
    End Sub
#End Region

End Class
