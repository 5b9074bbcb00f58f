''' <summary>
''' Shows one test's score history as a paged bar chart in a form, with a title box above and
''' previous/next buttons. LoadData turns each history record into a numbered bar, colored by
''' whether it met the pass percentage. GetNextSet and GetPreviousSet copy a window of those bars
''' into CurrentSet and add bars that average the scores outside the window. Each page change
''' rebuilds the BarGraph bound to CurrentSet. Holding a score bar shows its date and value, and
''' clicking it opens a review dialog; average bars only show their text and value.
''' </summary>
Public Class nTestChart

#Region " Member Objects "

    Private TestID As String

    Private objTestsArray As ArrayList
    ''' <summary>
    ''' Index 0 is the failing color (DarkRed) and index 1 the passing color (Blue), chosen in
    ''' LoadData by comparing against PercentageToPass.
    ''' </summary>
    Private ColorsArray As ArrayList

    Private CurrentPage As Integer
    Private Pages As Integer

    ''' <summary>
    ''' Position in FullSet of the first bar the next call to GetNextSet will show; it equals
    ''' FullSet.Count once the last page is on screen.
    ''' </summary>
    Private CurrentIndex As Integer
    ''' <summary>
    ''' Position in FullSet where the page now shown began; GetPreviousSet steps back from it.
    ''' </summary>
    Private lastCurrentIndex As Integer

    Private objScrollBar As VScrollBar


#End Region

#Region "Data Objects"

    Private FullSet As New ArrayList
    Private CurrentSet As New ArrayList
    ''' <summary>
    ''' Stays 0 when the history list is empty, because LoadData only reads it from the first
    ''' record.
    ''' </summary>
    Private PercentageToPass As Integer

#End Region

    Public Sub New(ByVal TestID As String, ByVal objTestsArray As ArrayList)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InitializeComponentPanel()
        Me.Text = AppHeaderName
        Me.TestID = TestID
        Infolabel = New Label
        With Infolabel
            .Size = New Size(160, 16)
            .Font = New Font("Verdana", 8, FontStyle.Regular)
            .Location = New Point(60, 40)
        End With

        Me.ForeColor = System.Drawing.Color.Yellow
        Infolabel.Visible = False
        Me.Controls.Add(Infolabel)
        Me.objTestsArray = objTestsArray
        ' Paging is shown only for more than ten records; GetNextSet hides both buttons again when
        ' ten or fewer bars fit on one page.
        If objTestsArray.Count > 10 Then
            btnNext.Visible = True
            btnPrevious.Visible = True
        End If


        Dim objProc As New ViewProcessor("T1", Me.ClientRectangle, 0)

        objLabelTestScore = New CustomBox
        With objLabelTestScore
            .Text = objDAL.GetTestDescription(Me.TestID)
            .Font = New Font(objDAL.GetFaceFont(), 10, FontStyle.Bold)
            .ForeColor = Color.DarkBlue
            .TextAlign = ContentAlignment.TopCenter
            .Location = New Point(0, 2)
            .Size = objProc.ComputeControlSize(objLabelTestScore, "Overview")
            .Refresh()
        End With
        Me.Controls.Add(objLabelTestScore)

        ' LoadData must run before InitializeGraph, because the graph is bound to CurrentSet,
        ' which LoadData fills through GetNextSet.
        Me.LoadData()
        InitializeGraph()

    End Sub


    Private Sub InitializeGraph()

        If Not objGraph Is Nothing Then objGraph.Dispose()

        objGraph = New Asitcon.Charts.BarGraph
        objGraph.Location = New System.Drawing.Point(0, 2 + objLabelTestScore.Height)

        objGraph.Size = New System.Drawing.Size(240, 275)
        objGraph.BackGround1 = Color.White
        objGraph.BackGround2 = Color.White
        objGraph.Title = ""
        objGraph.XLabel = "Tests"
        objGraph.YLabel = "Scores"

        objGraph.BottomHeight = 65
        objGraph.TopHeight = 30
        objGraph.YLabelFontColor = Color.DarkBlue
        objGraph.XLabelFontColor = Color.DarkBlue
        objGraph.XValues = Me.CurrentSet

        Me.Controls.Add(objGraph)
        ' The graph is sent back and the buttons and title raised so they stay drawn over the
        ' chart area they overlap.
        objGraph.SendToBack()

        btnNext.BringToFront()
        btnPrevious.BringToFront()
        objLabelTestScore.BringToFront()

    End Sub

    Private Sub InitializeComponentPanel()

        btnNext = New CustomButton(" >> ", CustomButton.bg33x19, Color.Black)
        btnPrevious = New CustomButton(" << ", CustomButton.bg33x19, Color.Black)

        btnNext.Enabled = False
        btnNext.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        btnNext.Location = New System.Drawing.Point(205, 270)
        btnNext.Size = New System.Drawing.Size(33, 19)
        btnNext.Visible = True

        btnPrevious.Enabled = False
        btnPrevious.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        btnPrevious.Location = New System.Drawing.Point(171, 270)
        btnPrevious.Size = New System.Drawing.Size(33, 19)
        btnPrevious.Visible = False

        Me.Controls.Add(btnPrevious)
        Me.Controls.Add(btnNext)

    End Sub

    Private Sub LoadData()

        Me.ColorsArray = New ArrayList
        Me.FullSet = New ArrayList
        Me.CurrentSet = New ArrayList

        If Me.objTestsArray.Count > 0 Then
            Dim obj As ObjHistory = CType(Me.objTestsArray(0), ObjHistory)
            ' The pass mark comes from the first record's test and is applied to every record.
            Me.PercentageToPass = objDAL.GetPercentageToPass(obj.TestID)
        End If


        Dim Colr As Integer
        Me.ColorsArray.Add(Color.DarkRed)
        Me.ColorsArray.Add(Color.Blue)

        Dim obj1 As ObjHistory

        Me.FullSet.Clear()
        Dim Index As Integer = 0
        For Each obj1 In Me.objTestsArray
            Index += 1
            If obj1.Percentage >= PercentageToPass Then
                Colr = 1
            Else : Colr = 0
            End If


            ' ID is the 1-based position and the bar label counts down, so with 25 records the
            ' first bar is labelled 25 and the last 1. RID goes in Link so a click can open that
            ' record's review.
            Me.FullSet.Add(New Asitcon.Charts.GraphEntity(Index, (Me.objTestsArray.Count - Index + 1).ToString, obj1.Percentage, CType(Me.ColorsArray(Colr), System.Drawing.Color), obj1.RID.ToString))


        Next

        CurrentIndex = 0

        Me.GetNextSet()
    End Sub


    ''' <summary>
    ''' With 25 bars, page one holds bars 0-8 plus an average of the 16 others. Page two holds an
    ''' average of the first 9, bars 9-16 and an average of the last 8. Page three holds an average
    ''' of the first 17 plus bars 17-24.
    ''' </summary>
    Private Sub GetNextSet()

        Dim Index As Integer


        If Me.CurrentIndex = 0 Then
            If Me.FullSet.Count <= 10 Then
                btnNext.Visible = False
                btnPrevious.Visible = False
                Me.CurrentSet.Clear()
                For Index = Me.CurrentIndex To Me.FullSet.Count - 1
                    Me.CurrentSet.Add(Me.FullSet.Item(Index))
                Next
                lastCurrentIndex = Me.CurrentIndex
                Me.CurrentIndex = Me.FullSet.Count

                btnNext.Enabled = False
            Else
                Me.CurrentSet.Clear()
                For Index = Me.CurrentIndex To 8
                    Me.CurrentSet.Add(Me.FullSet.Item(Index))
                Next
                lastCurrentIndex = Me.CurrentIndex
                Me.CurrentIndex = 9

                ' Ten or more remain past the first nine here, so the divisor in nextAvgItem is
                ' never zero.
                Me.CurrentSet.Add(nextAvgItem(9))
                btnNext.Enabled = True
            End If
        Else
            If Not (Me.CurrentIndex = Me.FullSet.Count) Then
                ' Nine or fewer left fit beside the leading average bar, so this becomes the last
                ' page.
                If Me.FullSet.Count - Me.CurrentIndex <= 9 Then
                    Me.CurrentSet.Clear()
                    'Adding the average item for points prior to the current point
                    Me.CurrentSet.Add(prevAvgItem(Me.CurrentIndex))
                    For Index = Me.CurrentIndex To Me.FullSet.Count - 1
                        Me.CurrentSet.Add(Me.FullSet.Item(Index))
                    Next
                    lastCurrentIndex = Me.CurrentIndex
                    Me.CurrentIndex = Me.FullSet.Count
                    btnPrevious.Enabled = True
                    btnNext.Enabled = False
                Else
                    Me.CurrentSet.Clear()
                    Me.CurrentSet.Add(prevAvgItem(Me.CurrentIndex))
                    For Index = Me.CurrentIndex To Me.CurrentIndex + 7
                        Me.CurrentSet.Add(Me.FullSet.Item(Index))
                    Next
                    lastCurrentIndex = Me.CurrentIndex
                    Me.CurrentIndex += 8
                    Me.CurrentSet.Add(nextAvgItem(Me.CurrentIndex))


                    btnPrevious.Enabled = True
                    btnNext.Enabled = True
                End If
            Else
                btnNext.Enabled = False
            End If

        End If

    End Sub

    Private Sub GetPreviousSet()

        ' Steps back eight, the width of a middle page. From the last page of 25 bars (start 17)
        ' it rebuilds the page starting at 9. From start 9 or less it returns to the first page.
        If lastCurrentIndex - 9 <= 0 Then
            CurrentIndex = 0
            GetNextSet()
            btnPrevious.Enabled = False
        Else
            CurrentIndex = lastCurrentIndex - 8
            GetNextSet()
        End If

    End Sub

    ''' <summary>
    ''' Averages the scores of bars whose 1-based ID is above startIndex, the ones after the window.
    ''' The label starts with the countdown number of the first bar summarized.
    ''' </summary>
    Private Function nextAvgItem(ByVal startIndex As Integer) As Asitcon.Charts.GraphEntity

        Dim total As Integer = 0

        Dim returnEntity As New Asitcon.Charts.GraphEntity
        Dim obj As New Asitcon.Charts.GraphEntity
        For Each obj In Me.FullSet
            If obj.ID > startIndex Then
                total = total + obj.Value
            End If
        Next

        returnEntity.Text = (Me.objTestsArray.Count - startIndex).ToString + "->"
        returnEntity.ID = 10
        ' The / gives a Double and CType rounds it to the nearest integer, with halves going to
        ' the even value.
        returnEntity.Value = CType(total / (Me.FullSet.Count - startIndex), Integer)
        returnEntity.Link = "X"
        If returnEntity.Value >= PercentageToPass Then
            returnEntity.Color = Color.Blue
        Else
            returnEntity.Color = Color.DarkRed
        End If
        Return returnEntity

    End Function

    ''' <summary>
    ''' Averages the scores of bars whose 1-based ID is at most startIndex, the ones before the
    ''' window. The label ends with the countdown number of the last bar summarized. startIndex is
    ''' at least 9 whenever it is called.
    ''' </summary>
    Private Function prevAvgItem(ByVal startIndex As Integer) As Asitcon.Charts.GraphEntity

        Dim total As Integer = 0

        Dim returnEntity As New Asitcon.Charts.GraphEntity
        Dim obj As Asitcon.Charts.GraphEntity
        For Each obj In Me.FullSet
            If obj.ID <= startIndex Then
                total = total + obj.Value
            End If
        Next

        returnEntity.Text = "<-" + (Me.objTestsArray.Count - startIndex + 1).ToString
        returnEntity.ID = 1
        returnEntity.Value = CType(total / startIndex, Integer)

        returnEntity.Link = "X"
        If returnEntity.Value >= PercentageToPass Then
            returnEntity.Color = Color.Blue
        Else
            returnEntity.Color = Color.DarkRed
        End If
        Return returnEntity

    End Function

    Private Infolabel As Label

    Public Sub Bar_ClickEvent(ByVal data As Asitcon.Charts.GraphEntity) Handles objGraph.ClickEvent
        ' A Link of "X" marks a computed average bar, which has no record to review.
        If data.Link <> "X" Then
            Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Windows.Forms.Cursor.Show()
            Dim objReview As New CReview(CType(data.Link, Integer))
            objReview.ShowDialog()
            objReview.Dispose()
        End If
    End Sub

    Public Sub Bar_MouseDownEvent(ByVal data As Asitcon.Charts.GraphEntity) Handles objGraph.MouseDownEvent
        If data.Link <> "X" Then

            ' ID is 1-based, so ID - 1 is the record's position in objTestsArray.
            Infolabel.Text = CType(Me.objTestsArray(data.ID - 1), ObjHistory).TestDate.ToString + " - " + data.Value.ToString + " %"
            Infolabel.Visible = True
            Infolabel.BringToFront()
        Else

            Infolabel.Text = data.Text + " Average - " + data.Value.ToString + " %"
            Infolabel.Visible = True
            Infolabel.BringToFront()
        End If
    End Sub

    Public Sub Bar_MouseUpEvent(ByVal data As Asitcon.Charts.GraphEntity) Handles objGraph.MouseUpEvent
        Infolabel.Visible = False
    End Sub

    Private Sub btnPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrevious.Click
        GetPreviousSet()
        ' A new graph is built so it is bound to the refilled CurrentSet.
        Me.objGraph.Dispose()
        Me.InitializeGraph()
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click

        GetNextSet()

        Me.objGraph.Dispose()
        Me.InitializeGraph()

    End Sub

    ''' <summary>
    ''' Holds the test description as the title; its height sets where the graph begins.
    ''' </summary>
    Private objLabelTestScore As CustomBox

    Private Sub nTestChart_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
