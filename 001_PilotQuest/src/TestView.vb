' Shows one test question at a time on a form: the question text, optional category, images and
' answer controls are laid out in a scrolling panel, and the user's choices are written straight
' into the matching entry of the shared objTest.QuestStatusList. DisplayView rebuilds the whole
' panel each time it runs: on load, after most toolbar actions, after a jump menu choice and after
' a font change. Toolbar handlers first move objTest.Counter, then let DisplayView fetch the
' question for that counter. A one-second timer counts objTest.ElapseTime down and raises
' TimeExpired at zero, while EndOfQuestions, EndTest, AnalyzeQuestionsGrid and AVCalc hand larger
' actions to the owner. In review mode the question comes from the Question property instead of
' objTest, the toolbar is hidden or disabled, and answers are coloured to show right and wrong
' choices.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Collections
Imports PilotQuest.Structures
Imports PilotQuest.ObjectCollections



''' <summary>
''' The owning form subscribes to the public events declared further down and reacts to the end of
''' the test, time running out, jumps and the calculator.
''' </summary>
Public Class TestView

    ''' <summary>
    ''' Created only by the constructor, and only when the test is live and the timer option is on.
    ''' WithEvents lets the Handles clause of tmrTimer_Tick attach as soon as it is assigned, and
    ''' KillTimer sets it back to Nothing.
    ''' </summary>
    Public WithEvents tmrTimer As System.Windows.Forms.Timer

    ''' <summary>
    ''' Supplies the question in review mode, where DisplayView does not fetch one from objTest; it
    ''' must be set before the form loads, since Load calls DisplayView.
    ''' </summary>
    Public WriteOnly Property Question() As Question
        Set(ByVal Value As Question)
            objQuestion = Value
        End Set


    End Property
    ' When user wants to display the information of a question
    'in a toolbar image, then a panel, panel container image, and a status bar(or another
    'IM toolbar) to show information
    Public Sub New(Optional ByVal IsQuestionReview As Boolean = False)

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Title
        Text = AppHeaderName

        'Font information
        Try
            ' The saved size also picks the checked font menu item at index size minus 7, so size
            ' 8 checks item 1 and size 12 checks item 5. If a read throws, the message is shown
            ' and any field not yet read keeps its default of Arial or 9.
            FaceFont = objDAL.GetFaceFont()
            SizeFont = objDAL.GetSizeFont()
            MenuFont.MenuItems.Item(SizeFont - 7).Checked = True
            SelectedFont = SizeFont - 7
        Catch e As Exception
            MessageBox.Show("Test: Error reading fonts!", AppHeaderName)
        End Try

        ' The order of these names fixes each icon's index in imlToolBarViewTest: 0 jump through 7
        ' help, 8 and 9 the normal and pushed additional-image icons, 10 font. Load and the image
        ' handlers use those numbers directly.
        Dim ToolBarBtnsList As ArrayList = New ArrayList()
        Try
            ToolBarBtnsList.Add("jump.jpg")
            ToolBarBtnsList.Add("previous.jpg")
            ToolBarBtnsList.Add("next.jpg")
            ToolBarBtnsList.Add("aqs.jpg")
            ToolBarBtnsList.Add("mqs.jpg")
            ToolBarBtnsList.Add("Calc.jpg")
            ToolBarBtnsList.Add("stop.jpg")
            ToolBarBtnsList.Add("help_bt.jpg")
            ToolBarBtnsList.Add("mimg.jpg")
            ToolBarBtnsList.Add("mimgpushed.jpg")
            ToolBarBtnsList.Add("Font.jpg")
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        Dim Btn As String
        Dim TmpImg As Image
        Dim PathToImg As String

        ' A missing file is skipped without a placeholder, which shifts every later icon down one
        ' index.
        For Each Btn In ToolBarBtnsList
            PathToImg = strBaseAImgPath + Btn
            If File.Exists(PathToImg) Then
                ' Only the bitmap from the previous pass is disposed here; the image list holds
                ' its own copy.
                If Not TmpImg Is Nothing Then
                    TmpImg.Dispose()
                End If
                TmpImg = New Bitmap(IO.Path.GetFullPath(PathToImg))
                Try
                    imlToolBarViewTest.Images.Add(New Bitmap(TmpImg)) ' a copy: Mono's ImageList reads the image only when drawn, after the loop disposed it
                Catch
                End Try 'Cannot load images
            End If
        Next

        'Release junk objects
        ToolBarBtnsList.Clear()

        ' Review pages never count down.
        IsReview = IsQuestionReview
        If Not IsReview AndAlso objViewOption.ShowTimer Then
            Me.tmrTimer = New System.Windows.Forms.Timer()
            ' The 1000 ms interval matches the one second that UpdateTestTime subtracts per tick.
            tmrTimer.Interval = 1000
            tmrTimer.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' The timer is disabled before the work, so ticks never overlap. UpdateTestTime turns it on
    ''' again only while time remains, which makes each tick a one-shot.
    ''' </summary>
    Private Sub tmrTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrTimer.Tick
        tmrTimer.Enabled = False
        UpdateTestTime()
    End Sub


    ''' <summary>
    ''' Counts down in whole seconds. Example: with 00:00:02 left, two ticks bring the time to zero,
    ''' and the third tick finds zero, disposes the timer and raises TimeExpired.
    ''' </summary>
    Private Sub UpdateTestTime()
        Dim span As System.TimeSpan

        Try
            'if the timer reaches zero seconds call the timer expired procedure

            If System.TimeSpan.Compare(objTest.ElapseTime, System.TimeSpan.Zero) > 0 Then
                span = New System.TimeSpan(0, 0, 1)
                objTest.ElapseTime = objTest.ElapseTime.Subtract(span)
                'there is still time left, repaint the timer control
                objPanelTimer.ElapseTime = objTest.ElapseTime.ToString()
                tmrTimer.Enabled = True

            Else
                'Time expired
                KillTimer()
                ' KillTimer runs before the event, so any PauseTimer or ResumeTimer call from the
                ' owner's handler finds no timer and does nothing.
                RaiseEvent TimeExpired()

            End If
        Catch ex As Exception
            ' Errors are reported, and the timer stays off because this path never re-enables it.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Works out the folder for question and answer pictures before the first DisplayView, which
    ''' joins PicturesDir with each image name.
    ''' </summary>
    Private Sub TestView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' When the open database is the default file under BaseDir, pictures sit directly in the
        ' base image folder. Otherwise each test has its own subfolder, named after its Base, or
        ' after its TestID when Base is empty. Example: Base "A1" gives strBaseTImgPath & "A1\".
        If BaseDir & "\PilotQuest.sdf" = SQL_CE_PilotQuestDB Then
            PicturesDir = strBaseTImgPath
        Else
            If objTest.Base = "" Then
                PicturesDir = strBaseTImgPath & Trim(objTest.TestID) & "\"
            Else
                PicturesDir = strBaseTImgPath & Trim(objTest.Base) & "\"
            End If
        End If

        ' The first DisplayView fetches the question for the current counter. A False result shows
        ' the message, but the form stays open.
        If Not DisplayView() Then
            'View cannot display
            TBView.ImageList = imlToolBarViewTest
            ToolBarJump.ImageIndex = 0
            ToolBarBtnPrevious.ImageIndex = 1
            ToolBarBtnNext.ImageIndex = 2
            ToolBarBtnAnswer.ImageIndex = 3
            ToolBarBtnMark.ImageIndex = 4
            ToolBarCalculator.ImageIndex = 5
            ToolBarEndTest.ImageIndex = 6
            ToolBarHelp.ImageIndex = 7
            ToolBarFont.ImageIndex = 10
            MessageBox.Show("View cannot be displayed!", AppHeaderName)
        End If
        Cursor.Current = Cursors.Default

        ' Icon indices follow the order of names loaded in the constructor. Images 8 and 9 are not
        ' toolbar icons, so the font button uses 10.
        TBView.ImageList = imlToolBarViewTest
        ToolBarJump.ImageIndex = 0
        ToolBarBtnPrevious.ImageIndex = 1
        ToolBarBtnNext.ImageIndex = 2
        ToolBarBtnAnswer.ImageIndex = 3
        ToolBarBtnMark.ImageIndex = 4
        ToolBarCalculator.ImageIndex = 5
        ToolBarEndTest.ImageIndex = 6
        ToolBarHelp.ImageIndex = 7
        ToolBarFont.ImageIndex = 10
    End Sub


    ''' <summary>
    ''' Rebuilds the whole page. It picks the question, updates the toolbar and adds the timer bar,
    ''' clears the old panel contents, lays out each control top to bottom through a ViewProcessor,
    ''' then sizes the panel and adds a scroll bar if needed. It returns False when there is no
    ''' question or the question has no overview text. QuestionID goes to objTest.GetQuestion
    ''' unchanged; every call without an argument passes 0.
    ''' </summary>
    Friend Function DisplayView(Optional ByVal QuestionID As Integer = 0) As Boolean
        ' A copy of the client area. Its height is reduced by the timer bar, and it later sets the
        ' scroll bar's height.
        Dim ScreenRectangle As Rectangle = Me.ClientRectangle
        Dim TimerHeight As Integer = 0

        ' In review mode objQuestion keeps whatever the Question property set.
        If Not Me.IsReview Then
            ' Get current question based on counter value
            objQuestion = objTest.GetQuestion(QuestionID)
        End If

        ' Change toolbar depending on the question's status
        SetToolBar(objQuestion.QuestID)

        ' Add timer to screen.
        ' This is a user configurable feature that will determine whether to display the countdown timer
        If Not Me.IsReview AndAlso objViewOption.ShowTimer Then
            ' The timer bar is created once and reused on every redraw, keeping the same control
            ' that UpdateTestTime writes to.
            If Me.objPanelTimer Is Nothing Then
                Me.objPanelTimer = New TimerBar
            End If

            objPanelTimer.PercentageComplete = objTest.PercentageComplete

            ' TimerHeight goes to the ViewProcessor and also becomes the scroll bar's Top, so both
            ' start below the bar.
            ScreenRectangle.Height = ScreenRectangle.Height - Me.objPanelTimer.Height
            'This will help us to keep calculations right
            TimerHeight = objPanelTimer.Height

            Me.Controls.Add(Me.objPanelTimer)
            Me.objPanelTimer.Show()

        End If

        ' On a redraw, the old question's controls and bitmaps are disposed before the collection
        ' is cleared, because ReleaseControlResources finds the controls through the panel.
        If Not objPanel Is Nothing Then
            'If this is not the first question, then remove all controls from panel container
            ReleaseControlResources()
            ReleaseJunkImages()
            objPanel.Controls.Clear()
            'Release memory from images
            objPanel.Top = 0

        End If

        ' The scroll bar is removed every time and added back only if the new layout needs it.
        If Not objScrollBar Is Nothing Then
            Controls.Remove(objScrollBar)
        End If

        If Not objQuestion Is Nothing Then
            Dim CurrentAnswer As PilotQuest.Answer
            ' The processor receives the full client rectangle and the timer height, then gets
            ' every control in display order. Its TPanelSize and ScrollBar are read only after the
            ' last answer has been placed.
            Dim tmpVProcessor As New ViewProcessor("T1", Me.ClientRectangle, TimerHeight)

            'Instantiate panel
            If objPanel Is Nothing Then
                objPanel = New Panel()
            End If
            ' Outside review, the processor is told the toolbar size; in review the toolbar is
            ' hidden instead.
            If Not IsReview Then
                tmpVProcessor.TToolbarSize = Me.TBView.Size
            Else
                TBView.Hide()
            End If

            'Display question category
            If objViewOption.ShowCategory Then
                Dim objCategory As New CustomBox
                With objCategory
                    ' The text is the description of the category whose CatID matches the
                    ' question's. With no match, .Text is never assigned, but the box is still
                    ' added.
                    Dim CatList As System.Collections.IEnumerator = objTest.CategoryList.GetEnumerator()
                    Dim currentCategory As Category
                    While CatList.MoveNext()
                        currentCategory = CType(CatList.Current, pilotquest.Category)

                        If currentCategory.CatID = objQuestion.CatID Then
                            .Text = currentCategory.Description
                        End If

                    End While

                    .ForeColor = Color.DarkBlue
                    .Font = New Font(FaceFont, SizeFont, System.Drawing.FontStyle.Bold)

                    'Get coordinates for next control
                    .Location = tmpVProcessor.TCurrentControlLocation
                    'Compute and set size
                    .Size = tmpVProcessor.ComputeControlSize(objCategory, "Category") 'size based on the length of the text

                    'Display label
                    .Refresh()
                End With
                'add label to control
                objPanel.Controls.Add(objCategory)
            End If

            'Display question's first line of text followed by number
            If Trim(objQuestion.Overview) <> "" Then
                ' An overview made only of spaces counts as empty. The Else branch then returns
                ' False without adding anything, after the old page contents were already cleared.
                Dim objQuestStatement As New CustomBox
                With objQuestStatement
                    Dim BoxText As String

                    ' The number in front of the statement depends on the mode. A timed test shows
                    ' position Counter + 1, an untimed test shows the question's own QuestID, and
                    ' review shows the question's 1-based place in QuestStatusList. Example:
                    ' Counter 4 gives "5. " followed by the overview.
                    If Not IsReview Then
                        If objViewOption.ShowTimer Then
                            BoxText = objTest.Counter + 1
                        Else
                            BoxText = objQuestion.QuestID
                        End If
                    Else
                        Dim QueSt As QStatus
                        For Each QueSt In objTest.QuestStatusList
                            If QueSt.QuestID = objQuestion.QuestID Then Exit For
                        Next
                        BoxText = objTest.QuestStatusList.IndexOf(QueSt) + 1
                    End If


                    ' BoxText is a String, so the number was converted on assignment and + here
                    ' joins text.
                    .Text = BoxText + ". " & Convert.ToString(objQuestion.Overview)

                    'Font schema
                    .Font = New Font("Times New Roman", SizeFont, System.Drawing.FontStyle.Regular)

                    ' Set its position
                    .Location = tmpVProcessor.TCurrentControlLocation
                    .Size = tmpVProcessor.ComputeControlSize(objQuestStatement, "Overview")

                    .Refresh()

                End With
                objPanel.Controls.Add(objQuestStatement)
            Else
                ' Don't continue with exam because main control is not present
                Return False
            End If

            'Draw image if option is set and file exists
            If objTest.DisplayImgs = True Then
                ' Images are drawn only when the test enables them. The path is the PicturesDir
                ' chosen in Load plus the trimmed image name.
                Dim FullImgName As String = PicturesDir & Trim(objQuestion.Img)
                If File.Exists(FullImgName) Then
                    Dim objPictureBox As New PictureBox()
                    With objPictureBox
                        Dim tmpImage As Image
                        ' GetFullPath turns a relative path into an absolute one before the bitmap
                        ' is opened.
                        tmpImage = New Bitmap(IO.Path.GetFullPath(FullImgName))

                        ' Kept so that ReleaseJunkImages can dispose the bitmap on the next redraw
                        ' or on closing.
                        Me.ArrayOfJunkImages.Add(tmpImage)

                        .Image = tmpImage
                        .Location = tmpVProcessor.ComputeImageLocation(tmpImage.Size, "OverviewPicture")
                        .Size = tmpImage.Size
                        .Show()
                    End With
                    objPanel.Controls.Add(objPictureBox)
                    ' After a picture, an 8-unit spacer goes to the processor; without a picture,
                    ' LineFeed moves the layout to the next line instead.
                    tmpVProcessor.ComputeControlSize(8, "Spacer")
                Else
                    ' Next Line             
                    tmpVProcessor.LineFeed()
                End If

                'Process additional images
                If objQuestion.mImg <> "" Then

                    ' mImg is a comma-separated list of extra image names. Split replaces the
                    ' four-slot array with one of its own length, so any number of names works.
                    ' Example: "map.jpg,c^calc.jpg" gives two entries.
                    Dim ArrayOfImageNames(3) As String
                    ArrayOfImageNames = objQuestion.mImg.Split(New Char() {","c})

                    Dim tmpCounter As Integer
                    For tmpCounter = 0 To ArrayOfImageNames.Length - 1
                        ' A c^ prefix, found after trimming, marks a name that the calculator
                        ' button also collects. It is cut off here so the name refers to the file
                        ' itself.
                        If Trim(ArrayOfImageNames(tmpCounter)).StartsWith("c^") Then
                            ArrayOfImageNames(tmpCounter) = ArrayOfImageNames(tmpCounter).Substring(2)
                        End If
                        ' Each extra image appears as the shared icon at index 8; the real file is
                        ' opened only when the icon is clicked.
                        Dim objPBAdditionalImage As New PictureBox()
                        With objPBAdditionalImage
                            'Draw image
                            .Image = imlToolBarViewTest.Images.Item(8)
                            'Set the size for the control
                            .Location = tmpVProcessor.ComputeImageLocation(imlToolBarViewTest.Images.Item(8).Size, "AdditionalImage")
                            .Size = imlToolBarViewTest.Images.Item(8).Size
                            ' The file name is kept in the PictureBox Text, where AddImage_Clicked
                            ' reads it to build the path.
                            .Text = Trim(ArrayOfImageNames(tmpCounter))
                            'Display
                            .Show()
                        End With

                        'Set Image Click Event handler
                        RemoveHandler objPBAdditionalImage.Click, AddressOf AddImage_Clicked
                        ' Removing before adding keeps exactly one handler attached for each
                        ' event.
                        AddHandler objPBAdditionalImage.Click, AddressOf AddImage_Clicked

                        RemoveHandler objPBAdditionalImage.MouseDown, AddressOf AddImage_MouseDown
                        AddHandler objPBAdditionalImage.MouseDown, AddressOf AddImage_MouseDown

                        RemoveHandler objPBAdditionalImage.MouseUp, AddressOf AddImage_MouseUp
                        AddHandler objPBAdditionalImage.MouseUp, AddressOf AddImage_MouseUp

                        objPanel.Controls.Add(objPBAdditionalImage)

                        'Add a label beside the image
                        Dim objCustomBox As New CustomBox
                        With objCustomBox
                            ' The label drops the last four characters, which removes an extension
                            ' such as .jpg: "map.jpg" becomes "Additional Image - [map]". A name
                            ' shorter than four characters would make Substring throw.
                            .Text = "Additional Image - [" & Trim(ArrayOfImageNames(tmpCounter).Substring(0, ArrayOfImageNames(tmpCounter).Length - 4)) & "]"
                            .Font = New Font(FaceFont, SizeFont - 1, System.Drawing.FontStyle.Regular)
                            .ForeColor = Color.Black
                            'Get coordinates for next control and set size
                            .Location = tmpVProcessor.TCurrentControlLocation
                            .Size = tmpVProcessor.ComputeControlSize(objCustomBox, "AdditionalImage")
                            .Refresh()
                        End With

                        objPanel.Controls.Add(objCustomBox)

                        ' A 5-unit gap separates one extra image row from the next.
                        tmpVProcessor.ComputeControlSize(5, "Spacer")

                    Next
                End If

            End If

            ' One button-and-label pair is built per answer, in the order AnswerList.Values yields
            ' them. The control type depends on the number of correct answers: exactly one gives
            ' radio buttons, while zero or several give check boxes.
            For Each CurrentAnswer In Me.objQuestion.AnswerList.Values
                'Display RadioButtons for single answer and CheckBoxes for multiple ones
                If Me.objQuestion.CorrectAnswerIDsList.Count = 1 Then
                    'Single answer
                    Dim objRadioButton As New AnswerRadioButton
                    With objRadioButton
                        'Set the AnsID property
                        .AnswerID = CurrentAnswer.AnsID
                        ' Set checked status
                        objRadioButton.Checked = Me.GetCheckedStatus(CurrentAnswer.AnsID)
                        'Set the correct location for the next control
                        .Location = tmpVProcessor.TCurrentControlLocation
                        'Get size
                        .Size = tmpVProcessor.ComputeControlSize(.Text.Length, "AnswerCheckBox") 'for a radio button the size is predefined
                        'Display
                        .Show()
                    End With

                    ' The handler is attached only after Checked was restored from the status
                    ' list, so restoring a saved choice does not run it and rewrite the selection.
                    RemoveHandler objRadioButton.CheckedChanged, AddressOf HandlerRadioButton_CheckedChanged
                    AddHandler objRadioButton.CheckedChanged, AddressOf HandlerRadioButton_CheckedChanged

                    'All radio buttons in the same panel form one group
                    objPanel.Controls.Add(objRadioButton)
                Else
                    'Multiple answer
                    Dim objCheckBox As New AnswerCheckBox

                    With objCheckBox
                        'Set the AnsID property
                        .AnswerID = CurrentAnswer.AnsID
                        'Set CheckBox status
                        objCheckBox.Checked = Me.GetCheckedStatus(CurrentAnswer.AnsID)
                        'Set the correct location for the next control
                        .Location = tmpVProcessor.TCurrentControlLocation
                        'Get size
                        .Size = tmpVProcessor.ComputeControlSize(.Text.Length, "AnswerCheckBox") 'for a check box the size is predefined
                        .Show()
                    End With

                    ' As with the radio buttons, attaching the handler after Checked is restored
                    ' keeps a saved selection from being added to the list again.
                    RemoveHandler objCheckBox.CheckStateChanged, AddressOf HandlerCheckBox_CheckStateChanged
                    AddHandler objCheckBox.CheckStateChanged, AddressOf HandlerCheckBox_CheckStateChanged
                    objPanel.Controls.Add(objCheckBox)

                End If

                'Add a label beside the checkbox
                Dim objCustomBox As New CustomBox
                ' The label beside each button carries the answer text. SetFontWeight and
                ' HighLightAnswer make it bold and coloured according to the view options and the
                ' saved selection.
                With objCustomBox
                    .Text = CurrentAnswer.Text
                    'Weight will update text appropriately
                    .Font = SetFontWeight(CurrentAnswer.AnsID)
                    .ForeColor = HighLightAnswer(CurrentAnswer.AnsID)
                    'Get coordinates for next control and set size
                    .Location = tmpVProcessor.TCurrentControlLocation
                    .Size = tmpVProcessor.ComputeControlSize(objCustomBox, "Text")
                    'Display label
                    .Refresh()
                End With

                'add label to control
                objPanel.Controls.Add(objCustomBox)

                'Display answer's image
                If objTest.DisplayImgs Then
                    ' Answer pictures use the same folder as the question picture.
                    Dim FullImgName As String = PicturesDir & Trim(CurrentAnswer.Img)
                    'If file exists
                    If File.Exists(FullImgName) Then
                        Dim objPictureBox As New PictureBox()
                        With objPictureBox
                            Dim tmpImage As Image
                            tmpImage = New Bitmap(IO.Path.GetFullPath(FullImgName))

                            Me.ArrayOfJunkImages.Add(tmpImage)

                            .Image = tmpImage
                            ' The picture box gets the same highlight colour as the answer's
                            ' label.
                            .ForeColor = HighLightAnswer(CurrentAnswer.AnsID)
                            'Set the size for the control
                            .Location = tmpVProcessor.ComputeImageLocation(tmpImage.Size, "APicture")
                            .Size = tmpImage.Size
                            'Display
                            .Show()
                        End With
                        objPanel.Controls.Add(objPictureBox)
                    Else
                        'Next Line
                        tmpVProcessor.LineFeed()
                    End If

                    'Draw a Picture Box For Additional Image
                    'Process additional images
                    If CurrentAnswer.mImg <> "" Then

                        ' An answer's mImg holds a single name, unlike the question's comma list,
                        ' and is not checked for the c^ prefix.
                        tmpVProcessor.ComputeControlSize(4, "Spacer")

                        Dim objPBAdditionalImage As New PictureBox()
                        With objPBAdditionalImage
                            'Draw image
                            .Image = imlToolBarViewTest.Images.Item(8)
                            'Set the Location for the control
                            .Location = tmpVProcessor.ComputeImageLocation(imlToolBarViewTest.Images.Item(8).Size, "AnswerAdditionalImage")
                            .Size = imlToolBarViewTest.Images.Item(8).Size
                            ' As for question images, the click handler reads the file name from
                            ' Text.
                            .Text = CurrentAnswer.mImg
                            'Display
                            .Show()
                        End With

                        'Set Image Click Event handler
                        RemoveHandler objPBAdditionalImage.Click, AddressOf AddImage_Clicked
                        AddHandler objPBAdditionalImage.Click, AddressOf AddImage_Clicked
                        RemoveHandler objPBAdditionalImage.MouseDown, AddressOf AddImage_MouseDown
                        AddHandler objPBAdditionalImage.MouseDown, AddressOf AddImage_MouseDown
                        RemoveHandler objPBAdditionalImage.MouseUp, AddressOf AddImage_MouseUp
                        AddHandler objPBAdditionalImage.MouseUp, AddressOf AddImage_MouseUp

                        objPanel.Controls.Add(objPBAdditionalImage)

                        'Add a label beside the image
                        Dim objCustomBox2 As New CustomBox
                        With objCustomBox2
                            ' Unlike the question's extra images, this label keeps the full name,
                            ' including its extension.
                            .Text = "Additional Image - [" & CurrentAnswer.mImg & "]"
                            'Font schema
                            .Font = New Font(FaceFont, SizeFont - 1, System.Drawing.FontStyle.Regular)
                            .ForeColor = Color.Black
                            'Get coordinates for next control and set size
                            .Location = tmpVProcessor.TCurrentControlLocation
                            .Size = tmpVProcessor.ComputeControlSize(objCustomBox2, "AdditionalImage")
                            .Refresh()
                        End With
                        objPanel.Controls.Add(objCustomBox2)

                    Else 'Else skip line
                        ' With no extra image, a 5-unit spacer takes its place. The LineFeed below
                        ' then closes the answer's image block.
                        tmpVProcessor.ComputeControlSize(5, "Spacer")
                    End If

                    tmpVProcessor.LineFeed()

                End If

            Next


            'Apply final size to panel
            objPanel.Size = tmpVProcessor.TPanelSize
            ' The panel is added to the form each time, after its size is known.
            Me.Controls.Add(objPanel)
            objPanel.Show()

            'if it needs to, add scroll bar
            If tmpVProcessor.ScrollBar Then
                ' The scroll bar is created once and then reused on later pages.
                If objScrollBar Is Nothing Then
                    objScrollBar = New VScrollBar()
                End If
                ' intVScrollPosition restores the bar to where the Answer or Mark button saved it;
                ' it is zero after a move to another page.
                objScrollBar.Value = intVScrollPosition


                ' The bar fills the client height left over below the timer bar.
                objScrollBar.Height = ScreenRectangle.Height
                'Top location has to be recalculated because timer control is in use
                objScrollBar.Top = TimerHeight
                ' The bar sits just to the right of the panel.
                objScrollBar.Left = objPanel.Size.Width
                objScrollBar.Minimum = 0
                ' The scroll range covers the part of the panel below the visible area, plus 60
                ' extra units. Example: a 500-high panel in a 300-high client area gives Maximum
                ' 260.
                objScrollBar.Maximum = objPanel.Height + 60 - Me.ClientSize.Height
                objScrollBar.SmallChange = 10
                objScrollBar.LargeChange = 50

                RemoveHandler objScrollBar.ValueChanged, AddressOf VScrollBar_ValueChanged
                AddHandler objScrollBar.ValueChanged, AddressOf VScrollBar_ValueChanged

                Me.Controls.Add(objScrollBar)
                ' Restores the saved panel Top, so a redraw of the same question keeps the view
                ' where the user left it.
                objPanel.Top = intScrollBarPosition
            End If

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Picks the label colour for one answer from the current question's status entry. With
    ''' ShowCorrectAnswerOnly, correct answers are dark blue and the rest dim grey. Once something
    ''' is selected and correct answers are shown after answering, or in review, correct answers are
    ''' dark blue, chosen wrong ones crimson and the rest dim grey. In every other case the colour
    ''' is black. Example: correct {2}, selected {3} gives 2 blue, 3 crimson and 1 grey.
    ''' </summary>
    Private Function HighLightAnswer(ByVal AnsID As Integer) As Color
        ' Loop through status list to set property
        Dim Qstatus As QStatus

        ' The loop stops at the entry for the current question; most handlers below open with the
        ' same search.
        For Each Qstatus In objTest.QuestStatusList
            If Qstatus.QuestID = objQuestion.QuestID Then
                Exit For
            End If
        Next

        If objViewOption.ShowCorrectAnswerOnly Then
            If Qstatus.CorrectAnswerIDsList.Contains(AnsID) Then
                Return Color.DarkBlue
            Else
                Return Color.DimGray
            End If
        ElseIf Qstatus.SelectedAnswerIDsList.Count > 0 AndAlso (objViewOption.ShowCorrectAnswerAfter Or IsReview) Then
            If Qstatus.CorrectAnswerIDsList.Contains(AnsID) Then
                Return Color.DarkBlue
            ElseIf Qstatus.SelectedAnswerIDsList.Contains(AnsID) Then
                Return Color.Crimson
            Else
                Return Color.DimGray
            End If
        Else
            Return Color.Black
        End If


    End Function

    ''' <summary>
    ''' Follows the same three cases as HighLightAnswer, making highlighted answers bold. In some
    ''' branches the face and size are read again from objDAL rather than from the cached FaceFont
    ''' and SizeFont.
    ''' </summary>
    Private Function SetFontWeight(ByVal AnsID As Integer) As Font

        ' Loop through status list to set property
        Dim Qstatus As QStatus

        For Each Qstatus In objTest.QuestStatusList
            If Qstatus.QuestID = objQuestion.QuestID Then
                Exit For
            End If
        Next

        If objViewOption.ShowCorrectAnswerOnly Then
            If Qstatus.CorrectAnswerIDsList.Contains(AnsID) Then
                Return New Font(FaceFont, SizeFont, System.Drawing.FontStyle.Bold)
            Else
                Return New Font(FaceFont, SizeFont, System.Drawing.FontStyle.Regular)
            End If
        ElseIf Qstatus.SelectedAnswerIDsList.Count > 0 AndAlso (objViewOption.ShowCorrectAnswerAfter Or IsReview) Then
            If Qstatus.CorrectAnswerIDsList.Contains(AnsID) Then
                Return New Font(objDAL.GetFaceFont(), objDAL.GetSizeFont(), System.Drawing.FontStyle.Bold)
            ElseIf Qstatus.SelectedAnswerIDsList.Contains(AnsID) Then
                Return New Font(FaceFont, SizeFont, System.Drawing.FontStyle.Bold)
            Else
                Return New Font(FaceFont, SizeFont, System.Drawing.FontStyle.Regular)
            End If
        Else

            Return New Font(objDAL.GetFaceFont(), objDAL.GetSizeFont(), System.Drawing.FontStyle.Regular)

        End If

    End Function

    ''' <summary>
    ''' True when the answer's ID is in the saved selection for the current question; DisplayView
    ''' uses it to restore each button's state.
    ''' </summary>
    Private Function GetCheckedStatus(ByVal AnswerID As Integer) As Boolean

        ' Loop through status list to set property
        Dim Qstatus As QStatus

        For Each Qstatus In objTest.QuestStatusList
            If Qstatus.QuestID = objQuestion.QuestID Then
                Exit For
            End If
        Next

        Return Qstatus.SelectedAnswerIDsList.Contains(AnswerID)

    End Function


    ''' <summary>
    ''' Moves the panel up by the bar value, with an offset of 5 downward: Value 100 puts the panel
    ''' Top at -95.
    ''' </summary>
    Private Sub VScrollBar_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        objPanel.Top = 0 - objScrollBar.Value + 5
    End Sub


    ''' <summary>
    ''' Unchecking is ignored, because the newly checked button's own event replaces the whole list.
    ''' The answer ID is used as both key and value.
    ''' </summary>
    Private Sub HandlerRadioButton_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        'If radiobutton is not checked, do nothing
        'If radiobutton is checked, update corresponding status
        Dim objRadioButton As AnswerRadioButton = CType(sender, AnswerRadioButton)
        Dim Qstatus As QStatus

        For Each Qstatus In objTest.QuestStatusList
            If Qstatus.QuestID = objQuestion.QuestID Then
                Exit For
            End If
        Next

        If objRadioButton.Checked Then

            ' Cleared first, so a single-answer question's list holds at most one ID.
            Qstatus.SelectedAnswerIDsList.Clear()
            Qstatus.SelectedAnswerIDsList.Add(objRadioButton.AnswerID, objRadioButton.AnswerID)

        End If

    End Sub


    Private Sub HandlerCheckBox_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        'If a checkbox is checked, add its answer. If box is unchecked, remove it
        Dim objCheckBox As AnswerCheckBox = CType(sender, AnswerCheckBox)
        Dim Qstatus As QStatus

        For Each Qstatus In objTest.QuestStatusList
            If Qstatus.QuestID = objQuestion.QuestID Then
                Exit For
            End If
        Next

        ' Checking adds the ID as both key and value; unchecking removes it only if it is present.
        If objCheckBox.Checked Then
            ' Add answerID to arraylist
            Qstatus.SelectedAnswerIDsList.Add(objCheckBox.AnswerID, objCheckBox.AnswerID)
        Else
            ' Check if answerid is in list.  If so remove it
            If Qstatus.SelectedAnswerIDsList.Contains(objCheckBox.AnswerID) Then
                Qstatus.SelectedAnswerIDsList.Remove(objCheckBox.AnswerID)
            End If
        End If


    End Sub


    ''' <summary>
    ''' Runs only outside review. Most buttons change objTest.Counter or the status entry and then
    ''' fall through to DisplayView at the end, which redraws the page for the new counter. Buttons
    ''' that end the questions or the test, open help or show the font menu leave with Exit Sub and
    ''' skip the redraw.
    ''' </summary>
    Private Sub ToolBar1_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles TBView.ButtonClick

        Dim Qstatus As QStatus

        If Not Me.IsReview Then
            For Each Qstatus In objTest.QuestStatusList
                If Qstatus.QuestID = Me.objQuestion.QuestID Then
                    Exit For
                End If
            Next


            ' Button positions are 0 jump, 1 previous, 2 next, 3 answer, 4 mark, 5 calculator, 6
            ' end test, 7 help and 8 font; these differ from the icon indices set in Load.
            Select Case TBView.Buttons.IndexOf(e.Button)
                Case 0 'First unanswered, Next Unanswered, First Marked, Next Marked
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                    ' The owner handles the jump; this page is still redrawn afterwards.
                    RaiseEvent AnalyzeQuestionsGrid()

                Case 1
                    'Previous
                    If objTest.Counter > 0 Then
                        ' Scroll positions carry over only in show-after mode. Moving to another
                        ' page starts it at the top.
                        If objViewOption.ShowCorrectAnswerAfter Then
                            'reset values because a new page will be displayed
                            Me.intScrollBarPosition = 0
                            Me.intVScrollPosition = 0
                        End If

                        objTest.Counter = objTest.Counter - 1
                    End If

                Case 2
                    'Next
                    If objTest.Counter < CDbl(objTest.NumberOfQuestions) - 1 Then
                        If objViewOption.ShowCorrectAnswerAfter Then
                            'reset values because a new page will be displayed
                            Me.intScrollBarPosition = 0
                            Me.intVScrollPosition = 0
                        End If
                        objTest.Counter = objTest.Counter + 1
                    ElseIf objTest.Counter = CDbl(objTest.NumberOfQuestions) - 1 Then
                        ' In the two correct-answer modes, the timer is left for the event handler
                        ' to pause, as the note says; otherwise it is paused here.
                        If objViewOption.ShowCorrectAnswerOnly Or objViewOption.ShowCorrectAnswerAfter Then
                            RaiseEvent EndOfQuestions() 'Method takes care of pausing the timer until the objects are cleaned up
                        Else
                            Me.PauseTimer()
                            RaiseEvent EndOfQuestions()
                        End If
                        Exit Sub
                    End If

                Case 3
                    'Answer
                    If Qstatus.SelectedAnswerIDsList.Count > 0 Then
                        'Increment counter for answered questions
                        If Not Qstatus.Answered Then
                            ' advCounter counts each question once, the first time it is answered.
                            objTest.advCounter = objTest.advCounter + 1
                        End If
                        Qstatus.Answered = True
                        If objTest.Counter < CDbl(objTest.NumberOfQuestions) - 1 Then
                            If objViewOption.ShowCorrectAnswerAfter Then
                                ' For a wrong answer in show-after mode, Counter goes down one
                                ' here and up one below, so the same question is redrawn with its
                                ' highlights and the current scroll position is saved. Example:
                                ' Counter 3 with a wrong choice stays 3, while a correct one moves
                                ' to 4.
                                If Not objTest.IsQuestionAnswersCorrect Then
                                    'if there are wrong answers in this page, scroll page to
                                    'show wrong choices
                                    Me.intScrollBarPosition = Me.objPanel.Top
                                    If Not Me.objScrollBar Is Nothing Then
                                        Me.intVScrollPosition = Me.objScrollBar.Value
                                    End If
                                    objTest.Counter = objTest.Counter - 1
                                Else
                                    'Reset positions
                                    Me.intScrollBarPosition = 0
                                    Me.intVScrollPosition = 0
                                End If
                            End If

                            objTest.Counter = objTest.Counter + 1
                        ElseIf objTest.Counter = CDbl(objTest.NumberOfQuestions) - 1 Then
                            ' On the last question, a wrong answer keeps the page so the
                            ' highlights can be seen. Only a correct answer, or any answer outside
                            ' show-after mode, ends the questions.
                            If objViewOption.ShowCorrectAnswerAfter Then
                                If Not objTest.IsQuestionAnswersCorrect Then

                                    'if there are wrong answers in this page, scroll page to
                                    'show wrong choices
                                    Me.intScrollBarPosition = Me.objPanel.Top
                                    If Not Me.objScrollBar Is Nothing Then
                                        Me.intVScrollPosition = Me.objScrollBar.Value
                                    End If

                                Else
                                    Me.PauseTimer()
                                    ' Last question
                                    'Raise event to handle end of the exam -> Review control will be visible
                                    RaiseEvent EndOfQuestions()
                                    Exit Sub
                                End If
                            Else
                                'Last question
                                Me.PauseTimer()
                                'Raise event to handle end of the exam -> Review control will be visible
                                RaiseEvent EndOfQuestions()
                                Exit Sub
                            End If
                        End If
                    Else
                        ' With nothing selected, the Answer button acts like Next.
                        If objTest.Counter < CDbl(objTest.NumberOfQuestions) - 1 Then
                            objTest.Counter = objTest.Counter + 1
                        ElseIf objTest.Counter = CDbl(objTest.NumberOfQuestions) - 1 Then
                            If objViewOption.ShowCorrectAnswerOnly Or objViewOption.ShowCorrectAnswerAfter Then
                                RaiseEvent EndOfQuestions() 'Method takes care of pausing the timer until the objects are cleaned up
                            Else
                                Me.PauseTimer()
                                RaiseEvent EndOfQuestions()
                            End If
                            Exit Sub
                        End If
                    End If

                Case 4
                    'Mark
                    If Not Qstatus.Marked Then
                        ' Pressing Mark toggles the flag; SetToolBar shows it as the button's
                        ' pushed state on the redraw.
                        Qstatus.Marked = True
                    Else
                        Qstatus.Marked = False
                    End If

                    ' Marking redraws the same page, so the scroll position is saved when wrong
                    ' answers are shown and reset otherwise.
                    If objViewOption.ShowCorrectAnswerAfter Then
                        If Not objTest.IsQuestionAnswersCorrect Then
                            'if there are wrong answers in this page, scroll page to
                            'show wrong choices
                            Me.intScrollBarPosition = Me.objPanel.Top
                            If Not Me.objScrollBar Is Nothing Then
                                Me.intVScrollPosition = Me.objScrollBar.Value
                            End If
                        Else
                            'Reset positions
                            Me.intScrollBarPosition = 0
                            Me.intVScrollPosition = 0
                        End If
                    End If
                Case 5
                    'Calculator
                    Dim ArrayOfImageNames(3) As String
                    ' Builds a list of the c^ names with the prefix removed, each preceded by a
                    ' comma: "map.jpg, c^calc.jpg" gives ",calc.jpg". With no such names,
                    ' objstring stays Nothing.
                    ArrayOfImageNames = Me.objQuestion.mImg.Split(New Char() {","c})
                    Dim objstring As String
                    Dim iCounter As Integer
                    For iCounter = 0 To ArrayOfImageNames.Length - 1
                        If Trim(ArrayOfImageNames(iCounter)).StartsWith("c^") Then
                            objstring = objstring + "," + Trim(ArrayOfImageNames(iCounter)).Substring(2)
                        End If
                    Next
                    ' This local PicturesDir hides the field and always uses the question's
                    ' TestID, not the test's Base chosen in Load.
                    Dim PicturesDir As String
                    If BaseDir & "\PilotQuest.sdf" = SQL_CE_PilotQuestDB Then
                        PicturesDir = strBaseTImgPath
                    Else
                        PicturesDir = strBaseTImgPath & Trim(objQuestion.TestID) + "\"
                    End If
                    ' The owner receives the overview, the folder and the name list; the page is
                    ' then redrawn.
                    RaiseEvent AVCalc(objQuestion.Overview, PicturesDir, objstring)
                Case 6
                    'End Test pressed
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                    ' The timer stops before the owner ends the test.
                    Me.PauseTimer()
                    'Raise event to handle end of the exam -> Review control will be visible
                    RaiseEvent EndTest()
                    Exit Sub

                Case 7
                    ' Help opens on the chapter for this view, and no redraw is needed.
                    Dim chapter As New PilotQuest.HelpChapter("TestView", False)
                    chapter.ShowHelpChapter()
                    Exit Sub

                ' The font menu pops up beside the toolbar at the fixed point (127, 0); picking a
                ' size is handled by MenuFont_MenuItem_Click.
                Case 8
                    'Choose font
                    MenuFont.Show(TBView, New Point(127, 0))
                    Exit Sub

            End Select

            Try
                ' Redraws for the updated counter. Any exception from building the view becomes a
                ' message box.
                Me.DisplayView()
            Catch ex As Exception
                MsgBox("View cannot be displayed!/" + ex.Message)
            End Try

        Else
            ' In review every button is ignored.
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Finds a question to jump to by scanning QuestStatusList in order. The First items take the
    ''' first matching entry, while the Next items accept only matches after the current question's
    ''' entry, without wrapping around. Marked means Marked is set; unanswered means Answered is
    ''' not. Example: Q1 answered, Q2 on screen and unanswered, Q3 unanswered: First Unanswered
    ''' gives Q2 and Next Unanswered gives Q3. The chosen ID goes to DisplayView; objTest.Counter is
    ''' not changed here.
    ''' </summary>
    Private Sub MenuJump_MenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem2.Click, MenuItem4.Click, MenuItem3.Click, MenuItem1.Click

        Dim objMenuItem As MenuItem = CType(sender, Windows.Forms.MenuItem)
        Dim FirstFlag, NextFlag As Boolean
        FirstFlag = False 'First
        NextFlag = False 'Next

        ' Becomes True once the current question's entry has been passed, so entries from then on
        ' can match.
        Dim CurrentFlag As Object = False

        Dim objQstatus As QStatus

        Dim message As String
        Dim MarkedOrUnanswered As String

        ' Menu text must match exactly. Any other text leaves both flags False, so nothing matches
        ' and the no-question message appears.
        Select Case objMenuItem.Text
            'Unanswered
            Case "First Unanswered"
                MarkedOrUnanswered = "U"
                FirstFlag = True
            Case "Next Unanswered"
                MarkedOrUnanswered = "U"
                NextFlag = True
            Case "First Marked"
                MarkedOrUnanswered = "M"
                FirstFlag = True
            Case "Next Marked"
                MarkedOrUnanswered = "M"
                NextFlag = True
        End Select

        For Each objQstatus In objTest.QuestStatusList
            If FirstFlag Then
                If objQstatus.Marked And MarkedOrUnanswered = "M" Then
                    Exit For
                End If
                If Not objQstatus.Answered And MarkedOrUnanswered = "U" Then
                    Exit For
                End If
            End If

            If NextFlag Then
                If CurrentFlag = True Then

                    If objQstatus.Marked And MarkedOrUnanswered = "M" Then
                        Exit For
                    End If

                    If Not objQstatus.Answered And MarkedOrUnanswered = "U" Then
                        Exit For
                    End If

                End If

                ' Checked after the match tests, so the current question never counts as its own
                ' next.
                If objQuestion.QuestID = objQstatus.QuestID Then
                    'Activate flag in next loop
                    CurrentFlag = True
                End If
            End If

            ' Reset at the end of every pass; Exit For skips the reset. After the loop, objQstatus
            ' is therefore the match, or Nothing when the list ran out.
            objQstatus = Nothing
        Next

        ' No matching question was found in the status collection
        If objQstatus Is Nothing Then

            ' The message names the kind of search that found nothing.
            Select Case MarkedOrUnanswered
                Case "U"
                    message = "There are no unanswered questions in the test at this time!"
                Case "M"
                    message = "There are no marked questions in the test at this time!"
            End Select

            MsgBox(message, MsgBoxStyle.Information)
        Else
            'New View
            Me.DisplayView(objQstatus.QuestID)

        End If


    End Sub

    ''' <summary>
    ''' Saves the chosen size through objDAL, moves the check mark from the old item to the new one,
    ''' and redraws with the new size. The item index is size minus 7, so 11 checks item 4.
    ''' </summary>
    Private Sub MenuFont_MenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem11.Click, MenuItem12.Click, MenuItem10.Click, MenuItem9.Click, MenuItem8.Click
        Dim objMenuItem As MenuItem = CType(sender, Windows.Forms.MenuItem)

        ' Save the selected font size
        Select Case objMenuItem.Text
            Case "Font Size - 8"
                objDAL.UpdateTestLayout(FaceFont, 8)
                SizeFont = 8
            Case "Font Size - 9"
                objDAL.UpdateTestLayout(FaceFont, 9)
                SizeFont = 9
            Case "Font Size - 10"
                objDAL.UpdateTestLayout(FaceFont, 10)
                SizeFont = 10
            Case "Font Size - 11"
                objDAL.UpdateTestLayout(FaceFont, 11)
                SizeFont = 11
            Case "Font Size - 12"
                objDAL.UpdateTestLayout(FaceFont, 12)
                SizeFont = 12
        End Select
        ' SelectedFont still holds the previous index here, so the old item is unchecked before
        ' the index is overwritten.
        MenuFont.MenuItems.Item(SelectedFont).Checked = False
        SelectedFont = SizeFont - 7
        MenuFont.MenuItems.Item(SelectedFont).Checked = True

        If Not Me.DisplayView() Then
            'View cannot display
            MessageBox.Show("View cannot be displayed!", AppHeaderName)
        End If
    End Sub


    ''' <summary>
    ''' Replaces the status entry stored under the current question's ID.
    ''' </summary>
    Private Sub _SetAnswer(ByVal objQStatus As QStatus)

        objTest.QuestStatusList.Item(Me.objQuestion.QuestID) = objQStatus

    End Sub

    ''' <summary>
    ''' Sets the toolbar for the question with QuestID. The mark button's pushed state comes from
    ''' its status, ShowCorrectAnswerOnly decides which buttons are enabled, and objTest.Counter
    ''' decides whether previous and next are available. In review everything is disabled.
    ''' </summary>
    Public Sub SetToolBar(ByVal QuestID As Integer)
        ' Show the mark state of the particular question on the toolbar.
        ' Make prev/next buttons available or not
        Dim objQStatus As QStatus

        If Not Me.IsReview Then

            For Each objQStatus In objTest.QuestStatusList
                If objQStatus.QuestID = QuestID Then
                    Exit For
                End If
            Next


            ' Show mark state
            Me.ToolBarBtnMark.Pushed = objQStatus.Marked

            ' Make buttons visible
            If objViewOption.ShowCorrectAnswerOnly = True Then
                ' Showing only correct answers leaves nothing to answer, mark or jump to; the
                ' calculator stays enabled in both modes.
                Me.ToolBarBtnAnswer.Enabled = False
                Me.ToolBarBtnMark.Enabled = False
                Me.ToolBarJump.Enabled = False
                Me.ToolBarCalculator.Enabled = True
            Else
                Me.ToolBarBtnAnswer.Enabled = True
                Me.ToolBarBtnMark.Enabled = True
                Me.ToolBarJump.Enabled = True
                Me.ToolBarCalculator.Enabled = True
            End If


            ' The first matching case wins, so with a single question, Counter 0 takes the
            ' first-question settings. Previous is off on the first page and Next is off on the
            ' last; MenuItem2 and MenuItem4 follow Next.
            Select Case objTest.Counter
                Case 0
                    ' First Question
                    Me.MenuItem2.Enabled = True
                    Me.MenuItem4.Enabled = True

                    Me.ToolBarBtnPrevious.Enabled = False

                    Me.ToolBarBtnNext.Enabled = True
                ' The last index, NumberOfQuestions - 1, converted to Integer for comparison with
                ' the counter.
                Case CInt(CDbl(objTest.NumberOfQuestions) - 1)
                    ' Last Question
                    Me.MenuItem2.Enabled = False
                    Me.MenuItem4.Enabled = False

                    Me.ToolBarBtnPrevious.Enabled = True

                    Me.ToolBarBtnNext.Enabled = False
                Case Else
                    Me.MenuItem2.Enabled = True
                    Me.MenuItem4.Enabled = True

                    Me.ToolBarBtnPrevious.Enabled = True

                    Me.ToolBarBtnNext.Enabled = True
            End Select
        Else
            ' Review (review == true)
            Me.TBView.Enabled = False

            ' The individual buttons are disabled as well as the whole toolbar.
            Me.ToolBarBtnPrevious.Enabled = False
            Me.ToolBarBtnNext.Enabled = False
            Me.ToolBarBtnMark.Enabled = False
            Me.ToolBarBtnAnswer.Enabled = False
            Me.ToolBarJump.Enabled = False
            Me.ToolBarEndTest.Enabled = False

            ' MenuItem1 is one of the four jump items handled by MenuJump_MenuItem_Click.
            Me.MenuItem1.Enabled = False

            Me.ToolBarCalculator.Enabled = False
            Me.ToolBarHelp.Enabled = False
            Me.ToolBarFont.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Stops ticks without touching ElapseTime, so ResumeTimer continues from the same time. Both
    ''' do nothing after KillTimer.
    ''' </summary>
    Public Sub PauseTimer()
        If Not tmrTimer Is Nothing Then
            tmrTimer.Enabled = False
        End If
    End Sub

    Public Sub ResumeTimer()
        If Not tmrTimer Is Nothing Then
            tmrTimer.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Disposes the timer and drops the reference; through WithEvents, this also detaches
    ''' tmrTimer_Tick.
    ''' </summary>
    Private Sub KillTimer()
        If Not tmrTimer Is Nothing Then
            tmrTimer.Enabled = False
            tmrTimer.Dispose()
            tmrTimer = Nothing
        End If
    End Sub


    Public Event TerminateTest()
    ''' <summary>
    ''' Raised by the End Test button after the timer is paused.
    ''' </summary>
    Public Event EndTest()

    ''' <summary>
    ''' Opens the extra image named in the clicked icon's Text by starting pimg.exe with the full
    ''' path as its command line, using CreateProcess from coredll. The folder follows the same
    ''' database test as Load but always uses the question's TestID. Both returned handles are
    ''' closed at once, and the viewer runs on its own.
    ''' </summary>
    Private Sub AddImage_Clicked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim objPicBox As PictureBox = CType(sender, PictureBox)
        Dim PicturesDir As String
        If BaseDir & "\PilotQuest.sdf" = SQL_CE_PilotQuestDB Then
            PicturesDir = strBaseTImgPath & objPicBox.Text
        Else
            PicturesDir = strBaseTImgPath & Trim(objQuestion.TestID) & "\" & objPicBox.Text

        End If


        Dim proc_inf As New ProcessInfo
        ' Every optional argument is passed as zero or a null pointer.
        CreateProcess("pimg.exe", PicturesDir, IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, New [Byte](128) {}, proc_inf)
        CloseHandle(proc_inf.Process)
        CloseHandle(proc_inf.Thread)


    End Sub

    ''' <summary>
    ''' Swaps in the pushed icon at index 9 while the button is held down; MouseUp puts back index
    ''' 8.
    ''' </summary>
    Private Sub AddImage_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim objPicBox As PictureBox = CType(sender, PictureBox)
        objPicBox.Image = imlToolBarViewTest.Images.Item(9)
    End Sub

    Private Sub AddImage_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim objPicBox As PictureBox = CType(sender, PictureBox)
        objPicBox.Image = imlToolBarViewTest.Images.Item(8)
    End Sub


    ''' <summary>
    ''' Clears the question and review state once the form is disposed.
    ''' </summary>
    Private Sub TestView_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

        Me.objQuestion = Nothing
        Me.IsReview = False

    End Sub

    ''' <summary>
    ''' Returns the part after the last backslash: "Img\Q1\map.jpg" gives "map.jpg". With no
    ''' backslash, LastIndexOf gives -1 and the whole name is returned.
    ''' </summary>
    Public Function ExtractImFileName(ByVal FileName As String) As String
        Dim SlashPos As Integer = FileName.LastIndexOf("\")
        Return FileName.Substring(SlashPos + 1, Len(FileName) - SlashPos - 1)
    End Function

    ''' <summary>
    ''' A radio button that carries the ID of the answer it stands for, read by
    ''' HandlerRadioButton_CheckedChanged.
    ''' </summary>
    Private Class AnswerRadioButton
        Inherits RadioButton

        Dim _AnswerID As Integer

        Public Property AnswerID() As Integer
            Get
                Return _AnswerID
            End Get
            Set(ByVal Value As Integer)
                _AnswerID = Value
            End Set
        End Property


    End Class

    ''' <summary>
    ''' A check box that carries the ID of its answer, read by HandlerCheckBox_CheckStateChanged.
    ''' </summary>
    Private Class AnswerCheckBox
        Inherits System.Windows.Forms.CheckBox

        Dim _AnswerID As Integer

        Public Property AnswerID() As Integer
            Get
                Return _AnswerID
            End Get
            Set(ByVal Value As Integer)
                _AnswerID = Value
            End Set
        End Property


    End Class

    ''' <summary>
    ''' Native process start from coredll, the Windows CE system library; the block comment below
    ''' lists its parameters.
    ''' </summary>
    Public Declare Function CreateProcess Lib "coredll.Dll" (ByVal strImageName As String, ByVal strCmdLine As String, ByVal pProcessAttributes As IntPtr, ByVal pThreadAttributes As IntPtr, ByVal bInheritsHandle As Integer, ByVal dwCreationFlags As Integer, ByVal pEnvironment As IntPtr, ByVal pCurrentDir As IntPtr, ByVal bArray() As [Byte], ByVal oProc As ProcessInfo) As Integer
    ''' <summary>
    ''' Takes the Integer handles stored in ProcessInfo.
    ''' </summary>
    Public Declare Function CloseHandle Lib "coredll.Dll" (ByVal hObject As Integer) As Integer

    '*************************************************************
    '* Function:    CreateProcess()
    '* Purpose:     Run an application.
    '* Return value:    Process and thread handle.
    '*
    '* Parameters:
    '*  strImageName
    '*      full path name or NULL if application path is given at the beginning of strCmdLine. See below.
    '*  strCmdLine
    '*      [in] Application path name or application name within Windows folder if strImageName is NULL.
    '*      [in] Parameters string. If application name is given, it is separated with a blank from parameters.
    '*  pProcessAttributes   -+- [Pocket PC]
    '*  pThreadAttributes    -+     NULL
    '*  bInheritsHandle  [in] A value indicating whether inheriting handle to parent process.
    '*  nCreationFlags   [in] Flag and priority of process. Specify NULL as [Pocket PC].
    '*  pEnvironment **[Pocket PC]** NULL
    '*  pCurrentDir [Pocket PC] Specify NULL.
    '*  bArray  [Pocket PC] Unnecessary.
    '*  oProc   [in] ProcessInfo Instance
    '*************************************************************

    ' This class is needed to obtain a PROCESS_INFORMATION object from the CreateProcess function
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> Public Class ProcessInfo
        ''' <summary>
        ''' Sequential layout keeps the fields in the order of the native PROCESS_INFORMATION
        ''' structure: process and thread handles, then their IDs.
        ''' </summary>
        Public Process As Integer
        Public Thread As Integer
        Public ProcessID As Integer
        Public ThreadID As Integer
    End Class


    ''' <summary>
    ''' Raised by UpdateTestTime when the countdown is at zero, after the timer has been disposed.
    ''' </summary>
    Public Event TimeExpired As TimeExpiredEventHandler
    Public Delegate Sub TimeExpiredEventHandler()
    ''' <summary>
    ''' Raised on the last question by Next, or by Answer whether or not an answer was selected.
    ''' </summary>
    Public Event EndOfQuestions As EndOfQuestionsEventHandler
    Public Delegate Sub EndOfQuestionsEventHandler()
    ''' <summary>
    ''' Raised by the jump button; the owner decides what to show.
    ''' </summary>
    Public Event AnalyzeQuestionsGrid As AnalyzeQuestionsGridEventHandler
    Public Delegate Sub AnalyzeQuestionsGridEventHandler()
    ''' <summary>
    ''' Carries the question overview, the picture folder and the comma-led list of calculator image
    ''' names built in the toolbar handler.
    ''' </summary>
    Public Event AVCalc As AVCalcEventHandler
    Public Delegate Sub AVCalcEventHandler(ByVal Q_Overview As String, ByVal Path As String, ByVal Pictures As String)
    'Attributes
    Dim objPanelTimer As TimerBar
    ''' <summary>
    ''' Holds every control of the page. It is created once and refilled by DisplayView.
    ''' </summary>
    Dim objPanel As Panel
    Dim objScrollBar As VScrollBar
    ''' <summary>
    ''' The panel Top saved by Answer or Mark and restored by DisplayView; it is zero after a move
    ''' to another question.
    ''' </summary>
    Dim intScrollBarPosition As Integer = 0 'If set to zero, then the position does not have to change
    ''' <summary>
    ''' The scroll bar value saved alongside intScrollBarPosition.
    ''' </summary>
    Dim intVScrollPosition As Integer = 0 'If set to zero, then position starts from the beginning
    'Font and picture settings used to display the view
    Private FaceFont As String = "Arial"
    Private SizeFont As Integer = 9
    ''' <summary>
    ''' Set in Load and joined with image names in DisplayView.
    ''' </summary>
    Private PicturesDir As String = ""
    ''' <summary>
    ''' Index of the checked font menu item, always SizeFont - 7 once set.
    ''' </summary>
    Private SelectedFont As Integer = 0
    Dim objQuestion As Question
    ''' <summary>
    ''' Bitmaps loaded by DisplayView, disposed by ReleaseJunkImages.
    ''' </summary>
    Private ArrayOfJunkImages As ArrayList = New ArrayList
    ''' <summary>
    ''' Set by the constructor; it controls what DisplayView, the toolbar and the highlights do.
    ''' </summary>
    Private IsReview As Boolean = False
    ''' <summary>
    ''' Set only by ShowAsReview and read when the form closes.
    ''' </summary>
    Private IsReviewFlag As Boolean = False


    ''' <summary>
    ''' Outside ShowAsReview, the page's controls and bitmaps are released and the form is disposed.
    ''' When the form is shown as a review, only DialogResult is set to Cancel, and the form is not
    ''' disposed here.
    ''' </summary>
    Private Sub TestView_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not Me.IsReviewFlag Then
            If Not objPanel Is Nothing Then
                ReleaseControlResources()
                ReleaseJunkImages()
                objPanel.Controls.Clear()
            End If
            Me.Dispose()
        Else
            Me.DialogResult = DialogResult.Cancel
        End If

    End Sub


    Private Sub MenuFont_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFont.Popup

    End Sub

    ''' <summary>
    ''' The flag is set before ShowDialog, so closing the dialog takes the review branch of
    ''' TestView_Closing.
    ''' </summary>
    Public Sub ShowAsReview()
        Me.IsReviewFlag = True
        Me.ShowDialog()

    End Sub

    ''' <summary>
    ''' Called by DisplayView and by closing, in both cases just before the panel's collection is
    ''' cleared.
    ''' </summary>
    Private Sub ReleaseControlResources()
        Dim tmpObject As Control
        ' Disposes each control, going through a copy because a disposed control leaves the
        ' collection. The caller clears the collection afterwards.
        For Each tmpObject In New ArrayList(Me.objPanel.Controls)
            If tmpObject IsNot Nothing Then
                tmpObject.Dispose()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Disposes every bitmap DisplayView loaded. The picture boxes showing them are disposed by
    ''' ReleaseControlResources in the same sequence.
    ''' </summary>
    Private Sub ReleaseJunkImages()
        Dim tmpObject As Image
        For Each tmpObject In ArrayOfJunkImages
            If tmpObject IsNot Nothing Then
                tmpObject.Dispose()
            End If
        Next
    End Sub


End Class
