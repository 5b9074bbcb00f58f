''' <summary>
''' Holds one topic record: its ID, title, content text and chapter number. The ID is fixed once the
''' object is built, and the other three can be changed.
''' </summary>
Public Class ObjTopic
    Public Sub New(ByVal ID As Integer, ByVal Topic As String, ByVal Content As String, ByVal Chapter As String)
        _ID = ID
        _Topic = Topic
        _Content = Content
        ' The chapter arrives as text and is converted with CInt, so a value that is not a number
        ' raises an exception in the constructor.
        _Chapter = CInt(Chapter)
    End Sub
    Public Sub New()
    End Sub
#Region "Properties"
    Private _ID As Integer
    Private _Topic As String
    Private _Content As String
    Private _Chapter As Integer

    Public ReadOnly Property ID() As Integer
        Get
            ID = _ID
        End Get
    End Property

    Public Property Topic() As String
        Get
            Topic = _Topic
        End Get
        Set(ByVal Value As String)
            _Topic = Value
        End Set
    End Property
    Public Property Content() As String
        Get
            Content = _Content
        End Get
        Set(ByVal Value As String)
            _Content = Value
        End Set
    End Property
    Public Property Chapter() As Integer
        Get
            Chapter = _Chapter
        End Get
        Set(ByVal Value As Integer)
            _Chapter = Value
        End Set
    End Property
#End Region
End Class
