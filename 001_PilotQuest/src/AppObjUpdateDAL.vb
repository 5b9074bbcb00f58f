' Reads test definitions from a local SQL Server Compact database through the connection CN
' inherited from the base class. Each query method builds a fixed SQL string, binds its arguments
' as positional ? parameters, and hands back an open SqlCeDataReader, so the caller owns the
' reader and must read and close it. A caller typically starts with GetTests and then passes a
' TestID to the attribute, category and question queries. It passes a question's QuestID to
' GetAnswers. CloseConnection ends use of the shared connection.
Imports System
Imports System.Data.Common
Imports System.Data.SqlServerCe

Public Class AppObjUpdateDAL
       Inherits BaseObjUpdateDAL

#Region " Functions "

       ''' <summary>
       ''' Checks only that the database file exists at the configured path; it does not open or
       ''' validate the file.
       ''' </summary>
       Public Function CheckDBExistence() As Boolean
           Return System.IO.File.Exists(Common.SQL_CE_PQDB)
       End Function

       Public Function GetTests() As SqlCeDataReader
           Dim SQL As String = ""
           ' Rows come back in MasterTests.ID order, which may differ from TestID order.
           SQL = "SELECT TestID, Description, Version, Base , DisplayIM, PercentageToPass, Timer FROM MasterTests ORDER BY ID"

           ' Create a command object
           Dim cmd As New SqlCeCommand

           Try
               cmd = New SqlCeCommand(SQL, CN)

               Return cmd.ExecuteReader

           Catch eSQL As SqlCeException
               Throw eSQL
           Catch eX As Exception
               Throw eX
           Finally
               ' Release resources
               cmd.Dispose()
           End Try
       End Function

       Public Function GetAttributes(ByVal TestID As String) As SqlCeDataReader
           Dim SQL As String = ""
           SQL = "SELECT Type, Code FROM CustomTestAttributes Where TestID=? ORDER BY Type"

           ' Create a command object
           Dim cmd As New SqlCeCommand(SQL, CN)
           ' A Nothing TestID is sent as an empty string, so the query matches only rows whose
           ' TestID is empty and usually returns no rows instead of failing.
           cmd.Parameters.Add(New SqlCeParameter("TestID", If(TestID, "")))
           Try
               Return cmd.ExecuteReader

           Catch eSQL As SqlCeException
               Throw eSQL

           Catch eX As Exception
               Throw eX
           Finally
               cmd.Dispose()
           End Try

       End Function

       Public Function GetCategories(ByVal TestID As String) As SqlCeDataReader
           Dim SQL As String = ""
           SQL = "SELECT CatID, Description FROM Categories Where TestID=? ORDER BY ID"

           ' Create a command object
           Dim cmd As New SqlCeCommand(SQL, CN)
           cmd.Parameters.Add(New SqlCeParameter("TestID", If(TestID, "")))
           Try
               Return cmd.ExecuteReader

           Catch eSQL As SqlCeException
               Throw eSQL

           Catch eX As Exception
               Throw eX
           Finally
               cmd.Dispose()
           End Try
       End Function

       Public Function GetQuestions(ByVal TestID As String) As SqlCeDataReader
           Dim SQL As String = ""

           ' Ord sets the display order of questions within a test, and GetQuestionsByCat and
           ' GetAnswers sort the same way.
           SQL = "SELECT SMKCode,QuestID, TestID, CatID, Overview, Img, mImg, Ord FROM Questions Where TestID=? ORDER BY Ord"

           ' Create a command object
           Dim cmd As New SqlCeCommand(SQL, CN)
           cmd.Parameters.Add(New SqlCeParameter("TestID", If(TestID, "")))
           Try
               Return cmd.ExecuteReader
           Catch eSQL As System.Data.SqlServerCe.SqlCeException
               Throw eSQL
           Catch eX As Exception
               Throw eX
           Finally
               ' Release resources
               cmd.Dispose()
           End Try
       End Function

       Public Function GetQuestionByID(ByVal TestID As String, ByVal QuestID As Integer) As SqlCeDataReader
           Dim SQL As String = ""
           ' The LEFT OUTER JOINs keep a question even when it has no matching SMK or CFR code;
           ' the missing columns then come back as DBNull. RTrim on both sides lets codes match
           ' despite trailing spaces. SMKCode and CFRCode each appear twice, so callers should
           ' read the aliased descriptions or use ordinals.
           SQL = "SELECT a.QuestID, a.TestID, a.CatID, a.Overview," & _
                   "  a.Img, a.mImg, a.Ord , a.SMKCode, b.SMKCode, b.Description as SMKDescription, " & _
                   "b.CFRCode, c.CFRCode, c.Description as CFRDescription " & _
                   " FROM Questions as a LEFT OUTER JOIN SMKCodes as b " & _
                   "ON RTrim(a.SMKCode)=RTrim(b.SMKCode) " & _
                   "LEFT OUTER JOIN CFRCodes as c ON RTrim(b.CFRCode)=RTrim(c.CFRCode) " & _
                   "Where TestID=? AND QuestID=? ORDER BY Ord"
           ' Create a command object
           Dim cmd As New SqlCeCommand(SQL, CN)
           ' Parameters bind by position, so they must be added in the same order as the ? marks:
           ' TestID first, then QuestID.
           cmd.Parameters.Add(New SqlCeParameter("TestID", If(TestID, "")))
           ' The integer is sent as its string form, for example 42 becomes "42".
           cmd.Parameters.Add(New SqlCeParameter("QuestID", CStr(QuestID)))
           Try
               Return cmd.ExecuteReader
           Catch eSQL As SqlCeException
               Throw eSQL
           Catch eX As Exception
               Throw eX
           Finally
               ' Release resources
               cmd.Dispose()
           End Try
       End Function

       Public Function GetQuestionsByCat(ByVal TestID As String, ByVal CatID As Integer) As SqlCeDataReader
           Dim SQL As String = ""
           SQL = "SELECT QuestID, TestID, CatID, Overview, " & _
                   " Img, mImg, Ord FROM Questions " & _
                   "Where TestID=? AND CatID=? " & _
                   "ORDER BY Ord"

           ' Create a command object
           Dim cmd As New SqlCeCommand(SQL, CN)
           cmd.Parameters.Add(New SqlCeParameter("TestID", If(TestID, "")))
           ' CatID is converted to a string in the same way as QuestID in GetQuestionByID.
           cmd.Parameters.Add(New SqlCeParameter("CatID", CStr(CatID)))
           Try
               Return cmd.ExecuteReader
           Catch eSQL As SqlCeException
               Throw eSQL
           Catch eX As Exception
               Throw eX
           Finally
               cmd.Dispose()
           End Try
       End Function

       Public Function GetAnswers(ByVal QuestID As String) As SqlCeDataReader
           Dim SQL As String = ""

           ' Answers are filtered only by QuestID, so this relies on QuestID values being distinct
           ' across tests.
           SQL = "SELECT AnsID, QuestID, AText, Valid, Img, mImg, Ord FROM Answers " & "Where QuestID=? ORDER BY Ord"

           ' Create a command object
           Dim cmd As New SqlCeCommand(SQL, CN)
           cmd.Parameters.Add(New SqlCeParameter("QuestID", If(QuestID, "")))
           Try
               Return cmd.ExecuteReader
           Catch eSQL As SqlCeException
               Throw eSQL
           Catch eX As Exception
               Throw eX
           Finally
               ' Release resources
               cmd.Dispose()
           End Try
       End Function


       ''' <summary>
       ''' Scans the reader and returns one more than the largest value in its first column. For
       ''' values 3, 7 and 5 it returns 8. An empty reader, or one holding only zeros or negative
       ''' values, gives 1.
       ''' </summary>
       Private Function GetNextIDNo(ByVal pat As String, ByVal dr As SqlCeDataReader) As Integer

           Dim intValue As Integer
           Dim maxvalue As Integer = 0
           While dr.Read
               ' Fails with an InvalidCastException if the first column holds DBNull.
               intValue = CType(dr.Item(0), Integer)
               If intValue > maxvalue Then
                   maxvalue = intValue
               End If
           End While
           ' The reader is left at its end and is not closed here; the caller must close it.
           GetNextIDNo = maxvalue + 1

       End Function


#End Region

#Region " Public Functions and Subs "

       Public Sub CloseConnection()
           ' Later queries depend on how the base class's CN property handles a closed connection.
           CN.Close()

       End Sub

#End Region

   End Class
