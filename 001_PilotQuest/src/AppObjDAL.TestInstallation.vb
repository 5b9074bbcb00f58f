' Installs and uninstalls tests. RemoveTest removes a test in a fixed order: the custom tests
' built on it with their history, its picture folder under BaseDir\TImg, its own history, its .sdf
' file under BaseDir\Data, and last its MasterTests row. AddNewTestMT writes a MasterTests row
' only for a test found in _objAppUpdate.Tests, and it copies that entry's settings. The final
' DELETE in RemoveTest and both statements in AddNewTestMT discard their database errors.
' OpenConnection and CloseConnection open and close CN.
Imports System.Data.SqlServerCe
Imports System.Data.Common
Imports System.IO

Partial Public Class AppObjDAL

    Public Sub RemoveTest(ByVal TestID As String)


        RemoveCustomedTests(TestID)
        RemovePictures(TestID)
        RemoveTestFromHistory(TestID)
        RemoveTestDB(TestID)

        Dim strSql As String
        Dim cmd As SqlCeCommand
        strSql = "DELETE FROM MasterTests  WHERE TestID= @TestID "
        cmd = New SqlCeCommand(strSql, CN)
        AddTextParameter(cmd, "@TestID", TestID)
        Try
            ' A failure of this DELETE is discarded, so the row can stay behind with no sign to
            ' the caller.
            cmd.ExecuteNonQuery()
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then
            End If

        Catch ex As Exception

        Finally
            cmd.Dispose()
        End Try

    End Sub


    ' Removes all customized Tests for the test specified 
    Public Sub RemoveCustomedTests(ByVal TestID As String)
        Dim al As New ArrayList
        Dim ctest As New Test
        Dim ex As Exception
        Try
            al = _objApp.Tests
            For Each ctest In al
                ' A custom test is recognized by its Base holding this TestID; its history rows
                ' are deleted before ctest.Remove is called for it.
                If ctest.Base = TestID Then
                    RemoveTestFromHistory(ctest.TestID)
                    ctest.Remove()
                End If
            Next
        Catch ex
            ' An error stops the loop at the failing test and is only shown in a message box;
            ' RemoveTest then carries on with its next step.
            MessageBox.Show(ex.Message, AppHeaderName)
        End Try
    End Sub

    Public Sub RemovePictures(ByVal TestID As String)
        If Directory.Exists(BaseDir & "\TImg\" & TestID) Then
            Directory.Delete(BaseDir & "\TImg\" & TestID, True)
        End If
    End Sub

    Public Sub RemoveTestDB(ByVal TestID As String)
        ' The test's connection is closed before the file is deleted, because an open connection
        ' keeps the .sdf file in use.
        If Not Me(TestID) Is Nothing Then
            Me(TestID).Close()
        End If
        If File.Exists(BaseDir & "\Data\" & TestID & ".sdf") Then
            File.Delete(BaseDir & "\Data\" & TestID & ".sdf")
        End If
    End Sub

    '**** This function adds a new test to the local MT database
    Public Sub AddNewTestMT(ByVal TestID As String)
        Dim strSql As String
        Dim cmd2 As SqlCeCommand
        Dim NextID As Integer
        Dim AddNewTest As Integer
        Dim al As New ArrayList
        Dim tst As New TestUpdate

        'Check if the new test belongs to the database from which the user made the app version first time
        AddNewTest = 0
        Try
            al = _objAppUpdate.Tests
            ' After Exit For, tst still refers to the matching entry, and the INSERT below reads
            ' its description, version and settings from it; when nothing matches, AddNewTest
            ' stays 0 and nothing is written.
            For Each tst In al
                If tst.TestID = TestID Then
                    AddNewTest = 1
                    Exit For
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, AppHeaderName)
        End Try

        If AddNewTest = 1 Then
            strSql = "SELECT ID FROM MasterTests ORDER BY ID"
            Dim cmd As SqlCeCommand

            cmd = New SqlCeCommand(strSql, CN)
            Try
                ' If this query fails, the error is discarded and NextID keeps its initial 0.
                NextID = GetNextIDNo("", cmd.ExecuteReader())
            Catch ex As SqlCeException
                If Trim(ex.Message) <> "" Then
                End If

            Catch ex As Exception
                If Trim(ex.Message) <> "" Then
                End If

            Finally
                cmd.Dispose()
            End Try

            ' Base is written as an empty string, which GetTestDescription and GetBaseTest treat
            ' as a base test rather than a custom one.
            strSql = "INSERT INTO MasterTests(ID, TestID, Description, Version, Base, DisplayIm, PercentageToPass, Timer) " & _
                    " Values('" & NextID.ToString & "', @TestID, @Description, @Version,'','" & tst.DisplayImgs.ToString & "','" & tst.PercentageToPass.ToString & "','" & tst.ElapseTime.ToString & "')"

            cmd2 = New SqlCeCommand(strSql, CN)
            AddTextParameter(cmd2, "@TestID", TestID)
            AddTextParameter(cmd2, "@Description", tst.Description)
            AddTextParameter(cmd2, "@Version", tst.Version)

            Try
                cmd2.ExecuteNonQuery()
            Catch ex As SqlCeException
                If Trim(ex.Message) <> "" Then
                End If

            Catch ex As Exception
                If Trim(ex.Message) <> "" Then
                End If

            Finally
                cmd2.Dispose()

            End Try
        End If
    End Sub
    Public Sub CloseConnection()
        CN.Close()
    End Sub

    Public Sub OpenConnection()
        ' Opening only when the state is not Open lets callers invoke this repeatedly without the
        ' error raised by opening an already open connection.
        If CN.State <> ConnectionState.Open Then
            CN.Open()
        End If
    End Sub
End Class
