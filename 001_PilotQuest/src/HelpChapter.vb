''' <summary>
''' Shows a help dialog in one of two modes that share one panel: a contents list of chapters, or
''' one chapter with its topics. The constructor sets the mode flag and form ID. Help_Load fetches
''' the data and fonts through Common.objDAL, then calls DisplayView, which rebuilds the panel with
''' controls placed by a ViewProcessor and adds a vertical scroll bar when the processor reports
''' overflow. Clicking a chapter link switches to topic mode and reloads, clicking a topic link
''' opens a TopicView, and the menu item returns to the chapter list. The web link starts a separate
''' native process through coredll.
''' </summary>
Public Class HelpChapter

#Region "Declarations"
    ''' <summary>
    ''' Reused across reloads: DisplayView clears its controls instead of creating a new panel, and
    ''' the scroll bar moves it by changing its Top.
    ''' </summary>
    Private objPanel As Panel
    Private objScrollBar As VScrollBar
    ''' <summary>
    ''' Topics of the current chapter, filled only in topic mode; if it is Nothing there,
    ''' DisplayView renders nothing and returns False.
    ''' </summary>
    Private objTopicsArray As New ArrayList
    Private objChaptersArray As New ArrayList
    ''' <summary>
    ''' Starts as an empty chapter so the topic heading always has an object to read; if GetChapter
    ''' throws, the previous value stays in place.
    ''' </summary>
    Private objChapter As New objHelpChapter

    Private _FormID As String
    ''' <summary>
    ''' -1 until a chapter is known; a form-specific load then takes the chapter from the first
    ''' topic returned, and a chapter link click sets it to that chapter's ID.
    ''' </summary>
    Private _Chapter As Integer
    ''' <summary>
    ''' True shows the chapter contents list, False shows one chapter's topics; the chapter link and
    ''' the menu item flip it before reloading.
    ''' </summary>
    Private _HelpFlag As Boolean
    ''' <summary>
    ''' These defaults stay in use when reading the font settings fails in Help_Load.
    ''' </summary>
    Private FaceFont As String = "Arial"
    Private SizeFont As Integer = 9
#End Region

#Region "DllImportInfo for Execute"
    ''' <summary>
    ''' Sequential layout keeps the four fields in declared order for the native call; being a class
    ''' with blittable fields, it is passed as a pointer, so the handles and IDs the call writes can
    ''' be read back.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> Public Class ProcessInfo
        Public Process As Integer
        Public Thread As Integer
        Public ProcessID As Integer
        Public ThreadID As Integer
    End Class

    ''' <summary>
    ''' Native process launcher used only by the web link handler to start a separate process.
    ''' </summary>
    Public Declare Function CreateProcess _
            Lib "coredll.Dll" (ByVal strImageName _
                                As String, _
                                ByVal strCmdLine As String, _
                                ByVal pProcessAttributes As IntPtr, _
                                ByVal pThreadAttributes As IntPtr, _
                                ByVal bInheritsHandle As Int32, _
                                ByVal dwCreationFlags As Int32, _
                                ByVal pEnvironment As IntPtr, _
                                ByVal pCurrentDir As IntPtr, _
                                ByVal bArray() As Byte, _
                                ByVal oProc As ProcessInfo) _
                                    As Integer
    ''' <summary>
    ''' Releases one handle taken from ProcessInfo; closing it does not stop the started process.
    ''' </summary>
    Public Declare Function CloseHandle Lib "coredll.Dll" (ByVal hObject As Integer) As Integer

#End Region

#Region "Help Structure"
    ''' <summary>
    ''' HelpFlag True opens on the chapter list; False opens on the topics for FormID, with the
    ''' chapter still unknown.
    ''' </summary>
    Public Sub New(ByVal FormID As String, ByVal HelpFlag As Boolean)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Text = Common.AppHeaderName
        _Chapter = -1
        _FormID = FormID
        _HelpFlag = HelpFlag
        If _HelpFlag = True Then
            'You cannot go to the main menu, you just jump to the chapters menu
            'so you disable the option
            MenuItem1.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Also called directly with Nothing arguments by the link and menu handlers to reload after
    ''' the mode changes, so it must not use sender or e.
    ''' </summary>
    Private Sub Help_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            If _HelpFlag = False Then
                ' With FormID "All" the chapter passed in is kept; otherwise the chapter of the
                ' first returned topic replaces it, so a form opens on its own chapter even while
                ' _Chapter is -1.
                objTopicsArray = Common.objDAL.GetHelpTopics(_Chapter, _FormID)
                If _FormID <> "All" Then
                    If objTopicsArray.Count > 0 Then
                        Dim obj As ObjTopic
                        obj = objTopicsArray.Item(0)
                        _Chapter = obj.Chapter
                    End If
                End If
                ' The topic view's heading and description lines come from this chapter.
                objChapter = Common.objDAL.GetChapter(_Chapter)
            Else
                objChaptersArray = Common.objDAL.GetChapters()
            End If
        Catch ex As Exception
            ' Display still runs after a failure, using whatever arrays and chapter the fields
            ' already hold.
            MsgBox("Help structure cannot be processed!")
            Cursor.Current = Cursors.Default
        End Try
        ' Fonts are read in their own Try so a font failure neither hides the data error above nor
        ' stops the display.
        Try
            FaceFont = Common.objDAL.GetFaceFont()
            SizeFont = Common.objDAL.GetSizeFont()
        Catch ex As Exception
            MessageBox.Show("Test: Error reading fonts!", Common.AppHeaderName)
        End Try

        ' False only means the array for the current mode is Nothing; an empty array still renders
        ' its headings.
        If (DisplayView() = False) Then
            MessageBox.Show("Help page cannot be displayed!", Common.AppHeaderName)
        End If

        Cursor.Current = Cursors.Default

    End Sub

#End Region

#Region "Help Display"
    ''' <summary>
    ''' Rebuilds the panel from scratch for the current mode and returns whether anything was shown.
    ''' Every control reads its Location from the processor before ComputeControlSize is called for
    ''' it; keep that order when adding controls, along with the Spacer and LineFeed calls placed
    ''' between them.
    ''' </summary>
    Private Function DisplayView() As Boolean
        Dim count As Integer

        Dim objRectangle As Rectangle = Me.ClientRectangle
        Dim YIndent As Integer = 0
        count = 0
        ' Clearing the old controls and resetting Top to 0 removes any scroll offset left from the
        ' previous view before the new layout starts.
        If Not objPanel Is Nothing Then
            objPanel.Controls.Clear()
            objPanel.Top = 0
        End If


        ' The old scroll bar comes off the form here and is added back below only if the new
        ' content still overflows.
        If Not objScrollBar Is Nothing Then
            Me.Controls.Remove(objScrollBar)
        End If


        If _HelpFlag = True Then
            If Not objChaptersArray Is Nothing Then
                Dim processor As New ViewProcessor("T1", Me.ClientRectangle, YIndent)
                Dim objChapter1 As objHelpChapter
                If objPanel Is Nothing Then
                    objPanel = New Panel
                End If
                'Overview
                Dim objLabelChapters As New CustomBox
                With objLabelChapters
                    .Text = "Pilot Quest 1.0 Help"
                    .Font = New Font(FaceFont, SizeFont + 2, FontStyle.Bold)
                    .ForeColor = Color.Blue
                    .Location = processor.TCurrentControlLocation
                    .Size = processor.ComputeControlSize(objLabelChapters, "Overview")
                    .Refresh()
                End With
                objPanel.Controls.Add(objLabelChapters)

                processor.ComputeControlSize(10, "Spacer")

                Dim LabelContents As New CustomBox
                With LabelContents
                    .Text = "Contents"
                    .Font = New Font(FaceFont, SizeFont + 1, FontStyle.Bold)
                    .ForeColor = Color.Black
                    .Location = processor.TCurrentControlLocation
                    .Size = processor.ComputeControlSize(LabelContents, "Overview")
                    .Refresh()
                End With
                objPanel.Controls.Add(LabelContents)

                Dim LabelTopLine As New CustomBox
                With LabelTopLine
                    .Text = "___________________________"
                    .Font = New Font(FaceFont, 9, FontStyle.Bold)
                    .ForeColor = Color.Black
                    .Location = processor.TCurrentControlLocation
                    .Size = processor.ComputeControlSize(LabelTopLine, "Overview")
                    .Refresh()
                End With
                objPanel.Controls.Add(LabelTopLine)

                processor.ComputeControlSize(2, "Spacer")

                ' The visible number is the chapter's position (1, 2, 3...), but the link ID holds
                ' its ChapterID, which LabelTopic_Clicked loads; the two can differ.
                For Each objChapter1 In objChaptersArray
                    count = count + 1
                    processor.ComputeControlSize(2, "Spacer")
                    Dim LabelChapter2 As New CLinkLabel
                    With LabelChapter2
                        .ID = objChapter1.ChapterID
                        .CText = count.ToString() + " - " + Trim(objChapter1.Title)
                        ' Text and font are set on the processor before ComputeControlSize is
                        ' called with the text length and "CLink".
                        processor._Text = .CText
                        .CFont = New Font(FaceFont, SizeFont, FontStyle.Underline)
                        processor.TFont() = .CFont
                        .CForeColor = Color.Blue
                        .Location = processor.TCurrentControlLocation
                        .CSize = processor.ComputeControlSize(.CText().Length, "CLink")
                        .Refresh()
                    End With
                    ' Removing before adding keeps a single Click subscription on each link.
                    RemoveHandler LabelChapter2.Click, AddressOf LabelTopic_Clicked
                    AddHandler LabelChapter2.Click, AddressOf LabelTopic_Clicked
                    objPanel.Controls.Add(LabelChapter2)
                Next
                processor.LineFeed()

                Dim LabelBottomLine As New CustomBox
                With LabelBottomLine
                    .Text = "___________________________"
                    .Font = New Font(FaceFont, 9, FontStyle.Bold)
                    .ForeColor = Color.Black
                    .Location = processor.TCurrentControlLocation
                    .Size = processor.ComputeControlSize(LabelBottomLine, "Overview")
                    .Refresh()
                End With
                objPanel.Controls.Add(LabelBottomLine)

                Dim LabelCopyright As New CustomBox
                With LabelCopyright
                    .Text = vbCrLf + "Copyright " + Chr(169) + " 2005 Example Software Corporation." + vbCrLf + "All rights reserved."
                    .ForeColor = Color.Black
                    .Font = New Font(FaceFont, 7, FontStyle.Regular)
                    .Location = processor.TCurrentControlLocation
                    .Size = processor.ComputeControlSize(LabelCopyright, "Text")
                    .Refresh()
                End With
                processor.LineFeed()
                objPanel.Controls.Add(LabelCopyright)

                Dim LabelEmail As New CustomBox
                With LabelEmail
                    .Text = "Email: support@vendor.example"
                    .Font = New Font(FaceFont, 7, FontStyle.Regular)
                    .ForeColor = Color.Black
                    .Location = processor.TCurrentControlLocation
                    .Size = processor.ComputeControlSize(LabelEmail, "Text")
                    .Refresh()
                End With
                objPanel.Controls.Add(LabelEmail)

                processor.LineFeed()
                Dim LabelWebLink As New CLinkLabel
                With LabelWebLink
                    .CText = "www.vendor.example"
                    .CFont = New Font(FaceFont, 7, FontStyle.Underline)
                    processor.TFont() = .CFont
                    processor._Text = .CText
                    .CForeColor = Color.Blue
                    ' The web link is shifted 34 pixels right of the processor's current position;
                    ' other controls use the position unchanged.
                    .Location = New Point(processor.TCurrentControlLocation.X + 34, processor.TCurrentControlLocation.Y)
                    .CSize = processor.ComputeControlSize(.CText.Length, "CLink")
                    .Refresh()
                End With
                RemoveHandler LabelWebLink.Click, AddressOf LabelWebLink_Clicked
                AddHandler LabelWebLink.Click, AddressOf LabelWebLink_Clicked
                objPanel.Controls.Add(LabelWebLink)


                'Set the panels size & add to the Form  
                objPanel.Size = processor.TPanelSize
                ' The same panel object is added on every reload after its controls were cleared
                ' above.
                Me.Controls.Add(objPanel)
                'Bring the Panel in front   
                objPanel.Show()
                'If the screen shoot  is bigger then the Window edit box with scroolbar's
                If processor.ScrollBar() = True Then
                    If Not objScrollBar Is Nothing Then
                    Else
                        objScrollBar = New VScrollBar
                    End If
                    ' Value 0 matches the panel Top reset to 0 at the start, so a rebuilt view
                    ' opens at its top.
                    objScrollBar.Value = 0
                    objScrollBar.Height = objRectangle.Height
                    objScrollBar.Top = YIndent
                    objScrollBar.Left = objPanel.Size.Width
                    objScrollBar.Minimum = 0
                    ' Panel height plus 60 minus the visible height: a 400 pixel panel in a 268
                    ' pixel client area gives a Maximum of 192.
                    objScrollBar.Maximum = objPanel.Height + 60 - Me.ClientSize.Height
                    objScrollBar.SmallChange = 10
                    objScrollBar.LargeChange = 50
                    ' The scroll bar object is reused across reloads, so removing first keeps one
                    ' ValueChanged handler instead of adding another each time.
                    RemoveHandler objScrollBar.ValueChanged, AddressOf VScrollBar_ValueChanged
                    AddHandler objScrollBar.ValueChanged, AddressOf VScrollBar_ValueChanged
                    Me.Controls.Add(objScrollBar)
                End If
                Return True
            Else
                Return False
            End If
        Else
            If Not objTopicsArray Is Nothing Then
                Dim processor As New ViewProcessor("T1", Me.ClientRectangle, YIndent)
                Dim objTopic As ObjTopic
                If objPanel Is Nothing Then
                    objPanel = New Panel
                End If
                Dim objLabelChapters As New CustomBox
                With objLabelChapters
                    ' The heading shows the chapter's stored ID, whereas the contents list
                    ' numbered chapters by position.
                    .Text = objChapter.ChapterID.ToString + " - " + objChapter.Title
                    .Font = New Font(FaceFont, SizeFont + 1, FontStyle.Bold)
                    .ForeColor = Color.Blue
                    .Location = processor.TCurrentControlLocation
                    .Size = processor.ComputeControlSize(objLabelChapters, "Overview")
                    .Refresh()
                End With
                objPanel.Controls.Add(objLabelChapters)

                Dim objLabelObjective As New CustomBox
                With objLabelObjective
                    .Text = objChapter.Description
                    .Font = New Font(FaceFont, SizeFont, FontStyle.Regular)
                    .ForeColor = Color.Black
                    .Location = processor.TCurrentControlLocation
                    .Size = processor.ComputeControlSize(objLabelObjective, "Overview")
                    .Refresh()
                End With
                objPanel.Controls.Add(objLabelObjective)
                ' With no topics, only the chapter title and description are shown, without rules
                ' or links.
                If objTopicsArray.Count <> 0 Then
                    Dim LabelTopLine As New CustomBox
                    With LabelTopLine
                        .Text = "___________________________"
                        .Font = New Font(FaceFont, 9, FontStyle.Bold)
                        .ForeColor = Color.Black
                        .Location = processor.TCurrentControlLocation
                        .Size = processor.ComputeControlSize(LabelTopLine, "Overview")
                        .Refresh()
                    End With
                    objPanel.Controls.Add(LabelTopLine)
                    processor.ComputeControlSize(2, "Spacer")
                    For Each objTopic In objTopicsArray
                        count = count + 1
                        processor.ComputeControlSize(2, "Spacer")
                        Dim objLinkLabel As New CLinkLabel
                        With objLinkLabel
                            ' The topic link ID is its 1-based position in the list, not a stored
                            ' key; TopicView receives it together with the chapter and form ID.
                            .ID = count
                            .CText = count.ToString() + ". " + Trim(objTopic.Topic)
                            processor._Text = .CText
                            .CFont = New Font(FaceFont, SizeFont, FontStyle.Underline)
                            processor.TFont() = .CFont
                            .CForeColor = Color.Blue
                            .Location = processor.TCurrentControlLocation
                            .CSize = processor.ComputeControlSize(.CText().Length, "CLink")
                            .Refresh()
                        End With
                        RemoveHandler objLinkLabel.Click, AddressOf LabelTopic_Clicked
                        AddHandler objLinkLabel.Click, AddressOf LabelTopic_Clicked
                        objPanel.Controls.Add(objLinkLabel)

                    Next

                    processor.LineFeed()
                    Dim LabelBottomLine As New CustomBox
                    With LabelBottomLine
                        .Text = "___________________________"
                        .Font = New Font(FaceFont, 9, FontStyle.Bold)
                        .ForeColor = Color.Black
                        .Location = processor.TCurrentControlLocation
                        .Size = processor.ComputeControlSize(LabelBottomLine, "Overview")
                        .Refresh()
                    End With
                    objPanel.Controls.Add(LabelBottomLine)
                End If


                'Set the panels size & add to the Form  
                objPanel.Size = processor.TPanelSize
                Me.Controls.Add(objPanel)
                'Bring the Panel in front   
                objPanel.Show()
                'If the screen shoot  is bigger then the Window edit box with scroolbar's
                If processor.ScrollBar() = True Then
                    If Not objScrollBar Is Nothing Then
                    Else
                        objScrollBar = New VScrollBar
                    End If
                    objScrollBar.Value = 0
                    objScrollBar.Height = objRectangle.Height
                    objScrollBar.Top = YIndent
                    objScrollBar.Left = objPanel.Size.Width
                    objScrollBar.Minimum = 0
                    objScrollBar.Maximum = objPanel.Height + 60 - Me.ClientSize.Height
                    objScrollBar.SmallChange = 10
                    objScrollBar.LargeChange = 50
                    RemoveHandler objScrollBar.ValueChanged, AddressOf VScrollBar_ValueChanged
                    AddHandler objScrollBar.ValueChanged, AddressOf VScrollBar_ValueChanged
                    Me.Controls.Add(objScrollBar)
                End If

                Return True
            Else
                Return False
            End If
        End If
    End Function
#End Region

#Region "Common Events"
    Private Sub LabelTopic_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        ' In chapter-list mode the sender is a chapter link; otherwise it is a topic link.
        If _HelpFlag = True Then
            Dim objLinkLabel As CLinkLabel
            objLinkLabel = sender
            ' Switches to topic mode for the clicked chapter. _FormID is left unchanged, so unless
            ' it is "All", Help_Load replaces this chapter with the chapter of the first topic
            ' returned.
            _Chapter = CType(objLinkLabel.ID, Integer)
            _HelpFlag = False
            ' Re-enabled because the user can now go back to the chapter list.
            MenuItem1.Enabled = True
            Help_Load(Nothing, Nothing)

        Else
            Dim objTopicLabel As CLinkLabel
            objTopicLabel = sender
            ' The topic view gets the link's position number, the current chapter and the form ID,
            ' and is shown over this form.
            Dim objViewer As New TopicView(CType(objTopicLabel.ID, Integer), _Chapter, _FormID)
            objViewer.ShowTopic(Me)
        End If
    End Sub

    Private Sub LabelWebLink_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim objLinkLabel As CLinkLabel
        objLinkLabel = sender
        Dim pi As New ProcessInfo()

        ' The link's own text becomes the command line passed to the started process.
        Dim strURL As String = objLinkLabel.CText()
        CreateProcess("iexplore.exe", strURL, IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, New Byte(128) {}, pi)
        ' Both handles are closed right after the launch, since nothing here waits on or controls
        ' the process.
        CloseHandle(pi.Process)
        CloseHandle(pi.Thread)
        objLinkLabel.CText() = strURL

    End Sub


#End Region

#Region "Methods"
    Private Sub VScrollBar_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Value 0 puts the panel top at 5 and each unit moves it one pixel up; at Value 192 the
        ' top is -187.
        objPanel.Top = -objScrollBar.Value + 5
    End Sub

    Public Function ShowHelpChapter()

        ' Modal: returns only after the dialog closes.
        Me.ShowDialog()
    End Function
#End Region

#Region "Close Button"
    Private Sub HelpChapter_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Every close reports Cancel to whoever called ShowDialog.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        ' "All" makes Help_Load keep the chapter the user clicks next instead of replacing it with
        ' the first topic's chapter; the menu item is disabled while the chapter list is already
        ' showing.
        _FormID = "All"
        _HelpFlag = True
        MenuItem1.Enabled = False
        Help_Load(Nothing, Nothing)
    End Sub
#End Region


End Class
