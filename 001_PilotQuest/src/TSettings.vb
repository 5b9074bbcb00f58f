''' <summary>
''' Settings dialog whose tabs edit the font layout, the user list and default user, the saved
''' settings of each test, and each user's stored test history, plus an Admin page that appears only
''' when no database exists. Switching tabs drives all loading: tbcSettings_SelectedIndexChanged
''' calls LoadLayout, LoadUsers, LoadTests or LoadReviews by tab index, and each of these reads
''' through objDAL or the shared _objApp lists and rebinds its own controls. The Users tab has no
''' mode field; which of btnUadd and btnUupdate is disabled tells btnUsave_Click whether to add or
''' update a user. IDNameArray is shared by the Users and Reviews tabs, and each tab refills it on
''' entry before its handlers search it. ShowTSettings opens the form modally, and the SelectUser
''' flag makes it open on the Users tab and close once a user is selected.
''' </summary>
Public Class TSettings
    ''' <summary>
    ''' Test picked in cmbTests; reassigned on each selection and again on save, so it always
    ''' reflects the current combo item.
    ''' </summary>
    Dim _obj_Test As Test
    ''' <summary>
    ''' The Users tab fills this from _objApp.Users, and the Reviews tab replaces it with the same
    ''' users headed by a "0" placeholder; the user handlers search whichever list was loaded last
    ''' by comparing SelectedValue to UserID as strings.
    ''' </summary>
    Dim IDNameArray As ArrayList ' questions (ID, "ID Name")
    ''' <summary>
    ''' Default user as last read from objDAL; compared with the list selection to decide whether
    ''' "Set as default" is enabled.
    ''' </summary>
    Dim DefaultIDname As IDName
    ''' <summary>
    ''' History records of the user chosen in cmbRUsers; the delete buttons treat Nothing or an
    ''' empty list as nothing to delete.
    ''' </summary>
    Dim objTestsArray As ArrayList
    Dim dgArray As ArrayList
    ''' <summary>
    ''' Table behind dgReviews, built by LoadReviews and refilled by FillReviewsList, which writes
    ''' its five columns by position.
    ''' </summary>
    Dim dt As DataTable

    Const PilotQuestDBXML As String = "PilotQuest.xml"
    Const TARGETFOLDER As String = "\My Documents\PilotQuest\"   'Documents
    Const APPDATAFOLDER As String = "\Program Files\PilotQuest\"    'Documents

    ''' <summary>
    ''' Folder of the running assembly with a trailing backslash, set by moveDBXmlFile.
    ''' </summary>
    Dim CurrentFolder As String
    ''' <summary>
    ''' Form that opened this dialog, stored by ShowTSettings.
    ''' </summary>
    Private oldform As BaseUIObject

#Region "#Strings"

    Private topLLabel, topLLine, topULabel, topULine, _
    topRLabel, topRLine, topALabel, topALine As CustomBox

#End Region

    ''' <summary>
    ''' RID of each grid row, in the same order as the rows of dt, so a grid row index picks the
    ''' record to delete.
    ''' </summary>
    Dim RIDs As ArrayList

    ''' <summary>
    ''' Designer controls must exist before InitializeComponentPanel adds the custom buttons and
    ''' headers to their tab pages.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Text = AppHeaderName

        'Initialize Panel components
        InitializeComponentPanel()

        ' The help image is added only if the file exists, and ToolBarBtnHelp uses index 0, so it
        ' relies on this being the first image in ImageList1.
        Dim imgPath As String = strBaseAImgPath & "help_bt.jpg"
        Dim objImage As Image
        If System.IO.File.Exists(imgPath) Then
            If Not objImage Is Nothing Then
                objImage.Dispose()
            End If
            objImage = New Bitmap(IO.Path.GetFullPath(imgPath))
            ImageList1.Images.Add(objImage)
        End If

        ' Assigns the image list to the toolbar
        ToolBar1.ImageList = ImageList1
        ' Assigns an image from the image list and text to this button
        ToolBarBtnHelp.ImageIndex = 0

    End Sub

    Private Sub InitializeComponentPanel()

        Me.btnLSave = New CustomButton("Save", CustomButton.bg69x19, System.Drawing.Color.Black)
        Me.btnUselect = New CustomButton("Select", CustomButton.bg69x19, System.Drawing.Color.Black)
        Me.btnUdefault = New CustomButton("Set as default", CustomButton.bg100x19, System.Drawing.Color.Black)
        Me.btnUsave = New CustomButton("Save", CustomButton.bg69x19, System.Drawing.Color.Black)
        Me.btnUupdate = New CustomButton("Update", CustomButton.bg69x19, System.Drawing.Color.Black)
        Me.btnUremove = New CustomButton("Delete", CustomButton.bg69x19, System.Drawing.Color.Black)
        Me.btnUadd = New CustomButton("Add", CustomButton.bg69x19, System.Drawing.Color.Black)
        Me.btnTSave = New CustomButton("Save", CustomButton.bg69x19, System.Drawing.Color.Black)
        Me.btnRDelete = New CustomButton("Delete Record", CustomButton.bg100x19, System.Drawing.Color.Black)
        Me.btnUpdateDB = New CustomButton("Update Database", CustomButton.bg100x19, System.Drawing.Color.Black)
        Me.btnRDeleteAll = New CustomButton("Delete All", CustomButton.bg100x19, System.Drawing.Color.Black)

        '----------------------btnLSave--------------------------------------
        btnLSave.Location = New System.Drawing.Point(136, 192)
        btnLSave.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        btnLSave.Size = New System.Drawing.Size(69, 19)

        '----------------------btnUselect------------------------------------
        btnUselect.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        btnUselect.Location = New System.Drawing.Point(165, 151)
        btnUselect.Size = New System.Drawing.Size(69, 19)

        '----------------------btnUsave---------------------------------------
        btnUsave.Enabled = False
        btnUsave.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        btnUsave.Location = New System.Drawing.Point(165, 56)
        btnUsave.Size = New System.Drawing.Size(69, 19)

        '----------------------btnUupdate---------------------------------------
        btnUupdate.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        btnUupdate.Location = New System.Drawing.Point(165, 217)
        btnUupdate.Size = New System.Drawing.Size(69, 19)


        '----------------------btnUremove---------------------------------------
        btnUremove.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        btnUremove.Location = New System.Drawing.Point(165, 195)
        btnUremove.Size = New System.Drawing.Size(69, 19)


        '----------------------btnUadd---------------------------------------
        btnUadd.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        btnUadd.Location = New System.Drawing.Point(165, 173)
        btnUadd.Size = New System.Drawing.Size(69, 19)


        '----------------------btnUdefault------------------------------------------

        btnUdefault.Enabled = False
        btnUdefault.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        btnUdefault.Location = New System.Drawing.Point(134, 52)
        btnUdefault.Size = New System.Drawing.Size(100, 19)



        '----------------------btnTSave------------------------------------------------------
        btnTSave.Location = New System.Drawing.Point(136, 192)
        btnTSave.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        btnTSave.Size = New System.Drawing.Size(69, 19)

        '----------------------btnRDelete------------------------------------------------------
        btnRDelete.Location = New System.Drawing.Point(125, 208)
        btnRDelete.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        btnRDelete.Size = New System.Drawing.Size(100, 19)

        '----------------------btnRDeleteAll------------------------------------------------------
        btnRDeleteAll.Location = New System.Drawing.Point(19, 208)
        btnRDeleteAll.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        btnRDeleteAll.Size = New System.Drawing.Size(100, 19)

        '----------------------btnUpdateDB------------------------------------------------------
        btnUpdateDB.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        btnUpdateDB.Location = New System.Drawing.Point(56, 96)
        btnUpdateDB.Size = New System.Drawing.Size(100, 19)

        '----------------------------------------------------------------------------------
        '---------------------Layout Tab : btnLSave----------------------------
        '----------------------------------------------------------------------------------
        tpLayout.Controls.Add(btnLSave)

        '----------------------------------------------------------------------------------
        '---------------------TUSERS Tab : btnUselect----------------------------
        '----------------------------------------------------------------------------------
        tpUsers.Controls.Add(btnUselect)
        '----------------------------------------------------------------------------------
        '---------------------TUSERS Tab : btnUdefault----------------------------
        '----------------------------------------------------------------------------------
        tpUsers.Controls.Add(btnUdefault)

        '----------------------------------------------------------------------------------
        '---------------------TUSERS Tab : btnUupdate----------------------------
        '----------------------------------------------------------------------------------
        tpUsers.Controls.Add(btnUupdate)

        '----------------------------------------------------------------------------------
        '---------------------TUSERS Tab : btnUremove----------------------------
        '----------------------------------------------------------------------------------
        tpUsers.Controls.Add(btnUremove)

        '----------------------------------------------------------------------------------
        '---------------------TUSERS Tab : btnUadd----------------------------
        '----------------------------------------------------------------------------------
        tpUsers.Controls.Add(btnUadd)

        '----------------------------------------------------------------------------------
        '---------------------TUSERS Tab : btnUsave----------------------------
        '----------------------------------------------------------------------------------
        Panel1.Controls.Add(btnUsave)

        '----------------------------------------------------------------------------------
        '---------------------TTEST Tab : btnTSave----------------------------
        '----------------------------------------------------------------------------------
        tpTests.Controls.Add(btnTSave)

        '----------------------------------------------------------------------------------
        '---------------------TEST Tab : btnRDelete----------------------------
        '----------------------------------------------------------------------------------
        tpReviews.Controls.Add(btnRDelete)

        '----------------------------------------------------------------------------------
        '---------------------TEST Tab : btnRDeleteAll----------------------------
        '----------------------------------------------------------------------------------
        tpReviews.Controls.Add(btnRDeleteAll)

        '----------------------------------------------------------------------------------
        '---------------------ADMIN Tab : btnUpdateDB----------------------------
        '----------------------------------------------------------------------------------
        tpAdmin.Controls.Add(btnUpdateDB)


#Region "#ReviewsTab Strings"

        topRLabel = New CustomBox
        topRLabel.Text = "   Settings"
        topRLabel.Font = New System.Drawing.Font("Arial", 8.5!, System.Drawing.FontStyle.Bold)
        topRLabel.TextWidth = 250
        topRLabel.ForeColor = Color.DarkBlue
        topRLabel.Location = New System.Drawing.Point(0, 7)
        topRLabel.Size = New Size(250, topRLabel.TextHeight)
        topRLabel.Refresh()

        topRLine = New CustomBox
        topRLine.Text = "________________________________"
        topRLine.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        topRLine.TextWidth = 250
        topRLine.ForeColor = Color.Black
        topRLine.Location = New System.Drawing.Point(0, topRLabel.TextHeight - 2)
        topRLine.Size = New Size(250, 30)
        topRLine.Refresh()


#End Region

#Region "#TestsTab Strings"

        topALabel = New CustomBox
        topALabel.Text = "   Settings"
        topALabel.Font = New System.Drawing.Font("Arial", 8.5!, System.Drawing.FontStyle.Bold)
        topALabel.TextWidth = 250
        topALabel.ForeColor = Color.DarkBlue
        topALabel.Location = New System.Drawing.Point(0, 7)
        topALabel.Size = New Size(250, topALabel.TextHeight)
        topALabel.Refresh()

        topALine = New CustomBox
        topALine.Text = "________________________________"
        topALine.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        topALine.TextWidth = 250
        topALine.ForeColor = Color.Black
        topALine.Location = New System.Drawing.Point(0, topALabel.TextHeight - 2)
        topALine.Size = New Size(250, 30)
        topALine.Refresh()

#End Region

#Region "#UsersTab Strings"

        topULabel = New CustomBox
        topULabel.Text = "   Settings"
        topULabel.Font = New System.Drawing.Font("Arial", 8.5!, System.Drawing.FontStyle.Bold)
        topULabel.TextWidth = 250
        topULabel.ForeColor = Color.DarkBlue
        topULabel.Location = New System.Drawing.Point(0, 7)
        topULabel.Size = New Size(250, topULabel.TextHeight)
        topULabel.Refresh()

        topULine = New CustomBox
        topULine.Text = "________________________________"
        topULine.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        topULine.TextWidth = 250
        topULine.ForeColor = Color.Black
        topULine.Location = New System.Drawing.Point(0, topULabel.TextHeight - 2)
        topULine.Size = New Size(250, 30)
        topULine.Refresh()

#End Region

#Region "#LayoutTab Strings"

        topLLabel = New CustomBox
        topLLabel.Text = "   Settings"
        topLLabel.Font = New System.Drawing.Font("Arial", 8.5!, System.Drawing.FontStyle.Bold)
        topLLabel.TextWidth = 250
        topLLabel.ForeColor = Color.DarkBlue
        topLLabel.Location = New System.Drawing.Point(0, 7)
        topLLabel.Size = New Size(250, topLLabel.TextHeight)
        topLLabel.Refresh()

        topLLine = New CustomBox
        topLLine.Text = "________________________________"
        topLLine.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        topLLine.TextWidth = 250
        topLLine.ForeColor = Color.Black
        topLLine.Location = New System.Drawing.Point(0, topLLabel.TextHeight - 2)
        topLLine.Size = New Size(250, 30)
        topLLine.Refresh()

#End Region

        '----------------------------------------------------------------------------------
        '---------------------TTESTS Tab : topALabel----------------------------
        '----------------------------------------------------------------------------------

        Me.tpTests.Controls.Add(topALabel)
        Me.tpTests.Controls.Add(topALine)

        '----------------------------------------------------------------------------------
        '---------------------REVIEWS Tab : topRLabel----------------------------
        '----------------------------------------------------------------------------------

        Me.tpReviews.Controls.Add(topRLabel)
        Me.tpReviews.Controls.Add(topRLine)

        '---------------------------------------------------------------------------------
        '-----------------------------tpUsers: topULabel----------------------
        '--------------------------------------------------------------------------------
        Me.tpUsers.Controls.Add(topULabel)
        Me.tpUsers.Controls.Add(topULine)

        '------------------------------------------------------------------


        '---------------------------------------------------------------------------------
        '-----------------------------tpLayout: topLLabel----------------------
        '--------------------------------------------------------------------------------
        Me.tpLayout.Controls.Add(topLLabel)
        Me.tpLayout.Controls.Add(topLLine)

        '------------------------------------------------------------------


    End Sub

#Region "Tab General Page"

    ''' <summary>
    ''' CheckDBExistence runs first because it may add and select the Admin page instead of the
    ''' General tab.
    ''' </summary>
    Private Sub frmSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Check if there is no database and load tab Admin with specific instructions
        CheckDBExistence()
        ' The General tab is selected from the start, so SelectedIndexChanged does not load it.
        If Me.tbcSettings.SelectedIndex = 0 Then LoadLayout()

        'Verify the caller if different from "Admin" then show the Users tab
        If SelectUser = True Then
            ' Changing the index raises tbcSettings_SelectedIndexChanged, which loads the Users
            ' tab.
            Me.tbcSettings.SelectedIndex = 1
        End If

    End Sub

    ''' <summary>
    ''' Tab indices map as 0 layout, 1 users, 2 tests, 3 reviews; indices 4 and 5 load nothing.
    ''' </summary>
    Private Sub tbcSettings_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbcSettings.SelectedIndexChanged
        Select Case tbcSettings.SelectedIndex
            Case 0
                LoadLayout()

            Case 1
                LoadUsers()

            Case 2
                _objApp.Tests = Nothing
                LoadTests()
                ' The test fields stay disabled until a real test is chosen;
                ' cmbTests_SelectedIndexChanged enables them for any index above 0.
                Me.ckbDisplayImgs.Enabled = False
                Me.cmbPercentage.Enabled = False
                Me.cmbTimerValue.Enabled = False

            Case 3
                LoadReviews()

            Case 4

            Case 5

        End Select
    End Sub
#End Region

#Region "Tab Tests Page"

    ''' <summary>
    ''' Rebuilds cmbTests from _objApp.Tests with a "Select Test" entry first.
    ''' </summary>
    Private Sub LoadTests()
        Dim objTestArray As ArrayList

        With Me.cmbTests
            ' The binding is removed before clearing because a WinForms combo's Items cannot be
            ' changed while a DataSource is set.
            .DataSource = Nothing
            .Items.Clear()
        End With

        Try
            ' A copy: the placeholder must not enter the shared list of tests.
            objTestArray = New ArrayList(_objApp.Tests)

            ' The placeholder has TestID "0" and sits at index 0, which every cmbTests handler
            ' skips by testing SelectedIndex > 0.
            objTestArray.Insert(0, New Test("0", "Select Test", "", "", True, 0, ""))

            With Me.cmbTests
                .DataSource = objTestArray
                .DisplayMember = "Description"
                .ValueMember = "TestID"
                .SelectedIndex = 0
            End With

        Catch ex As Exception
            ' On failure the combo is left empty and unbound.
            MessageBox.Show(ex.Message, AppHeaderName)
        Finally
            objTestArray = Nothing
        End Try

    End Sub
#End Region

#Region "#Tests PanelTab"

    ''' <summary>
    ''' Copies the chosen test's values into the three controls; the selections only change when the
    ''' text exactly matches an item, e.g. a PercentageToPass of 70 must find the item "70".
    ''' </summary>
    Private Sub cmbTests_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTests.SelectedIndexChanged
        If Me.cmbTests.SelectedIndex > 0 Then
            _obj_Test = CType(Me.cmbTests.SelectedItem, Test)
            If Not _obj_Test Is Nothing Then
                'fill test fields
                Me.ckbDisplayImgs.Enabled = True
                Me.cmbPercentage.Enabled = True
                Me.cmbTimerValue.Enabled = True

                Me.ckbDisplayImgs.Checked = _obj_Test.DisplayImgs
                Me.cmbPercentage.SelectedItem = CStr(_obj_Test.PercentageToPass)
                ' TimeSpan.ToString gives "hh:mm:ss" for spans under a day, e.g. 00:30:00, which
                ' is the form the timer items must have.
                Me.cmbTimerValue.SelectedItem = _obj_Test.ElapseTime.ToString
            End If

        End If
    End Sub


    ''' <summary>
    ''' Writes the control values back onto the selected Test object and then asks it to persist
    ''' itself through UpdateTestSettings.
    ''' </summary>
    Private Sub btnTSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTSave.Click
        If Me.cmbTests.SelectedIndex > 0 Then
            'update the test current values
            _obj_Test = CType(Me.cmbTests.SelectedItem, Test)
            If Not _obj_Test Is Nothing Then
                'fill test fields
                _obj_Test.DisplayImgs = Me.ckbDisplayImgs.Checked
                ' CInt of a missing selection yields 0.
                _obj_Test.PercentageToPass = CInt(Me.cmbPercentage.SelectedItem)
                'timer managment

                If Trim(CType(Me.cmbTimerValue.SelectedItem, String)) <> "" Then
                    ' Each timer item is split on ":" into three parts, e.g. "01:30:00" gives
                    ' hh=1, mm=30, ss=0 and a span of 1 h 30 min; the value must have all three
                    ' parts.
                    Dim hh As Integer = CInt(Split(CType(Me.cmbTimerValue.SelectedItem, String), ":")(0))
                    Dim mm As Integer = CInt(Split(CType(Me.cmbTimerValue.SelectedItem, String), ":")(1))
                    Dim ss As Integer = CInt(Split(CType(Me.cmbTimerValue.SelectedItem, String), ":")(2))
                    _obj_Test.ElapseTime = New TimeSpan(hh, mm, ss)
                End If
                ' UpdateTestSettings reports success as a Boolean; only a False result shows the
                ' critical message.
                If Not _obj_Test.UpdateTestSettings Then
                    MsgBox("Settings cannot be updated", MsgBoxStyle.Critical)
                Else
                    MessageBox.Show("Test settings changed sucessfully!", AppHeaderName)
                End If
            End If
        End If
    End Sub

#End Region

    Private Sub btnMoveXML_Click()
        moveDBXmlFile()
    End Sub

    ''' <summary>
    ''' Uses _objApp.DBExist to choose between showing the Admin page with instructions and starting
    ''' on the General tab.
    ''' </summary>
    Private Sub CheckDBExistence()
        If Not _objApp.DBExist Then
            'Message informing user to proceed with DB updating

            Me.lblDatabaseMessage.Text = "There is no database in use at this time. Please update the database !"

            ' The Admin page, which holds this message, is not among the designer's tabs.
            Me.tbcSettings.TabPages.Add(Me.tpAdmin)
            Me.tbcSettings.SelectedTab = Me.tpAdmin

        Else
            ' Setting the index to 0 when it is already 0 raises no change event, which is why the
            ' Load handler calls LoadLayout itself.
            Me.tbcSettings.SelectedIndex = 0
        End If

    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Moves a downloaded PilotQuest.xml from the program folder into \My Documents\PilotQuest,
    ''' asking before replacing an existing copy, and then shows in txtXMLFileName either that
    ''' target or a file the user picks.
    ''' </summary>
    Private Sub moveDBXmlFile()
        CurrentFolder = Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase
        ' The CodeBase is cut after its last backslash, e.g. "\Program
        ' Files\PilotQuest\PilotQuest.exe" gives "\Program Files\PilotQuest\"; with no backslash
        ' LastIndexOf returns -1 and the folder becomes empty.
        CurrentFolder = CurrentFolder.Substring(0, CurrentFolder.LastIndexOf("\") + 1)

        Dim foundFile As Boolean = True
        Dim result As Boolean = True
        Dim messageXML As String = "Would you like to replace ""\My Documents\PilotQuest\PilotQuest.xml"" with the original version which has just been downloaded to your Pocket PC?"
        Dim captionXML As String = "Overwrite existing file?"

        'check if existing file
        If System.IO.File.Exists(CurrentFolder & PilotQuestDBXML) Then
            'DB file has been downloaded to the mobile
            If System.IO.File.Exists("\My Documents\PilotQuest\PilotQuest.xml") Then
                ' Answering No keeps the existing file, and result = False skips the move.
                If MessageBox.Show(messageXML, captionXML, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.No Then
                    Me.sbStatus.Text = "New PilotQuest.xml will not been copied"
                    result = False
                End If
            End If
            If result = True Then
                'proceed come what may
                Try
                    ' Delete the file
                    If System.IO.File.Exists("\My Documents\PilotQuest\PilotQuest.xml") Then
                        ' The old file is deleted first because File.Move fails when the
                        ' destination already exists.
                        System.IO.File.Delete("\My Documents\PilotQuest\PilotQuest.xml")
                    End If
                    ' CreateDirectory does nothing if the folder already exists.
                    System.IO.Directory.CreateDirectory(TARGETFOLDER)
                    ' Move the file.
                    System.IO.File.Move(CurrentFolder & PilotQuestDBXML, "\My Documents\PilotQuest\PilotQuest.xml")
                Catch e As Exception
                    ' Errors are reported in the status bar rather than a message box.
                    Me.sbStatus.Text = "Error moving file: " & e.ToString
                End Try
            End If
        End If

        ' if not, Pick a PilotQuest.xml file to upload!
        If Not (System.IO.File.Exists("\My Documents\PilotQuest\PilotQuest.xml")) Then
            ' Reached when no target file exists after the move attempt; cancelling the dialog
            ' leaves the text box unchanged.
            If Me.OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                Me.txtXMLFileName.Text = Me.OpenFileDialog1.FileName
            End If
        Else
            Me.txtXMLFileName.Text = "\My Documents\PilotQuest\PilotQuest.xml"
        End If

    End Sub

    Private Sub btnMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub btnUpdatePict_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub btnUpdateDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateDB.Click
    End Sub

#Region "#LayoutPanelTab"

    ''' <summary>
    ''' Saves the chosen font face and the size, which is converted from the combo's string item,
    ''' through objDAL.
    ''' </summary>
    Private Sub btnLSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLSave.Click
        Try
            objDAL.UpdateTestLayout(CType(Me.FontBox.SelectedItem, String), CInt(Me.SizeBox.SelectedItem))
            MessageBox.Show("Layout changed sucessfully!", AppHeaderName)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, AppHeaderName)
        End Try

    End Sub

    ''' <summary>
    ''' Selects the stored font face and size in the combos; the size is turned into a string to
    ''' match the combo's items, and any exception is swallowed, leaving the combos as they were.
    ''' </summary>
    Private Sub LoadLayout()
        Try
            Dim fontFace As String = objDAL.GetFaceFont
            Dim fontSize As Integer = objDAL.GetSizeFont
            Me.FontBox.SelectedItem = fontFace
            Me.SizeBox.SelectedItem = fontSize.ToString

        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "#Users Tab"


    ''' <summary>
    ''' Shows the default user and all users, selects the current user, and puts the current user's
    ''' name and call sign in the edit boxes.
    ''' </summary>
    Private Sub LoadUsers()
        ' 1. Get all user name - basically the text to display
        ' (ID, "ID Name")
        DefaultIDname = New IDName()
        IDNameArray = New ArrayList

        Try
            DefaultIDname = objDAL.GetDefaultUserIDname
            Me.lblUdefault.Text = DefaultIDname.CallSign & "(default)"
            With Me.listUusers
                ' The list is hidden while it is rebound, and the Finally block shows it again
                ' even when binding fails.
                .Visible = False

                ' Unbinding comes first for the same reason as in LoadTests: bound Items cannot be
                ' cleared.
                .DataSource = Nothing
                .Items.Clear()
            End With

            'Got to get all the data again from the server (maybe);
            _objApp.Users = Nothing

            Try
                'Code seems to be OK.  Just could not get this to work with the 
                'regular bind syntax to a dataset.

                'Get list of all users
                IDNameArray = _objApp.Users

                With Me.listUusers
                    .DataSource = IDNameArray
                    .DisplayMember = "CallSign"
                    .ValueMember = "UserID"
                    'default selection is the app current user
                    .SelectedValue = CurrentUser.UserID
                End With

            Catch ex As Exception
                MessageBox.Show(ex.Message, AppHeaderName)
            Finally
                Me.listUusers.Visible = True

            End Try

            ' This runs after binding because setting SelectedValue fires
            ' listUusers_SelectedIndexChanged, which may enable the button; the current user is
            ' selected, so there is nothing to select.
            btnUselect.Enabled = False
            ' The default user is read again from objDAL here rather than taken from
            ' DefaultIDname.
            If objDAL.GetDefaultUserIDname.UserID = CurrentUser.UserID Then
                btnUdefault.Enabled = False
            End If

            ' These overwrite whatever the selection handler wrote during binding, so the boxes
            ' start on the current user.
            Me.tpUBox1.Text = CurrentUser.UserName
            Me.tpUBox2.Text = CurrentUser.CallSign

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Also fires while LoadUsers binds the list, so DefaultIDname must already be set at that
    ''' point, which LoadUsers does first.
    ''' </summary>
    Private Sub listUusers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listUusers.SelectedIndexChanged
        Dim idn As New IDName

        Try
            For Each idn In IDNameArray
                If Convert.ToString(Me.listUusers.SelectedValue) = idn.UserID Then
                    'temporary displayed: username, nickname
                    Me.tpUBox1.Text = idn.UserName
                    Me.tpUBox2.Text = idn.CallSign
                    ' The selected user cannot be selected again if they are already the current
                    ' user.
                    If CurrentUser.UserID = idn.UserID Then
                        btnUselect.Enabled = False
                    Else
                        btnUselect.Enabled = True
                    End If
                    Exit For
                End If
            Next

            ' SelectedValue is compared as a string with DefaultIDname.UserID; a match means the
            ' selection is already the default.
            If Convert.ToString(Me.listUusers.SelectedValue) = DefaultIDname.UserID Then
                btnUdefault.Enabled = False
            Else
                btnUdefault.Enabled = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, AppHeaderName)
        End Try
    End Sub


    ''' <summary>
    ''' The selected UserID is converted to Int32 for SetDefaultUser.
    ''' </summary>
    Private Sub btnUdefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUdefault.Click
        Dim userID As Integer = Convert.ToInt32(Me.listUusers.SelectedValue)

        Try
            'Default user in table gets set to false and the selected user is now set to true
            If objDAL.SetDefaultUser(userID) Then
                ' Only a True result from SetDefaultUser disables the button and refreshes the
                ' default label.
                btnUdefault.Enabled = False
                'get again Default user
                DefaultIDname = objDAL.GetDefaultUserIDname
                'and display the new value fot it
                Me.lblUdefault.Text = DefaultIDname.CallSign & " (default)"
            End If
            ' This message is shown whether or not SetDefaultUser succeeded.
            MessageBox.Show("Default User Selected", AppHeaderName)
        Catch ex As Exception
            MessageBox.Show(ex.Message, AppHeaderName)
        End Try

    End Sub

    ''' <summary>
    ''' Enters add mode: the boxes are cleared for a new user.
    ''' </summary>
    Private Sub btnUadd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUadd.Click

        Me.Panel1.Enabled = True
        Me.btnUremove.Enabled = True
        Me.btnUupdate.Enabled = True
        Me.btnUsave.Enabled = True

        Me.tpUBox1.Enabled = True
        Me.tpUBox2.Enabled = True

        'clear previous data
        Me.tpUBox1.Text = ""
        Me.tpUBox2.Text = ""

        Me.tpUBox1.Focus()

        ' The disabled Add button is the flag btnUsave_Click reads to take its add branch.
        Me.btnUadd.Enabled = False
    End Sub

    ''' <summary>
    ''' Both boxes are required; an empty box ends the save before any change to the buttons.
    ''' </summary>
    Private Sub btnUsave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUsave.Click
        If Me.tpUBox1.Text = "" Or Me.tpUBox2.Text = "" Then
            MessageBox.Show("Please fill all the fields!", AppHeaderName)
            Exit Sub
        End If
        Dim idn As IDName
        Try
            ' Add mode is tested first, so update mode needs btnUadd enabled, which
            ' btnUupdate_Click ensures.
            If Me.btnUadd.Enabled = False Then
                'new user case: update the users array
                objDAL.AddUser(Me.tpUBox1.Text, Me.tpUBox2.Text)
            ElseIf Me.btnUupdate.Enabled = False Then
                'existing used update case
                idn = New IDName()
                ' The user is found by the selected UserID but updated by the stored CallSign, so
                ' a changed call sign is located by its old value.
                For Each idn In IDNameArray
                    If Convert.ToString(Me.listUusers.SelectedValue) = idn.UserID Then
                        objDAL.UpdateUser(idn.CallSign, Me.tpUBox1.Text, Me.tpUBox2.Text)
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, AppHeaderName)
        End Try

        ' The list is reloaded even after an error or when neither mode applied, which also resets
        ' the selection to the current user.
        LoadUsers()
        'fields disable
        Me.tpUBox1.Enabled = False
        Me.tpUBox2.Enabled = False
        'buttons defaults
        Me.btnUsave.Enabled = False
        Me.btnUadd.Enabled = True
        Me.btnUupdate.Enabled = True

        Me.Panel1.Enabled = False

    End Sub

    ''' <summary>
    ''' Enters update mode: the selected user's values are copied into the boxes for editing.
    ''' </summary>
    Private Sub btnUupdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUupdate.Click

        Me.Panel1.Enabled = True
        ' Add must be enabled, or btnUsave_Click would take the add branch instead.
        Me.btnUadd.Enabled = True
        Me.btnUremove.Enabled = True
        Me.btnUsave.Enabled = True

        'obtain existing values
        Dim idn As New IDName
        For Each idn In IDNameArray
            If Convert.ToString(Me.listUusers.SelectedValue) = idn.UserID Then
                Me.tpUBox1.Text = idn.UserName
                Me.tpUBox2.Text = idn.CallSign
                Exit For
            End If
        Next

        'Editable
        Me.tpUBox1.Enabled = True
        Me.tpUBox2.Enabled = True

        ' The disabled Update button is the flag for the update branch in btnUsave_Click.
        Me.btnUupdate.Enabled = False


    End Sub

    ''' <summary>
    ''' After confirmation, deletes the selected user by CallSign, leaves edit mode and reloads the
    ''' list; on Cancel, Panel1 stays enabled.
    ''' </summary>
    Private Sub btnUremove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUremove.Click
        '
        'Do you want to delete this user?  If so then call RemoveUser(usercallsign)
        '
        Me.Panel1.Enabled = True
        If MsgBox("Are you sure you want to delete this user?", MsgBoxStyle.OkCancel, "Delete user!") = MsgBoxResult.Ok Then
            'Remove user from DB and load the listUsers with new values
            Me.btnUadd.Enabled = True
            Me.btnUupdate.Enabled = True
            Me.tpUBox1.Enabled = False
            Me.tpUBox2.Enabled = False
            Me.btnUsave.Enabled = False
            Try
                Dim idn As New IDName

                For Each idn In IDNameArray
                    If Convert.ToString(Me.listUusers.SelectedValue) = idn.UserID Then
                        objDAL.RemoveUser(idn.CallSign)
                        'When deleting the current user, the default user becomes the current user
                        If CurrentUser.UserID = idn.UserID Then
                            ' The deleted user can no longer be current, so the current user is
                            ' replaced by the default user from objDAL.
                            CurrentUser = objDAL.GetDefaultUserIDname
                        End If
                        Exit For
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message, AppHeaderName)
            End Try
            Me.Panel1.Enabled = False
            LoadUsers()

        End If
    End Sub

    ''' <summary>
    ''' Makes the selected list entry the current user; when the dialog was opened to choose a user,
    ''' it also clears SelectUser and closes the form.
    ''' </summary>
    Private Sub btnUselect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUselect.Click
        Try
            Dim idn As New IDName
            For Each idn In IDNameArray
                If Convert.ToString(Me.listUusers.SelectedValue) = idn.UserID Then
                    CurrentUser = idn
                    Exit For
                End If
            Next
            'Current user is the former selected user
            MessageBox.Show("Current user selected!", AppHeaderName)
            If SelectUser = True Then
                SelectUser = False
                ' Setting DialogResult on a form shown with ShowDialog closes it.
                Me.DialogResult = DialogResult.Cancel
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, AppHeaderName)

        End Try
        ' The selected entry is now the current user, so selecting it again has no effect.
        Me.btnUselect.Enabled = False
    End Sub

#End Region

#Region "#Reviews Panel tab"
    ''' <summary>
    ''' A new table is built on each visit to the Reviews tab; the column order RID, Test, TestDate,
    ''' Completed, Percentage must match the positions FillReviewsList writes.
    ''' </summary>
    Public Sub LoadReviews()
        dt = New DataTable("Tests") ' make DataTable
        Dim RID As New DataColumn
        RID.DataType = System.Type.GetType("System.Int32")
        RID.ColumnName = "RID"

        Dim TestCol As New DataColumn
        TestCol.DataType = System.Type.GetType("System.String")
        TestCol.ColumnName = "Test"

        Dim Date_time As New DataColumn
        Date_time.DataType = System.Type.GetType("System.DateTime")
        Date_time.ColumnName = "TestDate"

        Dim Comp As New DataColumn
        Comp.DataType = System.Type.GetType("System.Boolean")
        Comp.ColumnName = "Completed"

        Dim Perc As New DataColumn
        Perc.DataType = System.Type.GetType("System.Int32")
        Perc.ColumnName = "Percentage"

        dt.Columns.Add(RID)
        dt.Columns.Add(TestCol)
        dt.Columns.Add(Date_time)
        dt.Columns.Add(Comp)
        dt.Columns.Add(Perc)

        LoadReviewsData()

    End Sub

    ''' <summary>
    ''' Replaces the shared IDNameArray with a "Select User" entry followed by all users, and binds
    ''' it to cmbRUsers only if there is at least one real user.
    ''' </summary>
    Public Sub LoadReviewsData()
        IDNameArray = New ArrayList
        Dim idn As IDName
        ' Add special user at the begening of the list
        Try
            ' The placeholder's UserID "0" is what FillReviewsList and both delete buttons test
            ' for "no user chosen".
            idn = New IDName("0", "Select User", "Select User")
            IDNameArray.Add(idn)

            For Each idn In _objApp.Users
                IDNameArray.Add(idn)
            Next

            ' With no users the count is 1, so the combo stays unbound and the grid is not filled.
            If IDNameArray.Count > 1 Then
                With Me.cmbRUsers
                    ' Bind ID and ID name values to list
                    .DisplayMember = "CallSign"
                    .ValueMember = "UserID"
                    ' Binding selects the placeholder and fires cmbRUsers_SelectedIndexChanged,
                    ' which clears the grid before the explicit call below.
                    .DataSource = IDNameArray
                End With

                FillReviewsList()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, AppHeaderName)
        Finally

        End Try


    End Sub

    ''' <summary>
    ''' Rebuilds dt and RIDs from the chosen user's history, one row per record, and binds the grid;
    ''' the placeholder just clears the grid.
    ''' </summary>
    Private Sub FillReviewsList()
        Dim r As DataRow
        Dim obj As ObjHistory

        If Convert.ToString(Me.cmbRUsers.SelectedValue) = "0" Then
            dgReviews.DataSource = Nothing
            Exit Sub
        End If

        objTestsArray = New ArrayList

        Try

            ' The combo's value is converted with CInt for the lookup by user ID.
            objTestsArray = objDAL.GetTestsByUserID(CInt(Me.cmbRUsers.SelectedValue))

            RIDs = New ArrayList
            ' Clear removes rows but keeps the columns, so LoadReviews must have built dt first.
            dt.Clear()

            For Each obj In objTestsArray
                ' Add data to data row
                r = dt.NewRow
                r(0) = obj.RID
                RIDs.Add(obj.RID)
                ' Each row makes its own objDAL call to turn the TestID into a description.
                r(1) = objDAL.GetTestDescription(obj.TestID)
                r(2) = obj.TestDate
                r(3) = obj.Completed
                r(4) = obj.Percentage
                dt.Rows.Add(r)
            Next

            dgReviews.DataSource = dt

        Catch ex As Exception
            MessageBox.Show(ex.Message, AppHeaderName)
        End Try


    End Sub

    ''' <summary>
    ''' Also fires during binding in LoadReviewsData, so the grid follows every change of user.
    ''' </summary>
    Private Sub cmbRUsers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRUsers.SelectedIndexChanged
        FillReviewsList()
    End Sub

    ''' <summary>
    ''' Deletes the grid's current record after confirmation, then refreshes the grid from the
    ''' database.
    ''' </summary>
    Private Sub btnRDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRDelete.Click
        Dim intRID As Integer
        Dim currentrow As Integer

        If Convert.ToString(Me.cmbRUsers.SelectedValue) = "0" Then
            'note: should not ever get here

        ElseIf objTestsArray Is Nothing OrElse objTestsArray.Count <= 0 Then
            'List is empty
            Exit Sub
        ElseIf MessageBox.Show("Are you sure you want to remove this test?", AppHeaderName, MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
            'remove entry from history
            currentrow = dgReviews.CurrentRowIndex

            ' The grid row maps to a RID through RIDs, e.g. current row 2 picks RIDs(2), which was
            ' filled in step with dt.
            intRID = CInt(RIDs(currentrow))
            ' FillReviewsList rebuilds RIDs anyway, so this removal only matters until the
            ' refresh.
            RIDs.RemoveAt(currentrow)

            '
            'remove record from database 
            '
            Try
                objDAL.DeleteTestByRID(intRID)
            Catch ex As Exception
                MessageBox.Show(ex.Message, AppHeaderName)
            End Try

            ' Refresh Datagrid values
            FillReviewsList()
        End If


    End Sub

    ''' <summary>
    ''' Deletes every history record of the chosen user after confirmation, then refreshes the grid,
    ''' which becomes empty.
    ''' </summary>
    Private Sub btnRDeleteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRDeleteAll.Click

        If Convert.ToString(Me.cmbRUsers.SelectedValue) = "0" Then
            'note: should not ever get here

        ElseIf objTestsArray Is Nothing OrElse objTestsArray.Count <= 0 Then
            'List is empty
            Exit Sub
        ElseIf MessageBox.Show("Are you sure you want to remove all tests?", AppHeaderName, MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
            'remove all history for this user
            Try
                objDAL.DeleteTestsForUser(Convert.ToInt32(Me.cmbRUsers.SelectedValue))

            Catch ex As Exception
                MessageBox.Show(ex.Message, AppHeaderName)
            End Try

            ' Refresh Datagrid values
            FillReviewsList()
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Records the calling form and shows this dialog modally, so the call returns only when the
    ''' form closes.
    ''' </summary>
    Public Function ShowTSettings(ByVal caller As BaseUIObject)
        'assign caller
        oldform = caller
        Me.ShowDialog()
    End Function

    ''' <summary>
    ''' Every close clears SelectUser and reports Cancel, whichever button closed the form.
    ''' </summary>
    Private Sub TSettings_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        SelectUser = False
        Me.DialogResult = DialogResult.Cancel

    End Sub
    ''' <summary>
    ''' Only the first toolbar button, the help button, has an action; it opens the "Settings" help
    ''' chapter.
    ''' </summary>
    Private Sub ToolBar1_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick
        ' Evaluate which button was clicked
        Dim i As Integer = ToolBar1.Buttons.IndexOf(e.Button)
        'Launch help is active
        If i = 0 Then
            Dim hcLoader As New HelpChapter("Settings", False)
            hcLoader.ShowHelpChapter()
        End If

    End Sub
End Class
