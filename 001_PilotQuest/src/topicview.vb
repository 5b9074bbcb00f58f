' A help dialog that pages through the topics of one chapter and form, showing one topic at a
' time. The constructor loads the previous and next toolbar images. Load then reads the fonts and
' topics through objDAL. DisplayView rebuilds a panel with a numbered title box and a content box
' for the topic at _SelectedID, adding a scroll bar when the layout processor asks for one. The
' toolbar handler moves _SelectedID and redisplays, and the form closes itself if no topic exists
' at the starting index.
Imports System.IO
Public Class TopicView

    Public Sub New(ByVal ID As Int32, ByVal Chapter As Int32, ByVal FormID As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.Text = AppHeaderName
        ' The caller's ID is 1-based and the stored index is 0-based, so ID 3 selects _Topics(2).
        Me._SelectedID = ID - 1
        Me._FormID = FormID
        Me._Chapter = Chapter

        Dim objImageFile As New ArrayList
        Dim strImgFile As String
        Dim strFileName As String
        Dim itmImage As Image

        Try

            objImageFile.Add("hl_prev1.gif")
            objImageFile.Add("hl_next1.gif")

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        For Each strImgFile In objImageFile
            strFileName = strBaseAImgPath & strImgFile
            ' A missing file is skipped and the later images move down: without hl_prev1.gif,
            ' hl_next1.gif becomes index 0, the index DisplayView gives the previous button.
            If File.Exists(strFileName) Then
                If Not itmImage Is Nothing Then
                    itmImage.Dispose()
                End If
                itmImage = New Bitmap(IO.Path.GetFullPath(strFileName))
                Try
                    Me.imlToolBarViewTopic.Images.Add(New Bitmap(itmImage)) ' a copy: Mono's ImageList reads the image only when drawn, after the loop disposed it
                Catch
                End Try
            End If
        Next

    End Sub

    Dim _SelectedID As Int32
    Dim _FormID As String
    Dim _Chapter As Int32
    Dim _FirstIndex, _LastIndex As Int32
    Dim _Topics As New ArrayList
    Dim objTopicRecord As New ObjTopic
    Dim FaceFont As String = "Arial"
    Dim SizeFont As Int32 = 9
    Dim objPanel As Panel
    Dim objScrollBar As VScrollBar
    Dim intScrollBarPosition As Int32 = 0

#Region " Tool Bar Handler "

    Private Sub TBHelp_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles TBHelp.ButtonClick
        ' Index 0 steps back and index 1 steps forward, each kept within 0 to _LastIndex; any
        ' other button only redisplays the current topic.
        Select Case TBHelp.Buttons.IndexOf(e.Button)
            Case 0 'Back'
                If _SelectedID > 0 Then
                    _SelectedID -= 1
                End If
            Case 1 'Next'
                If _SelectedID < _LastIndex Then
                    _SelectedID += 1
                End If
        End Select
        Try
            DisplayView()
        Catch ex As Exception
            MsgBox("Help View cannot be displayed!" & "/" & ex.Message)
        End Try
    End Sub

#End Region

    Friend Function DisplayView() As Boolean
        Dim ClientRect As Rectangle = Me.ClientRectangle
        Dim offset As Int32 = 0
        objTopicRecord = Nothing

        ' With no entry at _SelectedID (an empty list, or an ID past the end) the record stays
        ' Nothing and the view is not displayed.
        If _SelectedID < _Topics.Count Then objTopicRecord = CType(_Topics(_SelectedID), ObjTopic)
        SetToolBar()

        If Not objPanel Is Nothing Then
            ' The panel and scroll bar are reused between calls, so the old boxes are removed and
            ' the panel is moved back to the top before the new topic is laid out.
            objPanel.Controls.Clear()
            objPanel.Top = 0
        End If

        If Not objScrollBar Is Nothing Then
            Me.Controls.Remove(objScrollBar)
        End If

        If objTopicRecord Is Nothing = False Then

            'Create a View Processor object.
            Dim objProcessor As New ViewProcessor("T1", Me.ClientRectangle, offset)

            'Declare controls
            Dim objContentBox, objTitleBox As CustomBox
            If objPanel Is Nothing Then
                objPanel = New Panel
            End If

            ' Controls are placed in call order: each box reads TCurrentControlLocation before its
            ' own ComputeControlSize call, so reordering these steps changes the vertical layout.
            objProcessor.ComputeControlSize(10, "Spacer") 'compute y position

            'Overview
            objTitleBox = New CustomBox
            With objTitleBox
                ' The number shown is the 1-based position, so _SelectedID 2 gives "3. " before
                ' the topic name.
                .Text = (_SelectedID + 1).ToString & ". " & objTopicRecord.Topic
                .Font = New Font(FaceFont, SizeFont, FontStyle.Bold)
                .ForeColor = Color.Blue
                .Location = objProcessor.TCurrentControlLocation
                .Size = objProcessor.ComputeControlSize(objTitleBox, "Overview")
                .Refresh()
            End With

            objPanel.Controls.Add(objTitleBox)


            objProcessor.ComputeControlSize(10, "Spacer") 'compute y position
            objContentBox = New CustomBox
            With objContentBox
                .Text = objTopicRecord.Content
                .Font = New Font(FaceFont, SizeFont, FontStyle.Regular)
                .Location = objProcessor.TCurrentControlLocation
                .Size = objProcessor.ComputeControlSize(objContentBox, "Overview")
                .Refresh()
            End With

            objPanel.Controls.Add(objContentBox)

            objPanel.Size = objProcessor.TPanelSize
            Me.Controls.Add(objPanel)
            objPanel.Show()
            If objProcessor.ScrollBar Then
                If objScrollBar Is Nothing Then
                    objScrollBar = New VScrollBar
                End If
                objScrollBar.Value = 0
                objScrollBar.Height = ClientRect.Height
                objScrollBar.Top = offset
                objScrollBar.Left = objPanel.Size.Width
                objScrollBar.Minimum = 0
                ' The range is the panel height plus a 60-pixel margin minus the visible height: a
                ' 500-pixel panel in a 300-pixel client gives a maximum of 260.
                objScrollBar.Maximum = objPanel.Height + 60 - Me.ClientSize.Height
                objScrollBar.SmallChange = 10
                objScrollBar.LargeChange = 50
                ' Removing the handler before adding it keeps a reused scroll bar from running the
                ' handler more than once per change after several redisplays.
                RemoveHandler objScrollBar.ValueChanged, AddressOf VScrollBar_ValueChanged
                AddHandler objScrollBar.ValueChanged, AddressOf VScrollBar_ValueChanged
                Me.Controls.Add(objScrollBar)
                ' intScrollBarPosition is only ever 0 in this class, so each topic starts scrolled
                ' to the top.
                objPanel.Top = intScrollBarPosition
            End If

            TBHelp.ImageList = imlToolBarViewTopic
            TBHPreviousTopic.ImageIndex = 0
            TBHNextTopic.ImageIndex = 1
            Return True
        Else
            TBHelp.ImageList = imlToolBarViewTopic
            TBHPreviousTopic.ImageIndex = 0
            TBHNextTopic.ImageIndex = 1
            Return False
        End If
    End Function

    Public Sub SetToolBar()
        Select Case _SelectedID
            ' Select Case takes the first matching case, so with a single topic (_FirstIndex =
            ' _LastIndex = 0) this branch disables both buttons.
            Case _FirstIndex
                TBHPreviousTopic.Enabled = False
                If _FirstIndex = _LastIndex Then
                    TBHNextTopic.Enabled = False
                Else
                    TBHNextTopic.Enabled = True
                End If
            Case _LastIndex
                TBHPreviousTopic.Enabled = True
                TBHNextTopic.Enabled = False
            Case Else
                TBHPreviousTopic.Enabled = True
                TBHNextTopic.Enabled = True
        End Select
    End Sub

    Private Sub VScrollBar_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The panel moves up by the scroll value, with a 5-pixel top margin: a value of 100 puts
        ' the panel's top at -95.
        objPanel.Top = -objScrollBar.Value + 5
    End Sub

    Private Sub TopicView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            ' If either read fails, the fields keep what was set before the failure, which starts
            ' as Arial and 9.
            FaceFont = objDAL.GetFaceFont
            SizeFont = objDAL.GetSizeFont

        Catch ex As Exception

            MessageBox.Show("Test: Error reading fonts!", AppHeaderName)

        End Try

        _Topics = objDAL.GetHelpTopics(_Chapter, _FormID)
        _FirstIndex = 0
        ' An empty result makes _LastIndex -1; DisplayView then finds no record and returns False.
        _LastIndex = _Topics.Count - 1

        If DisplayView() Then

        Else
            Me.Close()
        End If

    End Sub

    Public Sub ShowTopic(ByVal parentForm As HelpChapter)
        ShowDialog()
    End Sub

    Private Sub TopicView_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        ' Every close sets the result to Cancel.
        DialogResult = System.Windows.Forms.DialogResult.Cancel

    End Sub

    Private Sub MenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Me.Close()
    End Sub
End Class
