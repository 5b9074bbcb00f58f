''' <summary>
''' Shared pass-through functions that forward their arguments unchanged and return the
''' SqlCeDataReader they get back. All of them go to Common.objUpdateDAL except GetAttributes, which
''' goes to Common.objDAL. Nothing is read or closed here; ObjAppUpdate and TestUpdate read each row
''' and close the reader. Calls through objUpdateDAL need it assigned first, and the ObjAppUpdate
''' constructor does this before loading any test.
''' </summary>
Public Class IUpdateDAL

#Region "Tests"
    Public Shared Function GetTests() As SqlServerCe.SqlCeDataReader
        Return Common.objUpdateDAL.GetTests
    End Function
#End Region
#Region "Categories"
    Public Shared Function GetCategories(ByVal TestID As String) As SqlServerCe.SqlCeDataReader
        Return Common.objUpdateDAL.GetCategories(TestID)
    End Function
#End Region
#Region "Attributes"
    Public Shared Function GetAttributes(ByVal TestID As String) As SqlServerCe.SqlCeDataReader
        Return Common.objDAL.GetAttributes(TestID)
    End Function
#End Region
#Region "Question"
    Public Shared Function GetQuestions(ByVal TestID As String) As SqlServerCe.SqlCeDataReader
        Return Common.objUpdateDAL.GetQuestions(TestID)
    End Function
    Public Shared Function GetQuestionByID(ByVal TestID As String, ByVal QuestID As Integer) As SqlServerCe.SqlCeDataReader
        Return Common.objUpdateDAL.GetQuestionByID(TestID, QuestID)
    End Function
    Public Shared Function GetQuestionsByCat(ByVal TestID As String, ByVal CatID As Integer) As SqlServerCe.SqlCeDataReader
        Return Common.objUpdateDAL.GetQuestionsByCat(TestID, CatID)
    End Function
#End Region
#Region "Answer"
    Public Shared Function GetAnswers(ByVal QuestID As String) As SqlServerCe.SqlCeDataReader
        Return Common.objUpdateDAL.GetAnswers(QuestID)
    End Function
#End Region
End Class
