' Reads and updates the content of one test: its settings row in MasterTests and its Categories,
' Questions and Answers rows. The DB Access queries run on the connection that Me(TestID) returns
' for the given test. The settings update runs on CN and also on that connection. Each read hands
' back an open SqlCeDataReader, which the caller reads and closes; the Finally block disposes the
' command before the caller gets the reader. Text values are bound through AddTextParameter, while
' numbers are joined into the SQL as quoted literals.
Imports System.Data.SqlServerCe
Imports System.Data.Common

Partial Public Class AppObjDAL

#Region "Test Settings"
    ''' <summary>
    ''' The same UPDATE runs on the main database and on the connection returned by Me(TestID), so
    ''' both copies of the test's MasterTests row agree; a custom test has no database of its own,
    ''' so only its main row changes. The main database is updated first. If the second update
    ''' fails, it returns False with the main copy already changed.
    ''' </summary>
    Public Function UpdateTestSettings(ByVal TestID As String, ByVal DisplayImgs As Boolean, ByVal PercentageToPass As Integer, ByVal ElapseTime As String) As Boolean
        Dim strSql As String
        Dim cmd As SqlCeCommand
        Dim cmd1 As SqlCeCommand


        ' DisplayImgs becomes the text "True" or "False" and PercentageToPass is joined as a
        ' quoted literal, e.g. 70 gives PercentageToPass='70'; only the timer and TestID are bound
        ' as parameters.
        strSql = "UPDATE MasterTests SET  DisplayIm='" & _
                      DisplayImgs.ToString() & _
                        "' , PercentageToPass='" & _
                      PercentageToPass & _
                        "' , Timer= @ElapseTime" & _
                        " Where TestID= @TestID" & _
                       " "
        cmd = New SqlCeCommand(strSql, CN)
        ' cmd1 is built even when Me(TestID) is Nothing, as for a custom test; the check before
        ' its ExecuteNonQuery decides whether it runs at all.
        cmd1 = New SqlCeCommand(strSql, Me(TestID))
        AddTextParameter(cmd, "@ElapseTime", ElapseTime)
        AddTextParameter(cmd, "@TestID", TestID)
        ' Each command gets its own pair of parameters with the same values, so both copies of the
        ' row receive the same timer and match on the same TestID.
        AddTextParameter(cmd1, "@ElapseTime", ElapseTime)
        AddTextParameter(cmd1, "@TestID", TestID)
        Try
            cmd.ExecuteNonQuery()
            If Not Me(TestID) Is Nothing Then cmd1.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            ' The exception itself is discarded, so the caller learns only False, whichever of the
            ' two updates failed.
            Return False
        Finally
            cmd.Dispose()
            cmd1.Dispose()
        End Try
    End Function
#End Region

#Region "DB Access"
    Public Function GetCategories(ByVal TestID As String) As SqlCeDataReader
        Dim strSql As String
        Dim cmd As SqlCeCommand

        strSql = "SELECT CatID, Description FROM Categories Where TestID= @TestID ORDER BY ID"
        cmd = New SqlCeCommand(strSql, Me(TestID))
        AddTextParameter(cmd, "@TestID", TestID)
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlCeException
            ' An SqlCeException with a blank message is swallowed here; the function then ends
            ' without a Return and hands the caller Nothing instead of a reader.
            If Trim(ex.Message) <> "" Then Throw ex
        Catch ex As Exception
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function GetQuestions(ByVal TestID As String) As SqlCeDataReader
        Dim strSql As String
        Dim cmd As SqlCeCommand

        strSql = "SELECT QuestID, TestID, CatID, Overview, Img, mImg, Ord FROM Questions Where TestID= @TestID ORDER BY Ord"
        cmd = New SqlCeCommand(strSql, Me(TestID))
        AddTextParameter(cmd, "@TestID", TestID)
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then Throw ex
        Catch ex As Exception
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function GetQuestionByID(ByVal TestID As String, ByVal QuestID As Integer) As SqlCeDataReader
        Dim strSql As String
        Dim cmd As SqlCeCommand

        ' The LEFT OUTER JOINs keep the question even when it has no SMK code or its code has no
        ' CFR entry; those columns then come back as DBNull. RTrim on both sides lets codes padded
        ' with trailing spaces still match. The result carries two columns named SMKCode and two
        ' named CFRCode, so they are told apart by position.
        strSql = "SELECT a.QuestID, a.TestID, a.CatID, a.Overview, " & _
                " a.Img, a.mImg, a.Ord , a.SMKCode, b.SMKCode, b.Description as SMKDescription, b.CFRCode, c.CFRCode, c.Description as CFRDescription " & _
                " FROM Questions as a LEFT OUTER JOIN SMKCodes as b ON RTrim(a.SMKCode)=RTrim(b.SMKCode) LEFT OUTER JOIN CFRCodes as c ON RTrim(b.CFRCode)=RTrim(c.CFRCode) Where TestID= @TestID" & _
                " AND QuestID='" & QuestID & "' ORDER BY Ord"
        cmd = New SqlCeCommand(strSql, Me(TestID))
        AddTextParameter(cmd, "@TestID", TestID)
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then Throw ex
        Catch ex As Exception
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function GetQuestionsByCat(ByVal TestID As String, ByVal CatID As Integer) As SqlCeDataReader
        Dim strSql As String
        Dim cmd As SqlCeCommand

        ' CatID is joined as a quoted literal, e.g. CatID 4 adds AND CatID='4'; the rows keep the
        ' Ord order.
        strSql = "SELECT QuestID, TestID, CatID, Overview, " & _
                " Img, mImg, Ord FROM Questions Where TestID= @TestID" & _
                " AND CatID='" & CatID & "' ORDER BY Ord"
        cmd = New SqlCeCommand(strSql, Me(TestID))
        AddTextParameter(cmd, "@TestID", TestID)
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then Throw ex
        Catch ex As Exception
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function GetAnswers(ByVal QuestID As String, ByVal TestID As String) As SqlCeDataReader
        Dim strSql As String
        Dim cmd As SqlCeCommand

        ' Only QuestID filters the rows; TestID serves solely to pick the connection from
        ' Me(TestID).
        strSql = "SELECT AnsID, QuestID, AText, Valid, " & _
                "Img, mImg, Ord FROM Answers Where QuestID= @QuestID" & _
                " ORDER BY Ord"
        cmd = New SqlCeCommand(strSql, Me(TestID))
        AddTextParameter(cmd, "@QuestID", QuestID)
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then Throw ex
        Catch ex As Exception
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

#End Region

End Class
