''' <summary>
''' Holds a question category with a numeric CatID, a Description and, when it is given, the TestID
''' string of its test; all values are read-only after construction.
''' </summary>
Public Class Category
    Private _CatID As Integer
    Private _TestID As String
    Private _Description As String

    ''' <summary>
    ''' This overload leaves TestID as Nothing, so code that reads TestID must handle that case.
    ''' </summary>
    Public Sub New(ByVal CatID As Integer, ByVal Description As String)
        _CatID = CatID
        _Description = Description
    End Sub

    Public Sub New(ByVal CatID As Integer, ByVal TestID As String, ByVal Description As String)
        _CatID = CatID
        _TestID = TestID
        _Description = Description
    End Sub

    Public ReadOnly Property CatID() As Integer
        Get
            Return _CatID
        End Get
    End Property

    Public ReadOnly Property TestID() As String
        Get
            Return _TestID
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return _Description
        End Get
    End Property

End Class
