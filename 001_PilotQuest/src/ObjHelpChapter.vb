''' <summary>
''' Holds a help chapter's numeric ID, title and description, all of which stay writable through
''' their properties.
''' </summary>
Public Class objHelpChapter
    Private _ChapterID As Integer
    Private _Title As String
    Private _Description As String

    ''' <summary>
    ''' Without a ChapterID argument the field keeps its default of 0, so the chapter reads as ID 0
    ''' until ChapterID is set.
    ''' </summary>
    Public Sub New(ByVal Title As String, ByVal Descr As String)
        _Title = Title
        _Description = Descr
    End Sub

    ''' <summary>
    ''' ChapterID comes last in this parameter list even though it is the first field.
    ''' </summary>
    Public Sub New(ByVal Title As String, ByVal Descr As String, ByVal ChapterID As Integer)
        _ChapterID = ChapterID
        _Title = Title
        _Description = Descr
    End Sub

    Public Sub New()
    End Sub

    Public Property ChapterID() As Integer
        Get
            Return _ChapterID
        End Get
        Set(ByVal Value As Integer)
            _ChapterID = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal Value As String)
            _Title = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property
End Class
