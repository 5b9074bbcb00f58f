' Installs a downloaded test package from the Updates folder after the registration state has been
' checked, or closes the application if the user declines to register. Load reads the first
' package listed, sets TestID, TestVersion and first, and then picks the standard or trial path by
' the "_Trial" suffix of the ID. Both paths add the test record, copy the package database into
' Data and its pictures into TImg, and register the test with a check number made from the
' database's creation time. They then delete Updates and open BaseUIObject. Any step that can
' dispose the form on failure is followed by an IsDisposed check before work continues.
Imports System.Resources
Imports Settings

Public Class UpdateTests

    Public TestID As String
    Public TestDescription As String
    Public TestVersion As String
    Public TestSerial As String

    ''' <summary>
    ''' Created in Load. Both install paths use it to turn the installed database's creation time
    ''' into the registration check number.
    ''' </summary>
    Public mdev As device

    ''' <summary>
    ''' Set to 1 only when the application's test list reads back empty. It stays 0 if reading that
    ''' list throws. With 1, the standard path skips the overwrite question, and both paths skip
    ''' removing an older test.
    ''' </summary>
    Public first As Integer = 0
    Private g As Graphics

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Text = AppHeaderName
        'Add any initialization after the InitializeComponent() call

        Try
            ' If either object cannot be built, the error is shown and the application exits from
            ' inside the constructor.
            _objAppUpdate = New ObjAppUpdate()
            _objApp = New ObjApp
        Catch ex As Exception
            If MsgBox("UpdateTests_Load:" & ex.Message, MsgBoxStyle.Critical) = MsgBoxResult.Ok Then
                Application.Exit()
            End If
        End Try


    End Sub

    Private Sub UpdateTests_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Load_Background()

        Dim iobj As New Settings.Support()
        ' There are three states. If the app is installed in demo mode, or installed but CheckU(1)
        ' fails, the user is asked to register. If it is not installed, FirstRun runs and the
        ' registration dialog opens directly. A cancelled dialog or a No answer ends the
        ' application.
        If iobj.Installed Then
            If iobj.State = iobj.InstalledMode.Demo Then
                If MessageBox.Show("A test can be installed only if the application is registred. If you choose not to register the test installation process must be repeated. Register? ", AppHeaderName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                    Dim fm As New Registration()
                    If fm.ShowDialog() = DialogResult.Cancel Then
                        Me.DeleteUpdateDir()

                        Application.Exit()
                        Me.Dispose()
                    End If
                Else
                    Me.DeleteUpdateDir()

                    Application.Exit()
                    Me.Dispose()
                End If
            ElseIf Not iobj.CheckU(1) Then
                If MessageBox.Show("A test can be installed only if the application is correctly registred. If you choose not to register the test installation process must be repeated. Register? ", AppHeaderName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then

                    Dim fm As New Registration()
                    If fm.ShowDialog() = DialogResult.Cancel Then
                        Me.DeleteUpdateDir()

                        Application.Exit()
                        Me.Dispose()
                    End If
                Else
                    ' Declining here exits without DeleteUpdateDir, so the Updates folder is left
                    ' in place.
                    Application.Exit()
                    Me.Dispose()
                End If
            End If

        Else

            ' On this branch a cancelled registration also leaves the Updates folder in place.
            iobj.FirstRun()

            Dim fm As New Registration()
            If fm.ShowDialog() = DialogResult.Cancel Then
                Application.Exit()
                Me.Dispose()
            End If

        End If
        ' Each refusal above has called Application.Exit and disposed the form: nothing is installed.
        If Me.IsDisposed Then Exit Sub

        Dim AlTestUpdate As New ArrayList()
        Dim AlTest As New ArrayList()

        Dim t As New TestUpdate()

        Me.mdev = New device

        ' Load_Background disposes the image already shown before loading it again, so this second
        ' call does not stack bitmaps.
        Me.Load_Background()

        Try
            AlTestUpdate = _objAppUpdate.Tests
            ' Only the first package listed in the update is installed. If the list is empty or
            ' cannot be read, the error is shown and nothing is installed: the package goes, as on
            ' a refusal.
            t = CType(AlTestUpdate(0), TestUpdate)
            Me.TestID = t.TestID
            Me.TestVersion = t.Version
            Me.TestDescription = t.Description
        Catch ex As Exception
            MessageBox.Show(ex.Message, AppHeaderName)
            Me.DeleteUpdateDir()
            Application.Exit()
            Me.Dispose()
            Exit Sub
        End Try


        AlTest = New ArrayList()
        Try
            AlTest = _objApp.Tests
            ' For example, a device with no tests yet gives Count = 0 and first = 1. Both paths
            ' then install without removing anything.
            If AlTest.Count = 0 Then
                Me.first = 1
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, AppHeaderName)
        End Try

        ' An ID such as "X_Trial" goes to UpdateTrialTest. Any other ID goes through the standard
        ' path with its overwrite check.
        If Not Me.TestID.EndsWith("_Trial") Then
            Me.UpdateStandardTest()
        Else
            Me.UpdateTrialTest()
        End If
    End Sub

    Private Sub UpdateStandardTest()
        Dim iobj As New Settings.InterfaceR


        ' The overwrite question needs all three conditions: a registration entry for the ID, its
        ' .sdf under SQL_CE_TestsRoot, and first = 0. In every other case the test is installed
        ' without asking.
        If iobj.CheckTestEntry(Me.TestID) And Me.TestDBExists() Then
            If first = 0 Then
                If MsgBox("A test with the same name is already installed on the device. Overwrite the test?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    Me.RegisterTest()
                Else
                    ' Refusing the overwrite closes the update connection, deletes the downloaded
                    ' package and disposes the form. The installed test is left unchanged.
                    Try
                        objUpdateDAL.CloseConnection()
                        If IO.Directory.Exists(BaseDir & "\Updates") Then
                            IO.Directory.Delete(BaseDir & "\Updates", True)
                        End If
                    Catch ex As Exception
                        MessageBox.Show("UpdateTests: Update Error!", AppHeaderName)
                    End Try
                    Me.Dispose()
                End If
            Else
                Me.RegisterTest()
            End If
        Else
            Me.RegisterTest()
        End If
    End Sub

    Private Sub UpdateTrialTest()
        ' When the list was empty, the trial test is inserted straight away. Otherwise an existing
        ' record with the same ID is removed first, but only if TestMTExists finds it in the
        ' application's list.
        If first = 1 Then
            Me.Refresh()
            Cursor.Current = Cursors.WaitCursor
            Cursor.Show()
            Me.Refresh()

            Me.InsertNewTest()

            Cursor.Current = Cursors.Default
            Cursor.Hide()
            Me.Refresh()
        Else
            Me.Refresh()
            Cursor.Current = Cursors.WaitCursor
            Cursor.Show()

            If Me.TestMTExists() Then
                Me.RemoveTTest()
            End If

            Me.Refresh()

            Me.InsertNewTest()

            Cursor.Current = Cursors.Default
            Cursor.Hide()
            Me.Refresh()
        End If
        ' A database that could not be copied ended the install (CopyNewTestDB).
        If Me.IsDisposed Then Exit Sub

        Try
            objUpdateDAL.CloseConnection()

            ' The trial path closes objDAL here, before registering, and later sets it to Nothing
            ' without using it again.
            objDAL.CloseConnection()
            objDAL.CloseTestConnections()
            If IO.Directory.Exists(BaseDir & "\Updates") Then
                IO.Directory.Delete(BaseDir & "\Updates", True)
            End If
        Catch ex As Exception
            MessageBox.Show("Error delete!", AppHeaderName)
        End Try

        Dim st As String
        If System.IO.File.Exists(Common.BaseDir & "\Data\" & Me.TestID & ".sdf") Then
            st = System.IO.File.GetCreationTime(BaseDir & "\Data\" & Me.TestID & ".sdf").ToString()
        End If
        ' The check number ties the registration to the creation time of Data\TestID.sdf. It is
        ' the time string, taken as ASCII bytes, passed through Encript and converted to Int32. So
        ' the database copy must be finished before this line.
        Dim ch As Integer = Convert.ToInt32(mdev.Encript(System.Text.Encoding.ASCII.GetBytes(st)))
        Dim iobj As New Settings.InterfaceR()
        ' Both install paths register the test with the third argument set to 1.
        iobj.InsertTestReg(Me.TestID, Me.TestVersion, 1, ch)

        objDAL = Nothing
        Dim fm As New BaseUIObject()
        fm.Show()
        Me.Hide()
    End Sub

    Private Sub RegisterTest()
        UpdateSTest()
    End Sub


    ''' <summary>
    ''' Standard install. It mirrors UpdateTrialTest, except that with first = 0 the removal is
    ''' unconditional, and objDAL is closed only after registration.
    ''' </summary>
    Private Sub UpdateSTest()
        If first = 0 Then
            Cursor.Current = Cursors.WaitCursor
            Cursor.Show()
            Me.Refresh()

            ' This also removes a trial version of the same test when its database file is
            ' present.
            Me.RemoveSTest()

            Me.Refresh()

            Me.InsertNewTest()

            Cursor.Current = Cursors.Default
            Cursor.Hide()
            Me.Refresh()
            Try
                objUpdateDAL.CloseConnection()
            Catch ex As Exception
                MessageBox.Show("Error Closing:" & ex.Message, Common.AppHeaderName)
            End Try

        Else
            Cursor.Current = Cursors.WaitCursor
            Cursor.Show()

            Me.InsertNewTest()

            Cursor.Current = Cursors.Default
            Cursor.Hide()
            Me.Refresh()
            Try
                objUpdateDAL.CloseConnection()
            Catch ex As Exception
                MessageBox.Show("CloseConnection:" & ex.Message, Common.AppHeaderName)
            End Try

        End If
        ' A database that could not be copied ended the install (CopyNewTestDB).
        If Me.IsDisposed Then Exit Sub

        Try
            If IO.Directory.Exists(BaseDir & "\Updates") Then
                IO.Directory.Delete(BaseDir & "\Updates", True)
            End If
        Catch ex As Exception
            MessageBox.Show("Error delete!", AppHeaderName)
        End Try


        Dim st As String
        If System.IO.File.Exists(BaseDir & "\Data\" & Me.TestID & ".sdf") Then
            st = System.IO.File.GetCreationTime(BaseDir & "\Data\" & Me.TestID & ".sdf").ToString()
        End If
        Dim ch As Integer = Convert.ToInt32(mdev.Encript(System.Text.Encoding.ASCII.GetBytes(st)))
        Dim iobj As New Settings.InterfaceR()
        iobj.InsertTestReg(Me.TestID, Me.TestVersion, 1, ch)

        ' The connections are closed and the reference is dropped before BaseUIObject is opened,
        ' which appears to take over from here.
        objDAL.CloseConnection()
        objDAL.CloseTestConnections()
        objDAL = Nothing
        Dim fm As New BaseUIObject()
        fm.Show()
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Closing the form disposes it, so any later IsDisposed check sees True.
    ''' </summary>
    Private Sub UpdateTests_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Me.Dispose()
    End Sub

    Public Sub RemoveSTest()
        objDAL.RemoveTest(Me.TestID)
        Dim iobj As Settings.InterfaceR
        ' For example, with TestID "A" and Data\A_Trial.sdf present, the registration "A_Trial" is
        ' deleted and the record "A_Trial" is removed as well as "A".
        If IO.File.Exists(Common.BaseDir & "\Data\" & Me.TestID & "_Trial" & ".sdf") Then
            iobj = New Settings.InterfaceR()
            iobj.DeleteTestReg(Me.TestID & "_Trial")
            objDAL.RemoveTest(Me.TestID & "_Trial")

        End If

    End Sub

    Public Sub RemoveTTest()
        objDAL.RemoveTest(Me.TestID)
    End Sub

#Region "Checks"

    ''' <summary>
    ''' This looks under SQL_CE_TestsRoot, while the copy and the check number use BaseDir\Data.
    ''' </summary>
    Private Function TestDBExists() As Boolean
        If System.IO.File.Exists(Common.SQL_CE_TestsRoot & Me.TestID & ".sdf") Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' The test is looked up by ID in the application's list. A read error is shown and counts as
    ''' not found, so no removal happens.
    ''' </summary>
    Private Function TestMTExists() As Boolean
        Dim alTest As New ArrayList()
        Dim t As New Test()
        Try
            alTest = _objApp.Tests
            For Each t In alTest
                If t.TestID = Me.TestID Then
                    Return True
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, AppHeaderName)
        End Try
        Return False
    End Function
#End Region

#Region "Insert"

    ''' <summary>
    ''' The order is record first, then database, then pictures. If the database copy failed, the
    ''' form is already disposed and the pictures are not moved.
    ''' </summary>
    Private Sub InsertNewTest()
        Me.InsertNewTestMT()
        Me.CopyNewTestDB()
        If Me.IsDisposed Then Exit Sub
        Me.CopyTestPictures()
    End Sub

    Private Sub InsertNewTestMT()
        objDAL.AddNewTestMT(Me.TestID)
    End Sub

    Private Sub CopyNewTestDB()
        Try
            ' Both connections are closed before the database file is replaced.
            objUpdateDAL.CloseConnection()
            objDAL.CloseConnection()

            ' The package database is always named after UTest. It is copied under the test's own
            ' ID and overwrites any older file. If the package has no database, nothing is copied
            ' and no error is raised.
            If System.IO.File.Exists(Common.BaseDir & "\Updates\" & Common.UTest & ".sdf") Then
                System.IO.File.Copy(Common.BaseDir & "\Updates\" & Common.UTest & ".sdf", Common.BaseDir & "\Data\" & Me.TestID & ".sdf", True)
            End If
        Catch ex As Exception
            MessageBox.Show("CopyTest:" & ex.Message, Common.AppHeaderName)
            ' Without its database the test is not installed: the package stays, and the next
            ' start installs it again over the record added here.
            Application.Exit()
            Me.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Existing pictures for the test are deleted, then the package's TImg folder is moved in
    ''' whole. A package without pictures leaves the test with none. Errors are shown and the
    ''' install goes on.
    ''' </summary>
    Private Sub CopyTestPictures()
        Try
            If Not IO.Directory.Exists(BaseDir & "\TImg") Then
                IO.Directory.CreateDirectory(BaseDir & "\TImg")
            End If
            If IO.Directory.Exists(BaseDir & "\TImg\" & Me.TestID) Then
                IO.Directory.Delete(BaseDir & "\TImg\" & Me.TestID, True)
            End If
            If IO.Directory.Exists(BaseDir & "\Updates\TImg") Then
                IO.Directory.Move(BaseDir & "\Updates\TImg", BaseDir & "\TImg\" & Me.TestID)
            End If
        Catch ex As Exception
            MessageBox.Show("UpdateTest:" & ex.Message, Common.AppHeaderName)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The background image is optional. If the file is missing, the picture box keeps its current
    ''' image.
    ''' </summary>
    Private Sub Load_Background()
        Dim stPath As String = Common.strBaseAImgPath & "TestUpdate.jpg"

        If System.IO.File.Exists(stPath) Then

            With PictureBox1
                If Not PictureBox1.Image Is Nothing Then
                    PictureBox1.Image.Dispose()
                End If
                Me.PictureBox1.Image = New Bitmap(IO.Path.GetFullPath(stPath))
                Me.PictureBox1.Size = New Size(240, 300)
            End With
        End If

    End Sub

    ''' <summary>
    ''' Each step has its own Try block, so a failed close does not stop the attempt to delete the
    ''' folder.
    ''' </summary>
    Public Sub DeleteUpdateDir()
        Try
            objUpdateDAL.CloseConnection()
        Catch ex As Exception
            MessageBox.Show("Error: Closing Connection:" & ex.Message, Common.AppHeaderName)
        End Try

        Try
            If IO.Directory.Exists(BaseDir & "\Updates") Then
                IO.Directory.Delete(BaseDir & "\Updates", True)
            End If
        Catch ex As Exception
            MessageBox.Show("Error: Delete Updates folder!", Common.AppHeaderName)
        End Try
    End Sub

End Class
