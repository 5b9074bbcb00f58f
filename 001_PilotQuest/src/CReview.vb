' Loads one test history record by its RID, together with its per-category reviews, and builds a
' scrollable score report at run time. The Load handler fetches the data and then calls
' DisplayTestScoreView, which fills a panel top-down with labels and ScoreLineGraph controls
' placed by a TestScoreViewProcessor. When the processor reports that the content is too tall, a
' vertical scroll bar moves the panel. Any exception during loading or layout is shown in a
' message box and the form closes. ShowReview opens the form modally, and the Closing handler sets
' its DialogResult to Cancel.
Partial Public Class CReview
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal RID As Integer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Text = AppHeaderName
        ' RID is kept so the Load handler can fetch the record; the two objects created next are
        ' replaced there by the loaded record and its reviews.
        Me.RID = RID
        objHistoryRecord = New ObjHistory
        objReviewsArray = New ArrayList()
    End Sub

#Region "Declarations"
    Private objHistoryRecord As ObjHistory
    Private objReviewsArray As ArrayList
    Private RID As Integer
    Private _SelectedCatID As String
    Private objPanel As Panel
    Private objCategoryList As ArrayList
    Private objScrollBar As VScrollBar

#End Region

#Region "Events"
    Public Event TerminateTest()
    Public Event ReviewCategory()
    Public Event EndTest()
#End Region

#Region "Properties"
    Public ReadOnly Property SelectedCatID() As String
        Get
            Return _SelectedCatID
        End Get
    End Property
#End Region

    Private Sub CReview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            ' The record must be loaded before GetReviews is read, because the reviews come from
            ' that record.
            objHistoryRecord = objDAL.GetTestByRID(RID)
            objReviewsArray = objHistoryRecord.GetReviews
            DisplayTestScoreView()

            ' The default cursor is restored only after the view has been built successfully; on
            ' failure the Catch branch runs instead.
            Cursor.Current = Cursors.Default

        Catch ex As Exception

            ' Errors from the data layer and the exception thrown by DisplayTestScoreView both end
            ' here, so the form never stays open with a half-built view.
            MessageBox.Show(ex.Message, AppHeaderName)
            Me.Close()

        Finally

        End Try

    End Sub


    Private Sub DisplayTestScoreView()
        ' Every exception in this method, including the one raised below, is passed on to the
        ' Load handler, which shows it and closes the form.
        Try
            Dim drCategory As SqlServerCe.SqlCeDataReader
            ' The categories belong to the base test of the recorded test, and the reader is read
            ' fully into Category objects. If the reader is Nothing, objCategoryList is not filled
            ' and the view fails at the Throw in the Else branch below.
            drCategory = IDAL.GetCategories(objDAL.GetBaseTest(objHistoryRecord.TestID))
            If Not drCategory Is Nothing Then
                objCategoryList = New ArrayList
                While drCategory.Read
                    objCategoryList.Add(New Category(drCategory("CatID"), drCategory("Description")))
                End While
                ' The reader is closed and disposed only if it is still open.
                If Not drCategory.IsClosed Then
                    drCategory.Close()
                    drCategory.Dispose()
                End If
            End If
            ' The old panel contents are cleared and the panel is moved back to the top, so a
            ' rebuild starts from an empty, unscrolled panel.
            If Not objPanel Is Nothing Then
                objPanel.Controls.Clear()
                objPanel.Top = 0
            End If
            If Not objScrollBar Is Nothing Then
                Me.Controls.Remove(objScrollBar)
            End If
            If Not objCategoryList Is Nothing Then
                ' Every control below reads TCurrentControlLocation before calling
                ' ComputeControlSize. The spacer calls ignore the size they return, so they are
                ' made only for their effect on where the next control is placed; keep that order
                ' when adding controls.
                Dim objProcessor As New TestScoreViewProcessor("T1", Me.ClientRectangle)
                If objPanel Is Nothing Then objPanel = New Panel
                objProcessor.TToolbarSize = tbarTestScore.Size
                Dim objCustomBox As New CustomBox
                With objCustomBox
                    .Text = "TEST: " & objDAL.GetTestDescription(objHistoryRecord.TestID)
                    .Font = New Font(objDAL.GetFaceFont(), objDAL.GetSizeFont(), FontStyle.Bold)
                    .Location = objProcessor.TCurrentControlLocation
                    .Size = objProcessor.ComputeControlSize(objCustomBox, "Overview")
                    .Refresh()
                End With
                objPanel.Controls.Add(objCustomBox)

                Dim objLblUser As New Label

                With objLblUser

                    .Text = "Name: " & objDAL.GetUserName(objHistoryRecord.UserID)
                    .Font = New Font(objDAL.GetFaceFont(), objDAL.GetSizeFont(), FontStyle.Regular)
                    .Location = objProcessor.TCurrentControlLocation
                    .Size = objProcessor.ComputeControlSize(.Text.Length, "Overview")
                    .Show()


                End With
                objPanel.Controls.Add(objLblUser)
                Dim objLblDate As New Label
                With objLblDate
                    .Text = "Date: " & objHistoryRecord.TestDate.ToShortDateString
                    .Font = New Font("Tahoma", 9, FontStyle.Regular)
                    .Location = objProcessor.TCurrentControlLocation
                    .Size = objProcessor.ComputeControlSize(.Text.Length, "Date") 'AutoSize true
                    .Show()

                End With
                objPanel.Controls.Add(objLblDate)
                objProcessor.ComputeControlSize(8, "Spacer")
                Dim objLblOverall As New Label
                With objLblOverall

                    .Text = "OVERALL: "
                    .Font = New Font("Tahoma", 9, FontStyle.Bold)
                    .Location = objProcessor.TCurrentControlLocation
                    .Size = objProcessor.ComputeControlSize(.Text.Length, "Overall")
                    .Show()

                End With
                objPanel.Controls.Add(objLblOverall)
                Dim ObjResult As New Label
                With ObjResult

                    ' PASSED or FAILED comes from the Completed flag, not from comparing the
                    ' percentage with a threshold.
                    .Text = CStr(IIf(objHistoryRecord.Completed, " PASSED", " FAILED"))
                    .Font = New Font("Tahoma", 9, FontStyle.Regular)
                    .Location = objProcessor.TCurrentControlLocation
                    .Size = objProcessor.ComputeControlSize(.Text.Length, "Score") 'AutoSize true
                    .Show()

                End With
                objPanel.Controls.Add(ObjResult)

                Dim OverallScoreTopLeft As Point = objProcessor.TCurrentControlLocation
                ' The overall graph is placed at the current layout position. A length of 0 is
                ' passed because its size comes from the "OverallScoreGraph" kind, not from text.
                Dim objOverallLineGraph As New ScoreLineGraph(OverallScoreTopLeft, objProcessor.ComputeControlSize(0, "OverallScoreGraph"), objHistoryRecord.Percentage, objHistoryRecord.Completed)
                objPanel.Controls.Add(objOverallLineGraph)
                Dim objLblTotalPerc As New Label
                With objLblTotalPerc

                    .Text = objHistoryRecord.Percentage.ToString & "%"
                    .Font = New Font("Tahoma", 8, FontStyle.Bold)
                    .Location = objProcessor.TCurrentControlLocation
                    .Size = objProcessor.ComputeControlSize(.Text.Length, "ScoreGraphPercentage") 'AutoSize true
                    .Show()

                End With
                objPanel.Controls.Add(objLblTotalPerc)
                objProcessor.ComputeControlSize(8, "Spacer")
                Dim objLblCategory As New Label
                With objLblCategory

                    .Text = "CATEGORIES:"
                    .Font = New Font("Tahoma", 10, FontStyle.Bold)
                    .Location = objProcessor.TCurrentControlLocation
                    .Size = objProcessor.ComputeControlSize(.Text.Length, "Overview")
                    .Show()

                End With
                objPanel.Controls.Add(objLblCategory)
                ' Numbers are counted only for categories that have a review, so they stay
                ' consecutive; with categories A, B and C and reviews for A and C only, A gets 1
                ' and C gets 2.
                Dim intAvailIndex As Integer = 1
                Dim objTmpCatIndexList As New ArrayList
                For Each objCatItem As Category In objCategoryList
                    Dim objReviewItem As ObjReview
                    Dim selectedCatPerc As Integer = -1
                    ' -1 marks a category with no review, and such a category is skipped. If
                    ' several reviews share a CatID, the last one in the list gives the
                    ' percentage.
                    For Each objReviewItem In objReviewsArray
                        If objReviewItem.CatID = objCatItem.CatID Then
                            selectedCatPerc = objReviewItem.Percentage
                        End If
                    Next
                    If selectedCatPerc > -1 Then
                        objTmpCatIndexList.Add(intAvailIndex.ToString & ". " & objCatItem.Description)
                        Dim objLblCatIndex As New Label
                        With objLblCatIndex

                            .Text = intAvailIndex.ToString & ". "
                            .Font = New Font("Tahoma", 9, FontStyle.Regular)
                            .ForeColor = Color.Black
                            .Location = objProcessor.TCurrentControlLocation
                            .Size = objProcessor.ComputeControlSize(.Text.Length, "CatIndex")
                            .Show()

                        End With
                        objPanel.Controls.Add(objLblCatIndex)
                        Dim CatScoreTopLeft As Point = objProcessor.TCurrentControlLocation
                        CatScoreTopLeft.Y += 3 'put some space between the index and the progressbar
                        Dim objCatLineGraph As ScoreLineGraph
                        ' A category fails only if its score is strictly below the pass
                        ' percentage; with a pass mark of 70, a score of 70 draws as passed and 69
                        ' as failed.
                        If selectedCatPerc < objDAL.GetPercentageToPass(objHistoryRecord.TestID) Then
                            objCatLineGraph = New ScoreLineGraph(CatScoreTopLeft, objProcessor.ComputeControlSize(0, "CategoryScoreGraph"), selectedCatPerc, False)
                        Else
                            objCatLineGraph = New ScoreLineGraph(CatScoreTopLeft, objProcessor.ComputeControlSize(0, "CategoryScoreGraph"), selectedCatPerc, True)
                        End If
                        objPanel.Controls.Add(objCatLineGraph)
                        Dim objLblCategoryScorePerc As New Label
                        With objLblCategoryScorePerc

                            .Text = selectedCatPerc.ToString & "%"
                            .Font = New Font("Tahoma", 8, FontStyle.Bold)
                            .Location = objProcessor.TCurrentControlLocation
                            .Size = objProcessor.ComputeControlSize(.Text.Length, "CatScoreGraphPercentage") 'AutoSize true
                            .Show()

                        End With
                        objPanel.Controls.Add(objLblCategoryScorePerc)
                        intAvailIndex += 1
                    End If
                Next
                objProcessor.ComputeControlSize(10, "Spacer")
                ' A legend follows the graphs, listing each "n. Description" entry in gray, using
                ' the same numbers as the index labels.
                For Each strCategory As String In objTmpCatIndexList
                    Dim objLbl As New Label
                    With objLbl

                        .Text = strCategory
                        .Font = New Font("Tahoma", 9, FontStyle.Regular)
                        .ForeColor = Color.DimGray
                        .Location = objProcessor.TCurrentControlLocation
                        .Size = objProcessor.ComputeControlSize(.Text.Length, "Overview")
                        .Show()

                    End With
                    objPanel.Controls.Add(objLbl)
                Next
                objTmpCatIndexList = Nothing
                ' The panel takes the total size the processor built up while placing the
                ' controls.
                objPanel.Size = objProcessor.TPanelSize
                Me.Controls.Add(objPanel)
                objPanel.Show()
                ' The scroll bar is added only when the processor says the content needs one. It
                ' is reused on later rebuilds instead of being created again.
                If objProcessor.ScrollBar Then
                    If objScrollBar Is Nothing Then
                        objScrollBar = New VScrollBar
                    End If
                    objScrollBar.Value = 0
                    objScrollBar.Height = Me.ClientSize.Height
                    objScrollBar.Left = objPanel.Size.Width
                    objScrollBar.Minimum = 0
                    ' Example: a panel 500 high in a client area 300 high gives a Maximum of 260.
                    ' With a LargeChange of 50, the highest value the user can reach is 260 - 50 +
                    ' 1 = 211.
                    objScrollBar.Maximum = objPanel.Height + 60 - Me.ClientSize.Height
                    objScrollBar.SmallChange = 10
                    objScrollBar.LargeChange = 50
                    ' The handler is removed before it is added, so a rebuild does not attach it
                    ' twice.
                    RemoveHandler objScrollBar.ValueChanged, AddressOf VScrollBar_ValueChanged
                    AddHandler objScrollBar.ValueChanged, AddressOf VScrollBar_ValueChanged
                    Me.Controls.Add(objScrollBar)
                End If
            Else
                Throw New Exception("The view cannot be processed!")
            End If
        Catch ex As Exception
            Throw
        Finally

        End Try
    End Sub

    Private Sub VScrollBar_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The panel moves up as the value grows, with a 5 pixel offset; a value of 100 puts the
        ' panel top at -95, and a value of 0 puts it at 5.
        objPanel.Top = 0 - objScrollBar.Value + 5
    End Sub

    Public Overloads Function ShowReview(ByVal caller As Stats)

        ' The call blocks until the form closes.
        Me.ShowDialog()

    End Function

    Private Sub CReview_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        ' This runs on every close, so callers always get Cancel as the dialog result.
        Me.DialogResult = DialogResult.Cancel

    End Sub
End Class
