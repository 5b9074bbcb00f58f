' Runs the SQL for the Users, MasterTests, CustomTestAttributes, Config, TestReviews, History and
' help tables, all on CN. New keys for users, tests and history records come from GetNextIDNo,
' which reads every existing key and returns the highest plus one, so each such insert is preceded
' by a full read of that key column. Results are either returned as open readers for the caller to
' consume or copied into ArrayLists of ObjHistory, objHelpChapter, ObjTopic and similar objects.
' Error handling differs per method: some show a message box and rethrow, some turn the error into
' False or an empty value, and some rethrow without a message. Flags such as DefaultUser and
' DisplayIm are stored as text.
Imports System.Data.SqlServerCe
Imports System.Data.Common
Partial Public Class AppObjDAL
    Inherits BaseObjDAL
    Public Function CheckDBExistence() As Boolean
        ' Only checks that a file exists at SQL_CE_PilotQuestDB; it does not open the database.
        Return System.IO.File.Exists(SQL_CE_PilotQuestDB)
    End Function

#Region " Generic Database Functions "

    ''' <summary>
    ''' Returns one more than the largest value in the reader's first column, reading every row and
    ''' then closing the reader; an empty result gives 1. Example: IDs 1, 2 and 5 give 6, so a gap
    ''' left by a deleted row is not reused while a higher ID exists. A DBNull in that column makes
    ''' CInt throw.
    ''' </summary>
    Private Function GetNextIDNo(ByVal pat As String, ByVal dr As SqlCeDataReader) As Integer
        Dim intID As Integer
        Dim MaxNo As Integer = 0
        While (dr.Read())
            intID = CInt(dr(0)) : If intID > MaxNo Then MaxNo = intID
        End While
        dr.Close()
        Return MaxNo + 1
    End Function

    Private Shared Sub AddTextParameter(ByVal cmd As SqlCeCommand, ByVal name As String, ByVal value As String)
        ' Concatenating with "" turns a Nothing value into an empty string, so every text
        ' parameter is bound to a String and never to null; e.g. a missing call sign is sent as
        ' "".
        cmd.Parameters.Add(New SqlCeParameter(name, value & ""))
    End Sub

#End Region

#Region "Users Table"


    ''' <summary>
    ''' Returns an open reader over all users in UserID order; the caller reads and closes it.
    ''' Errors are shown in a message box and then rethrown.
    ''' </summary>
    Public Function GetUsers() As SqlCeDataReader
        Dim strSql As String
        Dim cmd As SqlCeCommand
        strSql = "SELECT UserID, UserName, CallSign FROM Users ORDER BY UserID"
        cmd = New SqlCeCommand(strSql, CN)
        Try
            Return cmd.ExecuteReader()
        Catch ex As SqlCeException
            MsgBox(ex.Message)
            Throw ex
        Catch ex As Exception
            MsgBox(ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function GetDefaultUserIDname() As IDName
        Dim strSql As String
        Dim cmd As SqlCeCommand
        Dim dr As SqlCeDataReader
        ' DefaultUser is a text flag compared against 'true'; if several rows carry it, only the
        ' first one read is used.
        strSql = "SELECT UserID, UserName, CallSign,DefaultUser FROM Users where DefaultUser= 'true'"

        cmd = New SqlCeCommand(strSql, CN)
        Try
            dr = cmd.ExecuteReader()
            If dr.Read() Then
                ' IDName receives UserID, UserName and CallSign in that order; Nothing is returned
                ' when no user is flagged.
                Return New IDName(dr(0), dr(1), dr(2))
            Else
                Return Nothing
            End If
        Catch ex As SqlCeException
            MsgBox(ex.Message)
            Throw ex
        Catch ex As Exception
            MsgBox(ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function GetDefaultUser() As String
        Dim strSql As String
        Dim cmd As SqlCeCommand
        Dim dr As SqlCeDataReader
        strSql = "SELECT UserID, UserName, CallSign,DefaultUser FROM Users where DefaultUser= 'true'"

        cmd = New SqlCeCommand(strSql, CN)
        Try
            dr = cmd.ExecuteReader()
            If dr.Read() Then
                ' Column 2 is CallSign. With no flagged row the function ends without a Return and
                ' yields Nothing.
                Return dr(2)
            End If
        Catch ex As SqlCeException
            MsgBox(ex.Message)
            Throw ex
        Catch ex As Exception
            MsgBox(ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function GetDefaultUserIndex() As Integer
        Dim strSql As String
        Dim cmd As SqlCeCommand
        Dim dr As SqlCeDataReader
        strSql = "SELECT UserID, UserName, CallSign,DefaultUser FROM Users where DefaultUser= 'true'"

        cmd = New SqlCeCommand(strSql, CN)
        Try
            dr = cmd.ExecuteReader()
            If dr.Read() Then
                ' Gives 0 when no user is flagged; AddUser numbers users from 1 through
                ' GetNextIDNo, so 0 is never an ID it has assigned.
                Return Convert.ToInt32(dr(0))
            Else
                Return 0
            End If
        Catch ex As SqlCeException
            MsgBox(ex.Message)
            Throw ex
        Catch ex As Exception
            MsgBox(ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function GetDefaultUserName() As String
        Dim strSql As String
        Dim cmd As SqlCeCommand
        Dim dr As SqlCeDataReader
        strSql = "SELECT UserID, UserName, CallSign,DefaultUser FROM Users where DefaultUser= 'true'"

        cmd = New SqlCeCommand(strSql, CN)
        Try
            dr = cmd.ExecuteReader()
            If dr.Read() Then
                ' Column 1 is UserName; with no flagged row the function yields Nothing.
                Return dr(1)
            End If
        Catch ex As SqlCeException
            MsgBox(ex.Message)
            Throw ex
        Catch ex As Exception
            MsgBox(ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function GetUserName(ByVal ID As Integer) As String
        Dim strSql As String
        Dim cmd As SqlCeCommand
        Dim dr As SqlCeDataReader
        ' ID is joined in as a quoted literal, e.g. 3 gives UserID= '3'; a missing user makes the
        ' function yield Nothing.
        strSql = "SELECT UserName FROM Users where UserID= '" & ID.ToString & "'"
        cmd = New SqlCeCommand(strSql, CN)
        Try
            dr = cmd.ExecuteReader()
            If dr.Read() Then
                Return dr(0)
            End If
        Catch ex As SqlCeException
            MsgBox(ex.Message)
            Throw ex
        Catch ex As Exception
            MsgBox(ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function IsDefaultUser(ByVal CallSign As String) As Boolean
        Dim strSql As String
        Dim cmd As SqlCeCommand
        Dim dr As SqlCeDataReader
        strSql = "SELECT DefaultUser FROM Users where CallSign= @CallSign"
        cmd = New SqlCeCommand(strSql, CN)
        AddTextParameter(cmd, "@CallSign", CallSign)
        Try
            dr = cmd.ExecuteReader()
            If dr.Read() Then
                ' The flag counts only when the stored text equals "true"; any other value, a
                ' missing user or an error all give False.
                If dr(0) = "true" Then Return True Else Return False
            Else
                Return False
            End If
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then Return False
        Catch ex As Exception
            If Trim(ex.Message) <> "" Then Return False
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function SetDefaultUser(ByVal ID As Integer) As Boolean
        Dim strSql As String
        Dim cmd As SqlCeCommand
        Dim OldCallSign As String
        ' The current default's call sign is read first. If no user is flagged, GetDefaultUser
        ' yields Nothing, AddTextParameter binds "", and the clearing UPDATE matches only rows
        ' with an empty call sign.
        OldCallSign = GetDefaultUser()

        'remove the tag from the original default user
        strSql = " UPDATE Users SET  DefaultUser ='false'  WHERE CallSign = @CallSign"
        cmd = New SqlCeCommand(strSql, CN)
        AddTextParameter(cmd, "@CallSign", OldCallSign)
        Try
            ' If clearing fails, the method returns False before the new user is marked, so the
            ' old flag stays where it was.
            cmd.ExecuteNonQuery()
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then Return False
        Catch ex As Exception
            If Trim(ex.Message) <> "" Then Return False
        Finally
            cmd.Dispose()
        End Try

        'add the new default user
        strSql = " UPDATE Users SET  DefaultUser ='true'  WHERE UserID = '" & ID.ToString & "'"
        cmd = New SqlCeCommand(strSql, CN)
        Try
            ' The two updates are separate statements; if this one fails after the first
            ' succeeded, no row is left flagged as default.
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then Return False
        Catch ex As Exception
            If Trim(ex.Message) <> "" Then Return False
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function UserExists(ByVal CallSign As String) As Boolean
        Dim strSql As String
        Dim cmd As SqlCeCommand
        Dim dr As SqlCeDataReader
        ' A match on CallSign alone decides the result; any error also gives False.
        strSql = "SELECT CallSign FROM Users where CallSign = @CallSign"
        cmd = New SqlCeCommand(strSql, CN)
        AddTextParameter(cmd, "@CallSign", CallSign)
        Try
            dr = cmd.ExecuteReader()
            If dr.Read() Then Return True Else Return False
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then Return False
        Catch ex As Exception
            If Trim(ex.Message) <> "" Then Return False
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function AddUser(ByVal UserName As String, ByVal CallSign As String) As Boolean
        Dim strSql As String
        Dim cmd As SqlCeCommand
        Dim NextUserID As Integer
        strSql = "SELECT UserID FROM Users ORDER BY UserID"
        cmd = New SqlCeCommand(strSql, CN)
        Try
            NextUserID = GetNextIDNo("", cmd.ExecuteReader())
            ' A duplicate call sign is reported to the user and rejected before any insert; the
            ' Finally block still disposes the command.
            If UserExists(CallSign) Then System.Windows.Forms.MessageBox.Show("The nickname that you entered already exists!", AppHeaderName) : Return False
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then Return False
        Catch ex As Exception
            If Trim(ex.Message) <> "" Then Return False
        Finally
            cmd.Dispose()
        End Try
        'Update the UserTable
        strSql = "INSERT INTO Users(UserID, UserName, CallSign, DefaultUser) " & _
               "Values('" & NextUserID.ToString & "', @UserName, @CallSign,'false')"

        ' New users are always inserted with DefaultUser 'false'; only SetDefaultUser turns the
        ' flag on.
        cmd = New SqlCeCommand(strSql, CN)
        AddTextParameter(cmd, "@UserName", UserName)
        AddTextParameter(cmd, "@CallSign", CallSign)
        Try
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then
            End If
            Return False
        Catch ex As Exception
            If Trim(ex.Message) <> "" Then Return False
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function UpdateUser(ByVal oldCallSign As String, ByVal UserName As String, ByVal newCallSign As String) As Boolean
        Dim strSql As String
        Dim cmd As SqlCeCommand
        ' The row is found by its current call sign, so callers pass the old one even when only
        ' the name changes.
        strSql = "UPDATE Users SET  CallSign = @NewCallSign , UserName = @UserName  WHERE CallSign = @OldCallSign"

        cmd = New SqlCeCommand(strSql, CN)
        AddTextParameter(cmd, "@NewCallSign", newCallSign)
        AddTextParameter(cmd, "@UserName", UserName)
        AddTextParameter(cmd, "@OldCallSign", oldCallSign)
        Try
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then Return False
        Catch ex As Exception
            If Trim(ex.Message) <> "" Then Return False
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function RemoveUser(ByVal CallSign As String) As Boolean
        Dim strSql As String
        Dim cmd As SqlCeCommand

        ' Before the default user is deleted, another user is made default; if no other user
        ' exists, the method returns False and deletes nothing, so the last default user cannot be
        ' removed.
        If IsDefaultUser(CallSign) Then
            Dim cmd2 As SqlCeCommand
            Dim dr2 As SqlCeDataReader

            ' There is no ORDER BY, so the new default is whichever remaining user the engine
            ' returns first.
            strSql = "SELECT UserID FROM Users where CallSign <> @CallSign"

            cmd2 = New SqlCeCommand(strSql, CN)
            AddTextParameter(cmd2, "@CallSign", CallSign)
            Try
                dr2 = cmd2.ExecuteReader()
                If dr2.Read() Then
                    ' dr2(0) is converted to SetDefaultUser's Integer parameter; the delete below
                    ' goes ahead whatever SetDefaultUser returns.
                    SetDefaultUser(dr2(0))
                Else
                    Return False
                End If
            Catch ex As SqlCeException
                If Trim(ex.Message) <> "" Then Return False
            Catch ex As Exception
                If Trim(ex.Message) <> "" Then Return False
            Finally
                cmd2.Dispose()
            End Try
        End If

        ' Only the Users row is deleted; the user's History and TestReviews rows are removed by
        ' DeleteTestsForUser.
        strSql = "DELETE from Users WHERE CallSign = @CallSign"

        cmd = New SqlCeCommand(strSql, CN)
        AddTextParameter(cmd, "@CallSign", CallSign)
        Try
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then Return False
        Catch ex As Exception
            If Trim(ex.Message) <> "" Then Return False
        Finally
            cmd.Dispose()
        End Try
    End Function

#End Region

#Region " Test Table "

    Public Function GetTests() As SqlCeDataReader
        Dim strSql As String
        Dim cmd As New SqlCeCommand
        ' Lists base and custom tests together in TestID order; a custom test is one whose Base is
        ' not empty.
        strSql = "SELECT TestID, Description, Version, Base , DisplayIM, PercentageToPass, Timer FROM MasterTests ORDER BY TestID"
        Try
            cmd = New SqlCeCommand(strSql, CN)
            Return cmd.ExecuteReader()
        Catch ex As SqlCeException
            Throw ex
        Catch ex As Exception
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function GetAttributes(ByVal TestID As String) As SqlCeDataReader
        Dim strSql As String
        Dim cmd As SqlCeCommand
        ' Reads the Type and Code pairs that AddCTest stored for a custom test, ordered by Type.
        strSql = "SELECT Type, Code FROM CustomTestAttributes Where TestID= @TestID ORDER BY Type"
        cmd = New SqlCeCommand(strSql, CN)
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

    Public Function GetTestDescription(ByVal TestID As String) As String
        Dim strSql As String
        Dim cmd As New SqlCeCommand
        Dim dr As SqlCeDataReader
        strSql = "SELECT  Description,Version,Base FROM MasterTests where TestID= @TestID"
        Try
            cmd = New SqlCeCommand(strSql, CN)
            AddTextParameter(cmd, "@TestID", TestID)
            dr = cmd.ExecuteReader()
            If dr.Read() Then
                ' An empty Base marks a base test, which gets its version appended; e.g.
                ' Description "Alpha" and Version "3" give "Alpha / V3". A custom test returns its
                ' description alone, and an unknown TestID gives "".
                If Trim(dr("Base")) = "" Then
                    Return Trim(dr("Description") + " / V" + dr("Version"))
                Else
                    Return Trim(dr("Description"))
                End If
            Else
                Return ""
            End If
        Catch ex As SqlCeException
            Throw ex
        Catch ex As Exception
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function UpdateCTest(ByVal TestID As String, ByVal Description As String, ByVal Type As String, ByVal Code As String) As Boolean
        Dim strSql As String
        Dim cmd As SqlCeCommand
        ' The description is changed first; if that fails, False is returned and the attributes
        ' are left untouched.
        strSql = "UPDATE MasterTests SET  Description= @Description Where TestID= @TestID "
        cmd = New SqlCeCommand(strSql, CN)
        AddTextParameter(cmd, "@Description", Description)
        AddTextParameter(cmd, "@TestID", TestID)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then
            End If
            Return False
        Catch ex As Exception
            Return False
        Finally
            cmd.Dispose()
        End Try

        ' Every CustomTestAttributes row with this TestID is updated; AddCTest writes one such row
        ' per custom test.
        strSql = "UPDATE CustomTestAttributes SET  Type= @Type , Code= @Code  Where TestID= @TestID "
        cmd = New SqlCeCommand(strSql, CN)
        AddTextParameter(cmd, "@Type", Type)
        AddTextParameter(cmd, "@Code", Code)
        AddTextParameter(cmd, "@TestID", TestID)
        Try
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then
            End If
            Return False
        Catch ex As Exception
            Return False
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function AddCTest(ByVal TestID As String, ByVal Description As String, ByVal Version As String, ByVal Type As String, ByVal Code As String) As Boolean
        Dim strSql As String
        Dim cmd, cmd2, cmd3 As SqlCeCommand
        Dim NextID As Integer
        ' One NextID serves as the new row's ID and as the suffix of the new TestID, e.g. base
        ' TestID "ABC" with NextID 7 gives "ABC7".
        strSql = "SELECT ID FROM MasterTests ORDER BY ID"
        cmd = New SqlCeCommand(strSql, CN)
        Try
            NextID = GetNextIDNo("", cmd.ExecuteReader())
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then Return False
        Catch ex As Exception
            If Trim(ex.Message) <> "" Then Return False
        Finally
            cmd.Dispose()
        End Try

        ' The base test's ID goes into Base, which makes the new row a custom test; its display
        ' flag, pass mark and timer start at 'true', '70' and '02:00:00'.
        strSql = "INSERT INTO MasterTests(ID, TestID, Description, Version, Base, DisplayIm, PercentageToPass, Timer) " & _
                " Values('" & NextID & "', @NewTestID, @Description, @Version, @TestID,'true','70','02:00:00')"

        cmd2 = New SqlCeCommand(strSql, CN)
        AddTextParameter(cmd2, "@NewTestID", TestID & NextID)
        AddTextParameter(cmd2, "@Description", Description)
        AddTextParameter(cmd2, "@Version", Version)
        AddTextParameter(cmd2, "@TestID", TestID)
        Try
            cmd2.ExecuteNonQuery()
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then
            End If
            Return False
        Catch ex As Exception
            If Trim(ex.Message) <> "" Then Return False
        Finally
            cmd2.Dispose()
        End Try

        ' The attributes row is keyed by the same composed TestID as the MasterTests row, which is
        ' how GetAttributes, UpdateCTest and RemoveCTest find it.
        strSql = "INSERT CustomTestAttributes(TestID, Type, Code) " & _
               " Values(@NewTestID, @Type, @Code)"
        cmd3 = New SqlCeCommand(strSql, CN)
        AddTextParameter(cmd3, "@NewTestID", TestID & NextID)
        AddTextParameter(cmd3, "@Type", Type)
        AddTextParameter(cmd3, "@Code", Code)
        Try
            cmd3.ExecuteNonQuery()
            Return True
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then
            End If
            Return False
        Catch ex As Exception
            If Trim(ex.Message) <> "" Then Return False
        Finally
            cmd3.Dispose()
        End Try
    End Function

    Public Function RemoveCTest(ByVal TestID As String) As Boolean
        Dim strSql As String
        Dim cmd, cmd2 As SqlCeCommand
        ' The MasterTests row goes first and the attributes row second; a failure of the first
        ' DELETE returns False and leaves the attributes in place.
        strSql = "DELETE FROM MasterTests  WHERE TestID= @TestID "
        cmd = New SqlCeCommand(strSql, CN)
        AddTextParameter(cmd, "@TestID", TestID)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then
            End If
            Return False
        Catch ex As Exception
            Return False
        Finally
            cmd.Dispose()
        End Try

        strSql = "DELETE FROM CustomTestAttributes  WHERE TestID= @TestID "
        cmd2 = New SqlCeCommand(strSql, CN)
        AddTextParameter(cmd2, "@TestID", TestID)
        Try
            cmd2.ExecuteNonQuery()
            Return True
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then
            End If
            Return False
        Catch ex As Exception
            Return False
        Finally
            cmd2.Dispose()
        End Try
    End Function

#End Region

#Region "Config Table"

    Public Function UpdateTestLayout(ByVal CFont As String, ByVal CFontSize As Integer) As Boolean
        Dim strSql As String
        Dim cmd As SqlCeCommand
        ' Only the Config row with ConfigID '0' is changed, the same row GetFaceFont and
        ' GetSizeFont read; the font name is bound and the size is joined as a literal, e.g. 12
        ' gives CFontSize='12'.
        strSql = " UPDATE Config SET  CFont= @CFont , CFontSize='" & CFontSize & "' WHERE ConfigID = '0'"

        cmd = New SqlCeCommand(strSql, CN)
        AddTextParameter(cmd, "@CFont", CFont)
        Try
            cmd.ExecuteNonQuery()
            Return True
        Catch e As Exception
            ' Exception.ToString includes the stack trace, so the message box shows the full error
            ' text before False is returned.
            MessageBox.Show(e.ToString, AppHeaderName)
            Return False
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function GetConfigByID(ByVal ConfigID As Integer) As SqlCeDataReader
        Dim strSql As String
        Dim cmd As SqlCeCommand
        ' The reader returns ConfigID, CFont and CFontSize at positions 0 to 2; GetFaceFont reads
        ' position 1 and GetSizeFont position 2.
        strSql = "SELECT ConfigID, CFont, CFontSize FROM Config Where ConfigID='" & ConfigID.ToString & "' "
        cmd = New SqlCeCommand(strSql, CN)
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

    Public Function GetFaceFont() As String
        Dim fFont As String
        Dim dr As SqlCeDataReader
        Try
            dr = GetConfigByID(0)
            If dr.Read() Then
                ' Without a Config row 0, fFont stays Nothing and that is returned.
                fFont = dr(1)
            End If
            Return fFont
        Catch ex As Exception
            Throw ex
        Finally
            dr.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' The size round-trips through a String variable. When Config row 0 is missing, fontSize
    ''' stays Nothing and CInt turns it into 0.
    ''' </summary>
    Public Function GetSizeFont() As Integer
        Dim fontSize As String
        Dim dr As SqlCeDataReader
        Try
            dr = GetConfigByID(0)
            If dr.Read() Then
                fontSize = Convert.ToInt32(dr(2))
            End If
            Return CInt(fontSize)
        Catch ex As Exception
            Throw ex
        Finally
            dr.Dispose()
        End Try

    End Function

#End Region

#Region "Reviews Table"

    Public Function GetReviews(ByVal RID As Integer) As SqlCeDataReader
        Dim strSql As String
        Dim cmd As SqlCeCommand
        ' Returns the per-category rows that InsertReviewRecord wrote for one history record,
        ' matched by RID.
        strSql = "SELECT CatID, NoQuest, Percentage FROM  TestReviews where RID = '" & RID.ToString & "'"
        cmd = New SqlCeCommand(strSql, CN)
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

#Region "History Table"

    Public Function InsertHistoryRecord(ByVal objHistoryRecord As ObjHistory) As Boolean
        Dim cmd As SqlCeCommand
        Dim strSql, str As String
        Dim NextRID, i As Integer
        strSql = "SELECT RID FROM History ORDER BY RID"
        cmd = New SqlCeCommand(strSql, CN)
        Try
            ' NextRID becomes both the History key and the RID on every review row, tying the
            ' reviews to this attempt.
            NextRID = GetNextIDNo("", cmd.ExecuteReader())
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then Return False
        Catch ex As Exception
            If Trim(ex.Message) <> "" Then Return False
        Finally
            cmd.Dispose()
        End Try

        If objHistoryRecord.Completed = True Then i = 1 Else i = 0
        ' The "u" pattern gives yyyy-MM-dd HH:mm:ssZ with the invariant culture; Substring drops
        ' the final Z, so the stored text is yyyy-MM-dd HH:mm:ss, which Date.Parse reads back in
        ' the history queries.
        str = objHistoryRecord.TestDate.ToString("u", Globalization.DateTimeFormatInfo.InvariantInfo)

        ' Only TestID is bound; UserID, RID, the date text, the 1 or 0 flag and Percentage are
        ' joined as quoted literals.
        strSql = "INSERT INTO History(TestID, UserID, RID, TestDate, Completed, Percentage)" & _
               " Values(@TestID,'" & objHistoryRecord.UserID.ToString & "','" & NextRID.ToString & "','" & str.Substring(0, str.Length - 1) & "','" & i.ToString & "','" & objHistoryRecord.Percentage.ToString & "')"

        cmd = New SqlCeCommand(strSql, CN)
        AddTextParameter(cmd, "@TestID", objHistoryRecord.TestID)
        Try
            cmd.ExecuteNonQuery()
            Dim objreview As New ObjReview
            ' Reviews are inserted one by one after the History row exists; True is returned once
            ' the loop ends, whatever each InsertReviewRecord returned.
            For Each objreview In objHistoryRecord.Reviews
                InsertReviewRecord(objreview, NextRID)
            Next
            Return True
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then
            End If
            Return False
        Catch ex As Exception
            If Trim(ex.Message) <> "" Then Return False
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function InsertReviewRecord(ByVal objReviewRecord As ObjReview, ByVal RID As Integer) As Boolean
        Dim cmd As SqlCeCommand
        Dim strSql As String

        ' All four values are numbers joined as quoted literals, e.g. RID 5 and CatID 2 give
        ' '5','2'.
        strSql = "INSERT INTO TestReviews(RID, CatID, NoQuest, Percentage)" & _
               " Values('" & RID.ToString & "','" & objReviewRecord.CatID.ToString & "','" & objReviewRecord.NoQuest.ToString & "','" & objReviewRecord.Percentage.ToString & "')"

        cmd = New SqlCeCommand(strSql, CN)
        Try
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then
            End If
            Return False
        Catch ex As Exception
            If Trim(ex.Message) <> "" Then Return False
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function GetTestsByUserID(ByVal UserID As Integer) As ArrayList
        Dim dr As SqlCeDataReader
        Dim cmd As SqlCeCommand
        Dim strSql As String
        Dim al As New ArrayList
        Dim d As Date
        Dim boolCompleted As Boolean

        ' Builds one ObjHistory per attempt of the user, grouped by TestID. Each column is
        ' trimmed; TestDate goes through Date.Parse and Completed is True only when its text
        ' equals "True".
        strSql = "SELECT TestID, UserID, RID, TestDate, Completed, Percentage FROM  History where UserID = '" & UserID.ToString & "' order by TestID"

        cmd = New SqlCeCommand(strSql, CN)
        Try
            dr = cmd.ExecuteReader()
            While dr.Read()
                d = Date.Parse(Trim(dr(3)))
                If Trim(dr(4)) = "True" Then
                    boolCompleted = True
                Else
                    boolCompleted = False
                End If
                ' ObjHistory receives TestID, UserID, RID, date, completed flag and Percentage in
                ' that order; a non-numeric UserID, RID or Percentage makes CInt throw, which is
                ' shown and rethrown.
                al.Add(New ObjHistory(Trim(dr(0)), CInt(Trim(dr(1))), CInt(Trim(dr(2))), d, boolCompleted, CInt(Trim(dr(5)))))
            End While
            Return al
        Catch ex As SqlCeException
            MsgBox(ex.Message)
            Throw ex
        Catch ex As Exception
            MsgBox(ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function GetTestsByUserID(ByVal TestID As String, ByVal UserID As Integer) As ArrayList
        Dim dr As SqlCeDataReader
        Dim cmd As SqlCeCommand
        Dim strSql As String
        Dim al As New ArrayList
        Dim d As Date
        Dim boolCompleted As Boolean

        ' This overload narrows the list to one test and sorts by TestDate descending, so element
        ' 0 of the result, when present, is the latest attempt.
        strSql = "SELECT TestID, UserID, RID, TestDate, Completed, Percentage FROM  History where UserID = '" & UserID.ToString & "' and TestID = @TestID order by TestDate DESC"

        cmd = New SqlCeCommand(strSql, CN)
        AddTextParameter(cmd, "@TestID", TestID)
        Try
            dr = cmd.ExecuteReader()
            While dr.Read()
                d = Date.Parse(Trim(dr(3)))
                If Trim(dr(4)) = "True" Then
                    boolCompleted = True
                Else
                    boolCompleted = False
                End If
                al.Add(New ObjHistory(Trim(dr(0)), CInt(Trim(dr(1))), CInt(Trim(dr(2))), d, boolCompleted, CInt(Trim(dr(5)))))
            End While
            Return al
        Catch ex As SqlCeException
            MsgBox(ex.Message)
            Throw ex
        Catch ex As Exception
            MsgBox(ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function GetUniqueTestsID(ByVal UserID As Integer) As ArrayList
        Dim dr As SqlCeDataReader
        Dim cmd As SqlCeCommand
        Dim strSql As String
        Dim al As New ArrayList

        ' DISTINCT gives each TestID once however many attempts exist, e.g. three attempts at one
        ' test give one entry.
        strSql = "SELECT DISTINCT TestID FROM  History where UserID = '" & UserID.ToString & "' order by TestID"

        cmd = New SqlCeCommand(strSql, CN)
        Try
            dr = cmd.ExecuteReader()
            While dr.Read()
                al.Add(Trim(dr(0)))
            End While
            Return al
        Catch ex As SqlCeException
            MsgBox(ex.Message)
            Throw ex
        Catch ex As Exception
            MsgBox(ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function DeleteTestsForUser(ByVal UserID As Integer) As Boolean
        Dim strSql As String
        Dim cmd As SqlCeCommand

        ' Each RID found goes to DeleteTestByRID, which removes both the History row and its
        ' TestReviews rows; True is returned after the loop whatever those calls return.
        strSql = "SELECT  RID FROM  History where UserID = '" & UserID.ToString & "' "
        cmd = New SqlCeCommand(strSql, CN)
        Try
            Dim dr As SqlCeDataReader
            dr = cmd.ExecuteReader()
            While dr.Read()
                DeleteTestByRID(CInt(Trim(dr(0))))
            End While
            Return True
        Catch ex2 As SqlCeException
            MsgBox(ex2.Message)
            Return False
        Catch ex2 As Exception
            MsgBox(ex2.Message)
            Return False
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function DeleteTestByRID(ByVal RID As Integer) As Boolean
        Dim strSql As String
        Dim cmd As SqlCeCommand

        ' History is deleted first and TestReviews second; if the first DELETE fails, the method
        ' returns False and the review rows stay.
        strSql = "DELETE from History WHERE RID = '" & RID & "'"

        cmd = New SqlCeCommand(strSql, CN)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then Return False
        Catch ex As Exception
            If Trim(ex.Message) <> "" Then Return False
        Finally
            cmd.Dispose()
        End Try


        strSql = "DELETE from TestReviews WHERE RID = '" & RID & "'"

        cmd = New SqlCeCommand(strSql, CN)
        Try
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As SqlCeException
            If Trim(ex.Message) <> "" Then Return False
        Catch ex As Exception
            If Trim(ex.Message) <> "" Then Return False
        Finally
            cmd.Dispose()
        End Try

    End Function

    Public Function GetTestByRID(ByVal RID As Integer) As ObjHistory
        Dim dr As SqlCeDataReader
        Dim cmd As SqlCeCommand
        Dim strSql As String
        ' objHistoryRecord starts as a default ObjHistory, so an unknown RID returns that empty
        ' object rather than Nothing.
        Dim objHistoryRecord As New ObjHistory
        Dim d As Date
        Dim boolCompleted As Boolean

        strSql = "SELECT TestID, UserID, RID, TestDate, Completed, Percentage FROM  History where RID = '" & RID.ToString & "' "

        cmd = New SqlCeCommand(strSql, CN)
        Try
            dr = cmd.ExecuteReader()
            If dr.Read() Then
                d = Date.Parse(Trim(dr(3)))
                If Trim(dr(4)) = "True" Then
                    boolCompleted = True
                Else
                    boolCompleted = False
                End If
                objHistoryRecord = New ObjHistory(Trim(dr(0)), CInt(Trim(dr(1))), CInt(Trim(dr(2))), d, boolCompleted, CInt(Trim(dr(5))))
            End If
            Return objHistoryRecord
        Catch ex As SqlCeException
            MsgBox(ex.Message)
            Throw ex
        Catch ex As Exception
            MsgBox(ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function GetBaseTest(ByVal TestID As String) As String
        Dim strSql As String
        Dim cmd As SqlCeCommand
        Dim dr As SqlCeDataReader
        Dim BaseTestID As String = ""

        strSql = "SELECT Base FROM MasterTests where TestID = @TestID"
        cmd = New SqlCeCommand(strSql, CN)
        AddTextParameter(cmd, "@TestID", TestID)
        Try
            dr = cmd.ExecuteReader
            If dr.Read Then
                BaseTestID = Trim(dr(0))
            End If
            ' An empty Base means the test is itself a base test, so its own TestID comes back; an
            ' unknown TestID is also returned unchanged.
            If BaseTestID <> "" Then
                Return BaseTestID
            Else
                Return TestID
            End If

        Catch ex As SqlCeException
            Throw ex
        Catch ex As Exception
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Function GetPercentageToPass(ByVal TestID As String) As Integer
        Dim strSql As String
        Dim cmd As SqlCeCommand
        Dim dr As SqlCeDataReader
        strSql = "SELECT PercentageToPass FROM MasterTests where TestID= @TestID"
        cmd = New SqlCeCommand(strSql, CN)
        AddTextParameter(cmd, "@TestID", TestID)
        Try
            dr = cmd.ExecuteReader()
            If dr.Read() Then
                ' dr(0) is converted to Integer on return; with no matching test, Nothing is
                ' returned, which an Integer function turns into 0.
                Return dr(0)
            Else
                Return Nothing
            End If
        Catch ex As SqlCeException
            MsgBox(ex.Message)
            Throw ex
        Catch ex As Exception
            MsgBox(ex.Message)
            Throw ex
        Finally
            cmd.Dispose()
        End Try
    End Function

    Public Sub RemoveTestFromHistory(ByVal TestID As String)
        Dim cmd As SqlCeCommand
        Dim al As New ArrayList
        Dim intRID As Integer
        Dim strSql As String
        strSql = "SELECT  RID FROM  History where TestID = @TestID"
        cmd = New SqlCeCommand(strSql, CN)
        AddTextParameter(cmd, "@TestID", TestID)
        Try
            Dim dr As SqlCeDataReader
            dr = cmd.ExecuteReader()
            ' RIDs are collected into al first and deleted only after this Try block, so no
            ' History row is deleted while the loop over the History reader is still running.
            While dr.Read()
                al.Add(CInt(dr(0)))
            End While
        Catch ex2 As SqlCeException
            MsgBox(ex2.Message)
            Throw ex2
        Catch ex2 As Exception
            MsgBox(ex2.Message)
            Throw ex2
        Finally
            cmd.Dispose()
        End Try

        ' Each RID goes to DeleteTestByRID, so the test's review rows are removed along with its
        ' history rows.
        For Each intRID In al
            DeleteTestByRID(intRID)
        Next

    End Sub

#End Region

#Region "Help tables"

    Public Function GetChapters() As ArrayList
        Dim dr As SqlCeDataReader
        Dim cmd As SqlCeCommand
        Dim strSql As String
        Dim al As New ArrayList

        strSql = "SELECT  ChapterID, Title, Description FROM HelpChapters order by ChapterID"

        cmd = New SqlCeCommand(strSql, CN)
        Try
            dr = cmd.ExecuteReader()
            While dr.Read()
                ' objHelpChapter takes Title, Description and then ChapterID, which is not the
                ' column order.
                al.Add(New objHelpChapter(Trim(dr(1)), Trim(dr(2)), CInt(Trim(dr(0)))))
            End While
            Return al
        Catch ex As SqlCeException
            MsgBox(ex.Message)
            Throw ex
        Catch ex As Exception
            MsgBox(ex.Message)
            Throw ex
        Finally
            dr.Dispose()
            cmd.Dispose()
        End Try
    End Function

    Public Function GetChapter(ByVal ID As Integer) As objHelpChapter
        Dim dr As SqlCeDataReader
        Dim cmd As SqlCeCommand
        Dim strSql As String
        Dim objChapter As objHelpChapter

        ' ID is joined as a quoted literal; Nothing is returned when no chapter has that ID.
        strSql = "SELECT  ChapterID, Title, Description FROM HelpChapters where ChapterID = '" & ID.ToString & "'"

        cmd = New SqlCeCommand(strSql, CN)
        Try
            dr = cmd.ExecuteReader()
            If dr.Read() Then
                objChapter = New objHelpChapter(Trim(dr(1)), Trim(dr(2)), CInt(Trim(dr(0))))
            Else
                objChapter = Nothing
            End If
            Return objChapter
        Catch ex As SqlCeException
            MsgBox(ex.Message)
            Throw ex
        Catch ex As Exception
            MsgBox(ex.Message)
            Throw ex
        Finally
            dr.Dispose()
            cmd.Dispose()
        End Try
    End Function

    Public Function GetHelpTopics(ByVal Chapter As Integer) As ArrayList
        Dim dr As SqlCeDataReader
        Dim cmd As SqlCeCommand
        Dim strSql As String
        Dim al As New ArrayList

        strSql = "SELECT  ID, Topic, Content, ChapterID FROM  HelpContent where ChapterID = '" & Chapter.ToString() & "' order by ID"

        cmd = New SqlCeCommand(strSql, CN)
        Try
            dr = cmd.ExecuteReader()
            While dr.Read()
                ' ObjTopic takes ID, Topic, Content and ChapterID, matching the column order.
                al.Add(New ObjTopic(CInt(Trim(dr(0))), Trim(dr(1)), Trim(dr(2)), CInt(Trim(dr(3)))))
            End While
            Return al
        Catch ex As SqlCeException
            MsgBox(ex.Message)
            Throw ex
        Catch ex As Exception
            MsgBox(ex.Message)
            Throw ex
        Finally
            dr.Dispose()
            cmd.Dispose()
        End Try
    End Function

    Public Function GetHelpTopics(ByVal Chapter As Integer, ByVal FormID As String) As ArrayList
        Dim dr As SqlCeDataReader
        Dim cmd As SqlCeCommand
        Dim strSql As String
        Dim al As New ArrayList
        Dim tops As New ArrayList
        Dim top As New ObjHelp

        ' The FormID "All" returns every topic of the chapter; any other value lists the topics
        ' mapped to that form in HelpIndex.
        If FormID = "All" Then
            Return GetHelpTopics(Chapter)
        Else
            strSql = "SELECT  FormID, HelpTopicID FROM HelpIndex where FormID= @FormID"

            cmd = New SqlCeCommand(strSql, CN)
            AddTextParameter(cmd, "@FormID", FormID)
            Try

                dr = cmd.ExecuteReader()

                ' All index rows are read into tops before any GetTopicByID call, so the topic
                ' queries start only after this reader's loop has finished.
                While dr.Read()
                    tops.Add(New ObjHelp(Trim(dr(0)), CInt(Trim(dr(1)))))
                End While

                For Each top In tops
                    ' A HelpTopicID with no HelpContent row adds an empty ObjTopic to the list
                    ' rather than Nothing.
                    al.Add(GetTopicByID(top.HelpTopicID))
                Next
                Return al
            Catch ex As SqlCeException
                MsgBox(ex.Message)
                Throw ex
            Catch ex As Exception
                MsgBox(ex.Message)
                Throw ex
            Finally
                dr.Dispose()
                cmd.Dispose()
            End Try
        End If
    End Function

    Public Function GetTopicByID(ByVal ID As Integer) As ObjTopic
        Dim dr As SqlCeDataReader
        Dim cmd As SqlCeCommand
        Dim strSql As String
        Dim objtopic2 As ObjTopic

        strSql = "SELECT ID, Topic, Content, ChapterID FROM  HelpContent where ID = '" & ID.ToString & "'"

        cmd = New SqlCeCommand(strSql, CN)
        Try
            ' objtopic2 starts as an empty ObjTopic and is replaced only when a row is found.
            objtopic2 = New ObjTopic
            dr = cmd.ExecuteReader()

            If dr.Read Then objtopic2 = New ObjTopic(CInt(Trim(dr(0))), Trim(dr(1)), Trim(dr(2)), CInt(Trim(dr(3))))

            Return objtopic2
        Catch ex As SqlCeException
            MsgBox(ex.Message)
            Throw ex
        Catch ex As Exception
            MsgBox(ex.Message)
            Throw ex
        Finally
            dr.Dispose()
            cmd.Dispose()
        End Try
    End Function
#End Region

End Class
