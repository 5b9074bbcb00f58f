' Gives the rest of the program shared entry points to user, test, category, attribute, question
' and answer data. Each entry point forwards to the shared objDAL and returns its SqlCeDataReader
' or Boolean unchanged. ObjApp's constructor assigns objDAL, so it has to run before these calls.
' Readers come back open, and the callers shown here read each one to the end and then close it.
Imports System.Data.SqlServerCe
Public Class IDAL
    Public Shared Function GetUsers() As SqlCeDataReader
        Return objDAL.GetUsers
    End Function
    Public Shared Function GetTests() As SqlCeDataReader
        Return objDAL.GetTests
    End Function

    Public Shared Function GetCategories(ByVal TestID As String) As SqlCeDataReader
        Return objDAL.GetCategories(TestID)
    End Function
    Public Shared Function GetAttributes(ByVal TestID As String) As SqlCeDataReader
        Return objDAL.GetAttributes(TestID)
    End Function
    Public Shared Function GetQuestions(ByVal TestID As String) As SqlCeDataReader
        Return objDAL.GetQuestions(TestID)
    End Function
    Public Shared Function GetQuestionByID(ByVal TestID As String, ByVal QuestID As Integer) As SqlCeDataReader
        Return objDAL.GetQuestionByID(TestID, QuestID)
    End Function

    Public Shared Function GetQuestionsByCat(ByVal TestID As String, ByVal CatID As Integer) As SqlCeDataReader
        Return objDAL.GetQuestionsByCat(TestID, CatID)
    End Function
    ''' <summary>
    ''' Unlike the other lookups, QuestID is a String here and comes before TestID.
    ''' </summary>
    Public Shared Function GetAnswers(ByVal QuestID As String, ByVal TestID As String) As SqlCeDataReader
        Return objDAL.GetAnswers(QuestID, TestID)
    End Function
    Public Shared Function UpdateCTest(ByVal TestID As String, ByVal Description As String, ByVal Type As String, ByVal Code As String) As Boolean
        Return objDAL.UpdateCTest(TestID, Description, Type, Code)
    End Function
    ''' <summary>
    ''' Adding takes a Version, while UpdateCTest leaves the version alone.
    ''' </summary>
    Public Shared Function AddCTest(ByVal TestID As String, ByVal Description As String, ByVal Version As String, ByVal Type As String, ByVal Code As String) As Boolean
        Return objDAL.AddCTest(TestID, Description, Version, Type, Code)
    End Function
    Public Shared Function RemoveCTest(ByVal TestID As String) As Boolean
        Return objDAL.RemoveCTest(TestID)
    End Function
    ''' <summary>
    ''' Deletes the test's database records first and its settings entry only after that succeeds.
    ''' An exception in either step skips what remains and becomes a False result instead of
    ''' propagating.
    ''' </summary>
    Public Shared Function RemoveSTest(ByVal TestID As String) As Boolean
        Try
            objDAL.RemoveTest(TestID)

            Dim objSettings As New Settings.InterfaceR
            objSettings.DeleteTestReg(TestID)
            Return True
        Catch ex As Exception
            ' Errors are shown to the user and not rethrown; callers get False.
            MessageBox.Show("Error removing test!", AppHeaderName)
            Return False
        End Try

    End Function
    Public Shared Function UpdateTestSettings(ByVal TestID As String, ByVal DisplayImgs As Boolean, ByVal PercentageToPass As Integer, ByVal ElapseTime As String) As Boolean
        Return objDAL.UpdateTestSettings(TestID, DisplayImgs, PercentageToPass, ElapseTime)
    End Function
End Class
