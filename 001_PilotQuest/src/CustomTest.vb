' Lets the user create a custom test from a base test and one category, or update an existing one.
' On load it checks Common.objTest. If it is set, that one test is shown locked in the combo and
' its category is selected; if not, base tests are listed behind a placeholder entry with TestID
' "0". Picking a base test stores it in Common.objTest and suggests a name. Create checks the
' test, category and name, calls AddUpdateCst on objTest, and raises TestsDB_Changed when that
' returns True.
Imports Microsoft.WindowsCE.Forms
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Data.SqlServerCe
Imports Asitcon.Charts
Public Class CustomTest

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Text = Common.AppHeaderName
        InitializeComponentPanel()
        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub InitializeComponentPanel()
        btnCreate = New CustomButton("Create Custom Test", CustomButton.bg120x19, Color.Black)
        btnCreate.Location = New Point(105, 232)
        btnCreate.Size = New Size(120, 19)
        btnCreate.Text = "Create Custom Test"
        Controls.Add(btnCreate)
    End Sub

    ''' <summary>
    ''' Raised only when AddUpdateCst succeeds in btnCreate_Click.
    ''' </summary>
    Public Event TestsDB_Changed()

#Region "EventHandler"

    Private Sub CustomTest_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Common.objTest Is Nothing Then
            lblTestName.Text = "Test Description"
            txtTestName.Text = Common.objTest.Description
            btnCreate.Text = "Update"
            Dim arlTest As New ArrayList
            arlTest.Add(Common.objTest)
            cmbTests.DataSource = arlTest
            cmbTests.ValueMember = "TestID"
            cmbTests.DisplayMember = "BaseDescription"
            ' Disabled so the test being edited cannot be swapped for another.
            cmbTests.Enabled = False
            LoadCategories()
        Else
            lblTestName.Text = "Enter Test Name:"
            txtTestName.Text = "CustomTest"
            btnCreate.Text = "Create Custom Test"
            LoadTests()
            FillTestListS()
        End If
    End Sub

    Private Sub cmbTests_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTests.SelectedIndexChanged
        ' Index 0 is the "Select Base Test" placeholder, so choosing it keeps the previous
        ' objTest. Picking a test with TestID "12" suggests "CustomTest 12/C".
        If cmbTests.SelectedIndex > 0 Then
            Common.objTest = cmbTests.SelectedItem
            txtTestName.Text = "CustomTest " + Common.objTest.TestID + "/C"
            If Common.objTest.CategoryList.Count > 0 Then LoadCategories()
        End If
    End Sub

    Private Sub txtTestName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTestName.Click, txtTestName.GotFocus
        ' Clears the field only while it still holds the exact suggestion built from TestID. Edited
        ' text is kept.
        If Not Common.objTest Is Nothing AndAlso Trim(txtTestName.Text) = "CustomTest " + Common.objTest.TestID + "/C" Then txtTestName.Text = ""
    End Sub

    Private Sub LoadCategories()
        ' Binds the categories and clears the selection, then, for a derived test (non-empty
        ' Base), selects the category named by its "Category" attributes; if there are several,
        ' the last one wins.
        Dim arlCategories As ArrayList = Common.objTest.CategoryList
        If Not arlCategories Is Nothing Then
            With Me.lstbCategory
                .DataSource = arlCategories
                .DisplayMember = "Description"
                .ValueMember = "CatID"
                .SelectedIndex = -1
            End With
        End If
        If StrComp(Common.objTest.Base, "") <> 0 Then
            Dim arlCstTestAttributes As ArrayList = Common.objTest.CustomTestAttributes
            For Each _CstTestAtt As CustomTestAttributes In arlCstTestAttributes
                If StrComp(_CstTestAtt.Type, "Category") = 0 Then
                    ' Code is converted to Int32 to match the CatID values; a non-numeric code
                    ' throws.
                    Me.lstbCategory.SelectedValue = Convert.ToInt32(_CstTestAtt.Code)
                End If
            Next
        End If
    End Sub

    Private Sub btnCreate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCreate.Click
        ' "0" is the placeholder's TestID, so this rejects a missing base test.
        If Not StrComp(Convert.ToString(Me.cmbTests.SelectedValue), "0") = 0 Then
            If Me.lstbCategory.SelectedIndex <> -1 Then
                If Not StrComp(Trim(Me.txtTestName.Text), "") = 0 Then

                    Dim TestName, CatType, CatID As String
                    ' A derived test builds its suggested name from Base rather than its own
                    ' TestID.
                    If Not StrComp(Common.objTest.Base, "") = 0 Then
                        ' The suggestion counts as unedited only up to 18 characters, and then the
                        ' category id is appended: Base "7" gives "CustomTest 7/C" (14
                        ' characters), and category 3 makes it "CustomTest 7/C3". Anything longer
                        ' is kept as the user's own name.
                        If Trim(Me.txtTestName.Text).StartsWith("CustomTest " + Common.objTest.Base + "/C") And Trim(Me.txtTestName.Text).Length <= 18 Then
                            TestName = "CustomTest " + Common.objTest.Base + "/C" + Convert.ToString(Me.lstbCategory.SelectedValue)
                        Else
                            TestName = Trim(Me.txtTestName.Text)
                        End If
                    Else
                        If Trim(Me.txtTestName.Text).StartsWith("CustomTest " + Common.objTest.TestID + "/C") And Trim(Me.txtTestName.Text).Length <= 18 Then
                            TestName = "CustomTest " + Common.objTest.TestID + "/C" + Convert.ToString(Me.lstbCategory.SelectedValue)
                        Else
                            TestName = Trim(Me.txtTestName.Text)
                        End If
                    End If

                    ' CatType is the runtime class name of the bound category object.
                    CatType = Trim(Me.lstbCategory.SelectedItem.GetType().Name)
                    CatID = Trim(CStr(Me.lstbCategory.SelectedValue))

                    If Common.objTest.AddUpdateCst(TestName, CatType, CatID) Then
                        RaiseEvent TestsDB_Changed()
                    Else
                        MsgBox("Not good!")
                    End If
                Else
                    MsgBox("Please enter test description!")
                End If
            Else
                MsgBox("Please select a category!")
            End If
        Else
            MsgBox("Please select the base test!")
        End If
    End Sub

    Private Sub CustomTest_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Set on every close, including after a successful create.
        Me.DialogResult = DialogResult.Cancel
    End Sub

#End Region

    Private arlSTests As ArrayList
    Private Sub LoadTests()
        arlSTests = New ArrayList
        For Each _Test As Test In Common._objApp.Tests
            ' Only tests with a blank Base count as base tests, so derived custom tests are left
            ' out.
            If Trim(_Test.Base) = "" Then
                arlSTests.Add(_Test)
            End If
        Next
    End Sub

    Private Sub FillTestListS()
        With Me.cmbTests
            .Items.Clear()
        End With
        Try
            ' The placeholder goes at index 0 with TestID "0", which the index and value checks
            ' elsewhere rely on.
            arlSTests.Insert(0, New Test("0", "Select Base Test", "", "", True, 0, "00:00:00"))
            With cmbTests
                .DataSource = arlSTests
                .DisplayMember = "Description"
                .ValueMember = "TestID"
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message, Common.AppHeaderName)
        Finally
            ' Runs whether or not binding threw, leaving the form in create mode with no test
            ' chosen.
            Common.objTest = Nothing
        End Try
    End Sub

End Class
