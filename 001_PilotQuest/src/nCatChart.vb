' Shows a bar chart of average scores for each category across a set of test history records, with
' one bar per category of the base test. The constructor stores the tests and runs LoadData.
' LoadData reads the category list, adds each review's percentage to the category at the same
' position, averages the totals, and builds the bar entities, coloured by the pass mark. When the
' form loads, DisplayTestScoreView lays out the test title, the graph and a numbered category
' legend on a panel, and adds a scroll bar when the layout needs one. Pressing a bar shows its
' category and score in a label until the bar is released.
Imports System.Data.SqlServerCe
Imports Asitcon.Presentation.FastDrawing
Imports Asitcon.Presentation.Layout
Imports Asitcon.Presentation.Layout.TextBox
Imports Asitcon.Presentation.Layout.Label
Imports Asitcon.Presentation.Layout.Button
Imports Asitcon.Charts
Public Class nCatChart

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Data is loaded here, so it is ready before the form's Load event builds the view from it.
    ''' </summary>
    Public Sub New(ByVal TID As String, ByVal objTArray As ArrayList)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Text = AppHeaderName
        TestID = TID
        ' Infolabel sits directly on the form, outside the scrolling panel, and stays hidden until
        ' a bar is pressed.
        Infolabel = New Label
        Infolabel.Size = New Size(205, 20)
        Infolabel.Font = New Font("Verdana", 8, FontStyle.Regular)
        Infolabel.TextAlign = ContentAlignment.TopRight
        Infolabel.Location = New Point(30, 40)
        Me.ForeColor = Color.Yellow
        Infolabel.Visible = False
        Me.Controls.Add(Infolabel)
        objTestsArray = objTArray
        LoadData()
    End Sub

#End Region
    Private objHistoryRecord As ObjHistory
    Private objReviewsArray As ArrayList
    Private RID As Integer

    Private objTestsArray As ArrayList
    Private objCatSum As ArrayList
    Private objCatCount As ArrayList
    Private objCategoryList As ArrayList
    Private FullSet As ArrayList
    Private ColorsArray As ArrayList
    Private PercentageToPass As Integer
    Private TestID As String
    Private Infolabel As Label
    Private WithEvents objGraph As BarGraph
    Private _SelectedCatID As String
    Private objPanel As Panel
    Private objScrollBar As VScrollBar

    Private Sub LoadData()

        objHistoryRecord = New ObjHistory
        objReviewsArray = New ArrayList
        objCatSum = New ArrayList
        objCatCount = New ArrayList
        ' Categories come from the base test of TestID, and their order sets the index that each
        ' review is matched to below.
        Dim dtrReader As SqlCeDataReader = IDAL.GetCategories(objDAL.GetBaseTest(TestID))
        If IsNothing(dtrReader) = False Then
            objCategoryList = New ArrayList
            While dtrReader.Read
                objCategoryList.Add(New Category(CInt(dtrReader.Item("CatID")), CStr(dtrReader.Item("Description"))))
                ' The sum and count lists run parallel to objCategoryList, with one zero entry per
                ' category.
                objCatSum.Add(0)
                objCatCount.Add(0)
            End While
            If dtrReader.IsClosed = False Then
                dtrReader.Close()
                dtrReader.Dispose()
            End If
        End If

        Dim objReview As ObjReview
        Dim objHistoryRecord2 As ObjHistory


        ' The field objHistoryRecord is used as the loop variable here, and DisplayTestScoreView
        ' later reads its TestID for the title.
        For Each objHistoryRecord In objTestsArray
            objReviewsArray = objHistoryRecord.GetReviews
            Dim i As Integer = 0
            objReview = New ObjReview
            ' Reviews are matched to categories by position only: the i-th review of each test
            ' adds to the i-th category.
            For Each objReview In objReviewsArray
                ' A negative percentage (category not in that test) is left out of the sum and
                ' of the count the average below divides by.
                If objReview.Percentage > -1 Then
                    objCatSum(i) += objReview.Percentage
                    objCatCount(i) += 1
                End If
                i += 1
            Next
        Next

        Dim CatSum As Integer
        Dim ColorIndex As Integer
        Dim ncount As Integer = 0
        Dim catavg As Integer

        Dim CatAverage As New ArrayList
        For Each CatSum In objCatSum
            ' The division gives a fraction that CInt rounds to the nearest whole number, e.g. 250
            ' over 3 tests gives 83. A category no test had averages to 0.
            CatAverage.Add(CInt(CatSum / Math.Max(CInt(objCatCount(ncount)), 1)))
            ncount += 1
        Next

        ColorsArray = New ArrayList
        FullSet = New ArrayList
        ' The pass mark is taken from the first test only. With no tests it stays 0, so every bar
        ' is drawn blue.
        If objTestsArray.Count > 0 Then
            objHistoryRecord2 = objTestsArray(0)
            PercentageToPass = objDAL.GetPercentageToPass(objHistoryRecord2.TestID)

        End If

        ' Index 0 (DarkRed) marks an average below the pass mark, and index 1 (Blue) marks one at
        ' or above it.
        ColorsArray.Add(Color.DarkRed)
        ColorsArray.Add(Color.Blue)
        FullSet.Clear()

        Dim M As Integer = 0
        ' M counts from 1, so a bar's ID is its category's position plus one, and
        ' Bar_MouseDownEvent relies on this. Example: with a pass mark of 75, a third category
        ' averaging 70 becomes entity 3, labelled "3", drawn DarkRed with the caption "70".
        For Each catavg In CatAverage
            M += 1

            If catavg >= PercentageToPass Then
                ColorIndex = 1
            Else
                ColorIndex = 0
            End If

            FullSet.Add(New GraphEntity(M, M.ToString(), catavg, ColorsArray(ColorIndex), CStr(catavg)))

        Next


    End Sub
    Private Sub InitializeGraph()
        ' Rebuilding the view replaces the graph, so the old graph is disposed first.
        If Not objGraph Is Nothing Then Call objGraph.Dispose()

        objGraph = New BarGraph
        objGraph.Location = New Point(0, 0)

        objGraph.Size = New Size(230, 235)

        objGraph.BackGround1 = Color.White
        objGraph.BackGround2 = Color.White
        objGraph.Title = ""
        objGraph.XLabel = "Categories"
        objGraph.YLabel = "Scores"
        objGraph.BottomHeight = 35
        objGraph.TopHeight = 20

        objGraph.YLabelFontColor = Color.DarkBlue
        objGraph.XLabelFontColor = Color.DarkBlue
        ' The graph draws the entities that LoadData built.
        objGraph.XValues = FullSet


    End Sub

    Public ReadOnly Property SelectedCatID() As String
        Get
            Return _SelectedCatID
        End Get

    End Property

    ''' <summary>
    ''' Any failure while building the view is shown to the user, and then the form closes.
    ''' </summary>
    Private Sub nCatChart_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            DisplayTestScoreView()
        Catch ex As Exception
            MessageBox.Show(ex.Message, AppHeaderName)
            Me.Close()
        Finally

        End Try
    End Sub

    Private Sub DisplayTestScoreView()

        Try

            ' Clearing first lets the view be rebuilt on the same panel and scroll bar without
            ' piling up controls.
            If Not objPanel Is Nothing Then
                objPanel.Controls.Clear()
                objPanel.Top = 0
            End If
            If Not objScrollBar Is Nothing Then
                Me.Controls.Remove(objScrollBar)
            End If

            ' objCategoryList stays Nothing when no category reader was returned, and the view
            ' then fails with the exception below.
            If Not objCategoryList Is Nothing Then
                ' The processor tracks the running layout: each control is placed at
                ' TCurrentControlLocation and then sized through ComputeControlSize or
                ' SetViewProcessor.
                Dim objViewProcessor As TestScoreViewProcessor = New TestScoreViewProcessor("T1", Me.ClientRectangle)
                objViewProcessor.TToolbarSize = New Size(0, 0)
                If objPanel Is Nothing Then objPanel = New Panel

                'Category List
                Dim objSelectMessage As New CustomBox
                With objSelectMessage
                    .Text = objDAL.GetTestDescription(objHistoryRecord.TestID)
                    .Font = New Font(objDAL.GetFaceFont, 10, FontStyle.Bold)
                    .ForeColor = Color.DarkBlue
                    .TextAlign = HorizontalAlignment.Center

                    .Location = objViewProcessor.TCurrentControlLocation
                    .Size = objViewProcessor.ComputeControlSize(objSelectMessage, "Overview")
                    .Refresh()

                End With
                objPanel.Controls.Add(objSelectMessage)

                ' The returned size is discarded; the call only adds a spacer to the processor's
                ' layout before the chart.
                objViewProcessor.ComputeControlSize(5, "Spacer")

                InitializeGraph()
                objGraph.Location = objViewProcessor.TCurrentControlLocation


                objViewProcessor.SetViewProcessor(objGraph, "Chart")
                objPanel.Controls.Add(objGraph)
                objGraph.SendToBack()

                ' Numbering starts at 1 in category order, the same as the bar IDs, so the legend
                ' entry "3. ..." describes bar 3.
                Dim index As Integer = 1
                Dim objFields As New ArrayList
                For Each category As Category In objCategoryList
                    objFields.Add(index.ToString & ". " & category.Description)
                    index += 1
                Next

                objViewProcessor.ComputeControlSize(2, "Spacer")


                For Each strCategory As String In objFields
                    Dim objFieldNo As New Label
                    With objFieldNo
                        .Text = strCategory
                        .Font = New Font("Tahoma", 9, FontStyle.Regular)
                        .ForeColor = Color.DimGray
                        .Location = objViewProcessor.TCurrentControlLocation
                        ' Each legend label's size is computed from the length of its text.
                        .Size = objViewProcessor.ComputeControlSize(.Text.Length, "Overview")
                        .Show()
                    End With
                    objPanel.Controls.Add(objFieldNo)
                Next
                objFields = Nothing
                objPanel.Size = objViewProcessor.TPanelSize
                Me.Controls.Add(objPanel)
                objPanel.Show()
                ' The scroll bar sits just to the right of the panel and spans the form's full
                ' client height.
                If objViewProcessor.ScrollBar = True Then

                    If objScrollBar Is Nothing Then objScrollBar = New VScrollBar
                    objScrollBar.Value = 0
                    objScrollBar.Height = Me.ClientSize.Height
                    objScrollBar.Left = objPanel.Size.Width
                    objScrollBar.Minimum = 0
                    ' Example: a panel 400 high in a client area 260 high gives a maximum of 400 +
                    ' 60 - 260 = 200.
                    objScrollBar.Maximum = objPanel.Height + 60 - Me.ClientSize.Height
                    objScrollBar.SmallChange = 10
                    objScrollBar.LargeChange = 50
                    ' Removing the handler before adding it keeps a reused scroll bar from gaining
                    ' a second handler when the view is rebuilt.
                    RemoveHandler objScrollBar.ValueChanged, AddressOf VScrollBar_ValueChanged
                    AddHandler objScrollBar.ValueChanged, AddressOf VScrollBar_ValueChanged
                    Me.Controls.Add(objScrollBar)

                End If
            Else
                Throw New Exception("The view cannot be processed!")
            End If
        Catch ex As Exception
            ' The exception is passed on to nCatChart_Load, which reports it and closes the form.
            Throw
        Finally

        End Try

    End Sub

    Private Sub VScrollBar_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Scrolling moves the panel up by the scroll value, offset by 5. For example, a value of
        ' 50 puts the panel's top at -45.
        objPanel.Top = (0 - objScrollBar.Value) + 5
    End Sub

    Public Sub Bar_ClickEvent(ByVal data As Asitcon.Charts.GraphEntity) Handles objGraph.ClickEvent


    End Sub

    Public Sub Bar_MouseDownEvent(ByVal data As Asitcon.Charts.GraphEntity) Handles objGraph.MouseDownEvent
        ' data.ID is the 1-based bar number set in LoadData, so subtracting 1 gives the category's
        ' index in objCategoryList.
        Infolabel.Text = CType(objCategoryList(data.ID - 1), Category).Description & " - " & (data.Value.ToString & "%")
        Infolabel.Visible = True
        Infolabel.BringToFront()
        ' The scroll bar is raised again so the label does not cover it.
        If Not objScrollBar Is Nothing Then
            objScrollBar.BringToFront()
        End If
    End Sub

    Public Sub Bar_MouseUpEvent(ByVal data As Asitcon.Charts.GraphEntity) Handles objGraph.MouseUpEvent
        ' The label is shown only while the bar is held down.
        Infolabel.Visible = False
    End Sub

End Class
