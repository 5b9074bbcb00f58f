' Lists the installed tests on two tab pages: tests with a blank Base go to the first list and
' tests with a non-blank Base to the second. On Load, InitializeParameters partitions
' Common._objApp.Tests and binds each part to its list box, and ReLoad repeats this after clearing
' that collection. Adding or updating an entry in the second list only sets the shared
' Common.objTest and raises AddUpdateCustomTests, so the editing itself happens in the event's
' handler. ShowTests shows the form modally.
Option Explicit On 

Imports System.Windows.Forms


Public Class Tests

#Region "Variables Declaration"
    ''' <summary>
    ''' Both partition lists are rebuilt from scratch by each LoadTests call, so they hold whatever
    ''' TestList held at the last load.
    ''' </summary>
    Private TestList As ArrayList
    Private objSTestList, objCTestList As ArrayList
    ''' <summary>
    ''' Caption text and underline boxes for each tab. Each underline sits just below the first
    ''' caption's TextHeight.
    ''' </summary>
    Private topSLabel, topSLine, topCLabel, topCLine As CustomBox

#End Region

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Text = Common.AppHeaderName
        InitializeComponentPanel()

        '' Load the toolbar help button
        Dim fName As String = Common.strBaseAImgPath & "help_bt.jpg"
        Dim img As Image
        If IO.File.Exists(fName) Then
            If Not img Is Nothing Then img.Dispose()
            ' GetFullPath turns the base-relative image path into an absolute one before the
            ' bitmap is loaded.
            img = New Bitmap(IO.Path.GetFullPath(fName))
            Try
                If Not ImageList1 Is Nothing Then
                    ImageList1.Images.Add(img)
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
            Me.ToolBar1.ImageList = Me.ImageList1
            ' The help button uses image 0, which is the help_bt.jpg bitmap added just above.
            Me.ToolBarBtnHelp.ImageIndex = 0
        End If
    End Sub

    Private Sub InitializeComponentPanel()

        btnAddS = New CustomButton("Import/Create Test", CustomButton.bg100x19, Color.Black)
        btnUpdateS = New CustomButton("Update", CustomButton.bg56x19, Color.Black)
        btnRemoveS = New CustomButton("Remove Test", CustomButton.bg100x19, Color.Black)
        Button1 = New CustomButton("Browse", CustomButton.bg56x19, Color.Black)
        btnRemoveC = New CustomButton("Remove", CustomButton.bg56x19, Color.Black)
        btnUpdateC = New CustomButton("Update", CustomButton.bg56x19, Color.Black)
        btnAddC = New CustomButton("Add", CustomButton.bg56x19, Color.Black)

        Me.btnAddS.Location = New System.Drawing.Point(16, 168)
        Me.btnAddS.Size = New System.Drawing.Size(100, 19)
        Me.btnAddS.Visible = False
        Me.btnUpdateS.Location = New System.Drawing.Point(168, 168)
        Me.btnUpdateS.Size = New System.Drawing.Size(56, 19)
        Me.btnUpdateS.Visible = False
        Me.btnRemoveS.Location = New System.Drawing.Point(72, 180)
        Me.btnRemoveS.Size = New System.Drawing.Size(100, 19)
        Me.btnRemoveS.Text = "Remove Test"

        Me.Button1.Location = New System.Drawing.Point(160, 136)
        Me.Button1.Size = New System.Drawing.Size(56, 19)
        Me.Button1.Visible = False

        Me.btnRemoveC.Location = New System.Drawing.Point(170, 180)
        Me.btnRemoveC.Size = New System.Drawing.Size(56, 19)
        Me.btnUpdateC.Location = New System.Drawing.Point(93, 180)
        Me.btnUpdateC.Size = New System.Drawing.Size(56, 19)
        Me.btnAddC.Location = New System.Drawing.Point(16, 180)
        Me.btnAddC.Size = New System.Drawing.Size(56, 19)

        Me.TabPage1.Controls.Add(Me.btnAddS)
        Me.TabPage1.Controls.Add(Me.btnUpdateS)
        Me.TabPage1.Controls.Add(Me.btnRemoveS)
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage2.Controls.Add(Me.btnRemoveC)
        Me.TabPage2.Controls.Add(Me.btnUpdateC)
        Me.TabPage2.Controls.Add(Me.btnAddC)

        ' The Tabe Caption Top Line
        'first panel top label
        topSLabel = New CustomBox
        topSLabel.Text = "   Tests"
        topSLabel.Font = New Font("Arial", 8.5!, FontStyle.Bold)
        topSLabel.TextWidth = 250
        topSLabel.ForeColor = Color.DarkBlue
        topSLabel.Location = New Point(0, 7)
        topSLabel.Size = New Size(250, topSLabel.TextHeight)
        topSLabel.Refresh()

        'first panel top line
        topSLine = New CustomBox
        topSLine.Text = "________________________________"
        topSLine.Font = New Font("Tahoma", 9.0!, FontStyle.Bold)
        topSLine.TextWidth = 250
        topSLine.ForeColor = Color.Black
        topSLine.Location = New Point(0, topSLabel.TextHeight - 2)
        topSLine.Size = New Size(250, 30)
        topSLine.Refresh()

        'second panel top label
        topCLabel = New CustomBox
        topCLabel.Text = "   Tests"
        topCLabel.Font = New Font("Arial", 8.5!, FontStyle.Bold)
        topCLabel.TextWidth = 250
        topCLabel.ForeColor = Color.DarkBlue
        topCLabel.Location = New Point(0, 7)
        topCLabel.Size = New Size(250, topSLabel.TextHeight)
        topCLabel.Refresh()

        'second panel top line
        topCLine = New CustomBox
        topCLine.Text = "________________________________"
        topCLine.Font = New Font("Tahoma", 9.0!, FontStyle.Bold)
        topCLine.TextWidth = 250
        topCLine.ForeColor = Color.Black
        topCLine.Location = New Point(0, topSLabel.TextHeight - 2)
        topCLine.Size = New Size(250, 30)
        topCLine.Refresh()

        Me.TabPage1.Controls.Add(topSLabel)
        Me.TabPage1.Controls.Add(topSLine)
        Me.TabPage2.Controls.Add(topCLabel)
        Me.TabPage2.Controls.Add(topCLine)
    End Sub


#End Region

#Region " Private Constants Declarations and property procedures "

#End Region

#Region " Public Constants Declarations and property procedures "

#End Region

#Region " Public and Friend events and declarations "
    ''' <summary>
    ''' Raised with Common.objTest set to the selected entry from the second list, or to Nothing
    ''' from btnAddC. Handlers read that shared field to know what to edit.
    ''' </summary>
    Public Event AddUpdateCustomTests()
#End Region

#Region " Event Handlers "

    Private Sub Tests_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitializeParameters()
    End Sub

#End Region

#Region " Private and Friend Methods "
    Private Sub InitializeParameters()
        LoadTests()
        Me.FillTestListS(Me.lstboxSTests)
        Me.FillTestListC(Me.lstboxCTests)
    End Sub

    Public Sub ReLoad()
        ' Clears the shared collection before repartitioning. This runs after every removal.
        Common._objApp.Tests = Nothing
        InitializeParameters()
    End Sub

    Private Sub LoadTests()
        Dim objTest As Test
        Dim T As IEnumerator
        TestList = Common._objApp.Tests
        objSTestList = New ArrayList
        objCTestList = New ArrayList
        T = TestList.GetEnumerator
        Do While T.MoveNext()
            objTest = T.Current
            ' Trim makes a whitespace-only Base count as blank, so a Base of "  " puts the test in
            ' objSTestList.
            If Trim(objTest.Base) <> "" Then
                objCTestList.Add(objTest)
            Else
                objSTestList.Add(objTest)
            End If
        Loop
    End Sub

    Private Sub FillTestListS(ByRef lstboxSTests As System.Windows.Forms.ListBox)
        With lstboxSTests
            ' DataSource has to be cleared first, because a WinForms list box refuses direct
            ' changes to Items while it is bound.
            .DataSource = Nothing
            .Items.Clear()
        End With

        Try
            ' When the partition is empty, the box stays unbound and empty. Later Items.Count
            ' checks then see 0.
            If (objSTestList.Count > 0) Then
                With lstboxSTests
                    .DataSource = objSTestList
                    .DisplayMember = "Description"
                    .ValueMember = "TestID"
                    ' Setting the members after DataSource can leave the list without a selection.
                    .SelectedIndex = 0
                End With
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Common.AppHeaderName)
        Finally
        End Try
    End Sub
    Private Sub FillTestListC(ByRef lstboxCTests As System.Windows.Forms.ListBox)
        With lstboxCTests
            .DataSource = Nothing
            .Items.Clear()
        End With

        Try
            If (objCTestList.Count > 0) Then
                With lstboxCTests
                    .DataSource = objCTestList
                    .DisplayMember = "Description"
                    .ValueMember = "TestID"
                    ' Setting the members after DataSource can leave the list without a selection.
                    .SelectedIndex = 0
                End With
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Common.AppHeaderName)
        Finally
        End Try
    End Sub

    Private Sub btnAddS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddS.Click

    End Sub

    Private Sub btnUpdateS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateS.Click

    End Sub

    Private Sub btnRemoveS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveS.Click
        ' The removal runs only with a confirmed Yes. The list is then rebuilt, so the removed
        ' entry disappears from the display.
        If (lstboxSTests.Items.Count > 0) Then
            If (MessageBox.Show("Are you sure you want to remove this test?", Common.AppHeaderName, MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)) = DialogResult.Yes Then
                Common.objTest = CType(lstboxSTests.SelectedItem, Test)
                Common.objTest.Remove()
                Me.ReLoad()
            End If
        Else
            MessageBox.Show("No tests installed!", Common.AppHeaderName)
        End If
    End Sub

    Private Sub btnAddC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddC.Click
        ' The guard is on the first list, so an entry cannot be added to the second list until at
        ' least one blank-Base test exists.
        If (lstboxSTests.Items.Count > 0) Then
            Common.objTest = Nothing
            RaiseEvent AddUpdateCustomTests()
        Else
            MessageBox.Show("You must have a test installed!", Common.AppHeaderName)
        End If
    End Sub

    Private Sub btnUpdateC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateC.Click
        'Update here
        If (lstboxSTests.Items.Count > 0) Then
            ' The count check looks at the first list, but the test to update comes from the
            ' second list's selection.
            Common.objTest = DirectCast(lstboxCTests.SelectedItem, Test)
            ' With no custom test selected there is nothing to update (Nothing would add one).
            If Not Common.objTest Is Nothing Then RaiseEvent AddUpdateCustomTests()
        Else
            MessageBox.Show("You must have a test installed!", Common.AppHeaderName)
        End If

    End Sub
    
    Private Sub btnRemoveC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveC.Click
        ' Unlike the first list's Remove, an empty second list gives no message.
        If (lstboxCTests.Items.Count > 0) Then
            If (MessageBox.Show("Are you sure you want to remove this test?", Common.AppHeaderName, MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)) = DialogResult.Yes Then
                '8/16/2007 Remove reference to test from HistoryData table so that reporting works
                Common.objTest = CType(lstboxCTests.SelectedItem, Test)
                ' History rows for this TestID are removed before the test itself, and then ReLoad
                ' refreshes both lists.
                Common.objDAL.RemoveTestFromHistory(Common.objTest.TestID)
                Common.objTest.Remove()
                Me.ReLoad()
            End If
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Dispose()
    End Sub

    Private Sub ToolBar1_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick
        ' The result depends on the button's position in ToolBar1: index 0 opens the "Tests" help
        ' chapter, and other buttons do nothing.
        Dim intButton As Integer = ToolBar1.Buttons.IndexOf(e.Button)
        Dim h As HelpChapter
        Select Case intButton
            Case 0
                    h = New HelpChapter("Tests", False)
                    h.ShowHelpChapter()
            Case Else
        End Select
    End Sub
#End Region

#Region " Public Procedures, Functions, and Subroutines"

    ''' <summary>
    ''' ShowDialog blocks until the form closes. The function assigns no result, so it returns
    ''' Nothing.
    ''' </summary>
    Public Function ShowTests(ByVal caller As BaseUIObject) As Object
        Me.ShowDialog()
    End Function

#End Region

#Region "Form Event Handlers"
    Private Sub Tests_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Every close sets Cancel, so the modal call always ends with DialogResult.Cancel,
        ' whichever way the form is closed.
        Me.DialogResult = DialogResult.Cancel
    End Sub
#End Region

End Class
