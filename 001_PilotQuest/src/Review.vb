' Builds a review screen for one category of the loaded test and defines two small drawing
' controls. On load it collects the distinct CFR and SMK groups among that category's questions
' into two lists, and DisplayView then reads those lists to lay out group boxes and
' question-number links in a panel. A ReviewProcessor supplies each control's position and size,
' and reports when a vertical scroll bar is needed. Each link is blue or red depending on
' IsAnswerCorrect; clicking one stores its ID and raises ReviewQuestion. ScoreLineGraph paints a
' percentage bar and NAGraph paints an empty gray frame.
Imports Zalraro.Charts


#Region "Review Test Structure"
Public Class Review
    Inherits Form

    ''' <summary>
    ''' Raised by LabelQuestion_Clicked after _SelectedQuestID has been set, so handlers can read
    ''' SelectedQuestID to learn which question was chosen.
    ''' </summary>
    Public Event ReviewQuestion()

    ''' <summary>
    ''' One CFR group for the category; CFRCode is the key used both for removing duplicates and for
    ''' placing SMK groups under it.
    ''' </summary>
    Public Class CFR
        Public CFRCode As String
        Public CFRDescription As String
    End Class

    ''' <summary>
    ''' Keeps the CFRCode of the question it was first seen on; DisplayView draws the SMK box only
    ''' under the CFR with that code.
    ''' </summary>
    Public Class SMK
        Public SMKCode As String
        Public SMKDescription As String
        Public CFRCode As String
    End Class

#Region "Variables & Properties"
    Dim objPanel As Panel
    Dim objScrollBar As VScrollBar

    ''' <summary>
    ''' Compared as text with Question.CatID, but DisplayView also passes it through CInt, so it
    ''' must hold numeric text.
    ''' </summary>
    Dim _CatID As String  ' Selected Category ID
    Dim _SelectedQuestID As String


    ' List of all questions that belong to the current category
    Dim objQuestsList As Hashtable

    ''' <summary>
    ''' Both lists are filled in Review_Load in first-seen order, and DisplayView draws the groups
    ''' in that same order.
    ''' </summary>
    Dim CFRCodesList As New ArrayList
    Dim SMKCodesList As New ArrayList

#End Region

    ''' <summary>
    ''' Empty until a question link has been clicked.
    ''' </summary>
    Public ReadOnly Property SelectedQuestID() As String
        Get
            Return _SelectedQuestID
        End Get
    End Property
    ''' <summary>
    ''' Only stores the category ID; the group lists are built later, in the Load handler.
    ''' </summary>
    Public Sub New(ByVal CatID As String)

        MyBase.New()

        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()

        Me.Text = Common.AppHeaderName

        _CatID = CatID

    End Sub

    ''' <summary>
    ''' Removes duplicate groups by a linear search on each question. Example: questions with CFR
    ''' codes A, B, A give CFRCodesList [A, B]. Any exception is caught, and DisplayView still runs
    ''' on whatever was collected up to that point.
    ''' </summary>
    Private Sub Review_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim bolFind As Boolean

        Dim objCFR As CFR
        Dim objSMK As SMK
        Dim tempCFR As CFR
        Dim tempSMK As SMK
        Try
            objQuestsList = Common.objTest.QuestsList
            ' Exit Try skips the collection, and DisplayView then returns False because the
            ' question list is empty.
            If objQuestsList Is Nothing OrElse objQuestsList.Count = 0 Then Exit Try

            ' Create a list of Actual CFR's
            ' Create a list of Actual SMK's

            For Each tempQuest As Question In objQuestsList.Values
                If tempQuest.CatID = _CatID Then
                    ' Check for CFR groups
                    ' If not found, add it to the ArrayList
                    objCFR = New CFR
                    objCFR.CFRCode = tempQuest.CFRCode
                    objCFR.CFRDescription = tempQuest.CFRDescription
                    bolFind = False
                    For Each tempCFR In CFRCodesList
                        If tempCFR.CFRCode = objCFR.CFRCode Then
                            bolFind = True
                            Exit For
                        End If
                    Next
                    If bolFind = False Then
                        CFRCodesList.Add(objCFR)
                    End If

                    ' Check for SMK groups
                    ' If not found, add it to the ArrayList
                    objSMK = New SMK
                    objSMK.SMKCode = tempQuest.SMKCode
                    objSMK.SMKDescription = tempQuest.SMKDescription
                    objSMK.CFRCode = tempQuest.CFRCode
                    ' An SMK is identified by SMKCode alone. If code S1 appears first under CFR A
                    ' and later under CFR B, only the A entry is kept, so S1 and its links appear
                    ' only under A.
                    bolFind = False
                    For Each tempSMK In SMKCodesList
                        If tempSMK.SMKCode = objSMK.SMKCode Then
                            bolFind = True
                            Exit For
                        End If
                    Next
                    If bolFind = False Then
                        SMKCodesList.Add(objSMK)
                    End If
                End If
            Next
        Catch
            MsgBox("Review structure cannot be processed!")
            Cursor.Current = Cursors.Default
        End Try
        ' Runs after the Try block whether the collection succeeded, failed or was skipped.
        If DisplayView() = False Then MessageBox.Show("Review page be displayed!")
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Draws the category header, then for each CFR a box, and for each SMK of that CFR a box
    ''' followed by its question links. Old controls are cleared first so this can run again.
    ''' Returns False, drawing nothing, when no question has been loaded.
    ''' </summary>
    Private Function DisplayView() As Boolean
        Dim tempCFR As CFR
        Dim tempSMK As SMK
        ' Captured before any controls are added; later used for the scroll bar's height.
        Dim ClientArea As Rectangle = Me.ClientRectangle
        ' Starts at 0 and is used later as the scroll bar's Top.
        Dim intScrollPos As Integer = 0
        ' Reusing the panel means its old boxes and links must be cleared, and a scrolled Top
        ' reset, before drawing again.
        If Not objPanel Is Nothing Then
            objPanel.Controls.Clear()
            objPanel.Top = 0
        End If
        If Not objScrollBar Is Nothing Then
            Me.Controls.Remove(objScrollBar)
        End If
        If Not (objQuestsList Is Nothing OrElse objQuestsList.Count = 0) Then

            Dim objProcessor As ReviewProcessor = New ReviewProcessor("T1", Me.ClientRectangle, intScrollPos)

            If objPanel Is Nothing Then objPanel = New Panel
            Dim CatBox As New CustomBox
            With CatBox
                ' If no category matches, the header text stays empty. CInt throws on non-numeric
                ' _CatID, and nothing in this method catches it.
                For Each tempCat As Category In Common.objTest.CategoryList
                    If tempCat.CatID = CInt(_CatID) Then
                        .Text = tempCat.Description

                        objProcessor._Text = .Text
                    End If
                Next

                .Font = New Font(Common.objDAL.GetFaceFont, Common.objDAL.GetSizeFont + 1, FontStyle.Bold)
                ' Each control takes objProcessor's current location before ComputeControlSize is
                ' called for it; keep that order for every control.
                .Location = objProcessor.TCurrentControlLocation
                .Size = objProcessor.ComputeControlSize(CatBox, "Category")
                .Refresh()
            End With
            objPanel.Controls.Add(CatBox)

            ' Moves the layout position down by a spacer without adding a control; the returned
            ' size is not used.
            objProcessor.ComputeControlSize(8, "Spacer")

            For Each tempCFR In CFRCodesList
                Dim CFRBox As New CustomBox
                With CFRBox
                    .Text = tempCFR.CFRCode & " - " & tempCFR.CFRDescription
                    .Font = New Font(Common.objDAL.GetFaceFont, Common.objDAL.GetSizeFont, FontStyle.Regular)
                    .Location = objProcessor.TCurrentControlLocation
                    .Size = objProcessor.ComputeControlSize(CFRBox, "CFR")
                    .Refresh()
                End With
                objPanel.Controls.Add(CFRBox)
                ' Loops through every SMK for each CFR and then through every question for each
                ' matching SMK, so the work grows with the product of the three counts.
                For Each tempSMK In SMKCodesList
                    If tempSMK.CFRCode = tempCFR.CFRCode Then
                        Dim SMKBox As New CustomBox
                        With SMKBox
                            .Text = tempSMK.SMKCode & " -" & tempSMK.SMKDescription
                            .Font = New Font(Common.objDAL.GetFaceFont, Common.objDAL.GetSizeFont, FontStyle.Regular)
                            .Location = objProcessor.TCurrentControlLocation
                            .Size = objProcessor.ComputeControlSize(SMKBox, "SMK")
                            .Refresh()
                        End With
                        objPanel.Controls.Add(SMKBox)
                        For Each tempQuest As Question In objQuestsList.Values
                            ' A question of this category is shown only under the group whose CFR
                            ' code and SMK code both match its own.
                            If tempQuest.CatID = _CatID And tempQuest.CFRCode = tempCFR.CFRCode And tempQuest.SMKCode = tempSMK.SMKCode Then
                                Dim LabelQuestion As New CLinkLabel
                                With LabelQuestion
                                    ' The trimmed ID is what a click later copies into
                                    ' _SelectedQuestID.
                                    .ID = Trim(tempQuest.QuestID)
                                    .CText = Trim(tempQuest.QuestID) & ". "
                                    objProcessor._Text = .CText
                                    .CFont = New Font(Common.objDAL.GetFaceFont, Common.objDAL.GetSizeFont, FontStyle.Underline)
                                    ' QuestID is passed to an Integer parameter, so it is
                                    ' converted implicitly.
                                    If IsAnswerCorrect(tempQuest.QuestID) Then
                                        .CForeColor = Color.Blue
                                    Else
                                        .CForeColor = Color.Red
                                    End If
                                    .Location = objProcessor.TCurrentControlLocation
                                    ' The link is sized from its character count, not from a
                                    ' measured pixel width.
                                    .CSize = objProcessor.ComputeControlSize(.CText.Length(), "CLink")
                                    .Show()
                                End With
                                ' Removing the handler before adding it ensures the click handler
                                ' is attached only once.
                                RemoveHandler LabelQuestion.Click, AddressOf LabelQuestion_Clicked
                                AddHandler LabelQuestion.Click, AddressOf LabelQuestion_Clicked
                                objPanel.Controls.Add(LabelQuestion)
                            End If
                        Next
                        ' Closes the row of links for this SMK before the next group starts.
                        objProcessor.LineFeed("SMK")
                    End If
                Next
                objProcessor.LineFeed("CFR")
            Next
            ' The panel size comes from the processor after all controls have been laid out.
            objPanel.Size = objProcessor.TPanelSize
            Me.Controls.Add(objPanel)
            objPanel.Show()

            If objProcessor.ScrollBar = True Then
                If objScrollBar Is Nothing Then objScrollBar = New VScrollBar
                objScrollBar.Value = 0
                objScrollBar.Height = ClientArea.Height
                objScrollBar.Top = intScrollPos
                objScrollBar.Left = objPanel.Size.Width

                objScrollBar.Minimum = 0
                ' Example: a panel 500 high in a 300-high client area gives Maximum 500 + 60 - 300
                ' = 260.
                objScrollBar.Maximum = (objPanel.Height + 60) - Me.ClientSize.Height
                objScrollBar.SmallChange = 10
                objScrollBar.LargeChange = 50
                ' The scroll bar object is reused across calls, so removing the handler first
                ' stops a second DisplayView from attaching it twice.
                RemoveHandler objScrollBar.ValueChanged, AddressOf VScrollBar_ValueChanged
                AddHandler objScrollBar.ValueChanged, AddressOf VScrollBar_ValueChanged

                Me.Controls.Add(objScrollBar)
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Correct only when the counts match, at least one answer is correct, and every selected ID is
    ''' in the correct list. Example: correct {2,4} with selected {4,2} is True; selected {2} fails
    ''' the count check; selected {2,3} fails the membership check.
    ''' </summary>
    Public Function IsAnswerCorrect(ByVal QuestID As Integer) As Boolean
        Dim tempQStatus As QStatus
        For Each tempQStatus In Common.objTest.QuestStatusList
            If tempQStatus.QuestID = QuestID Then
                Exit For
            End If
        Next
        If tempQStatus.SelectedAnswerIDsList.Count = tempQStatus.CorrectAnswerIDsList.Count Then
            Dim bolAnswer As Boolean
            Dim intAnswer As Integer
            bolAnswer = True
            If tempQStatus.CorrectAnswerIDsList.Count > 0 Then
                For Each intAnswer In tempQStatus.SelectedAnswerIDsList.Values
                    If Not tempQStatus.CorrectAnswerIDsList.Contains(intAnswer) Then
                        bolAnswer = False
                    End If
                Next
            Else
                bolAnswer = False
            End If
            Return bolAnswer
        Else
            Return False
        End If
    End Function

    Private Sub LabelQuestion_Clicked(ByVal sender As Object, ByVal e As EventArgs)

        ' The wait cursor is set here and is not reset in this method.
        Cursor.Current = Cursors.WaitCursor
        Dim ObjLabel As CLinkLabel

        ' Sender is the clicked CLinkLabel, assigned with an implicit cast.
        ObjLabel = sender
        _SelectedQuestID = ObjLabel.ID

        RaiseEvent ReviewQuestion()

    End Sub

    Private Sub VScrollBar_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Example: a value of 0 puts the panel Top at 5, and a value of 260 puts it at -255.
        objPanel.Top = -objScrollBar.Value + 5
    End Sub

    ''' <summary>
    ''' Every close returns Cancel, including one that follows a question click.
    ''' </summary>
    Private Sub Review_Closing(ByVal sender As Object, ByVal e As ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
#End Region
#Region "Score Line Graph"
''' <summary>
''' A bar whose filled part shows a percentage: dark blue when bolGrade is True, dark red otherwise,
''' drawn over a dark gray background.
''' </summary>
Public Class ScoreLineGraph
    Inherits Control
    Dim _oLocation As Point
    Dim _oSize As Size
    Dim _intPercentage As Integer
    Dim _intPercentageMin As Integer
    Dim _bolGrade As Boolean

    ''' <summary>
    ''' Location, width and height come straight from the arguments.
    ''' </summary>
    Public Sub New(ByVal oLocation As Point, ByVal oSize As Size, ByVal intPercentage As Integer, ByVal bolGrade As Boolean)
        MyBase.New()

        _oLocation = oLocation
        _oSize = Size
        _intPercentage = intPercentage
        _bolGrade = bolGrade

        Location = oLocation
        Height = oSize.Height
        Width = oSize.Width
    End Sub
    ''' <summary>
    ''' The percentage is divided as a Double, and Int then truncates the width. Example: a width of
    ''' 199 at 50 gives 99.5, which becomes 99 pixels.
    ''' </summary>
    Private Sub ScoreLineGraph_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles MyBase.Paint
        Dim FillBrushRest As New SolidBrush(Color.DarkGray)
        Dim FillBrushPercentage As SolidBrush
        If _bolGrade Then
            FillBrushPercentage = New SolidBrush(Color.DarkBlue)
        Else
            FillBrushPercentage = New SolidBrush(Color.DarkRed)
        End If
        Dim intWidthPercentage As Integer

        'Hintergrund Balken
        e.Graphics.FillRectangle(FillBrushRest, Me.ClientRectangle)

        'Percentage-Balken berechnen und zeichnen
        intWidthPercentage = Int(ClientRectangle.Size.Width * (_intPercentage / 100))
        ' The filled part is always 8 pixels tall, whatever the control's height.
        Dim rectPercentage As New Rectangle(ClientRectangle.X, ClientRectangle.Y, intWidthPercentage, 8)
        e.Graphics.FillRectangle(FillBrushPercentage, rectPercentage)

    End Sub
    Private Sub DrawRectangleInt(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim f As Rectangle = ClientRectangle
        Dim FillBrushRest As New SolidBrush(Color.DarkGray)
        Dim FillBrushPercentage As New SolidBrush(Color.PowderBlue)

        Dim rectInnerDark As New Rectangle(f.X + 20, f.Y + 120, f.Width - 30, f.Y + 10)
        Dim rectInnerWhite As New Rectangle(f.X + 20, f.Y + 120, f.Width - 80, f.Y + 10)
        e.Graphics.FillRectangle(FillBrushRest, rectInnerDark)
        e.Graphics.FillRectangle(FillBrushPercentage, rectInnerWhite)
    End Sub

End Class
#End Region
#Region "NA - Not Answer"
''' <summary>
''' A control that paints only a dim gray outline around its client area.
''' </summary>
Public Class NAGraph
    Inherits Control
    Dim _oLocation As Point
    Dim _oSize As Size
    Public Sub New(ByVal oLocation As Point, ByVal oSize As Size)
        MyBase.New()

        _oLocation = oLocation
        _oSize = Size

        Location = oLocation
        Height = oSize.Height
        Width = oSize.Width
    End Sub
    Private Sub NAGraph_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles MyBase.Paint
        Dim BorderPen As New Pen(Color.DimGray)
        e.Graphics.DrawRectangle(BorderPen, Me.ClientRectangle)
    End Sub
End Class
#End Region
