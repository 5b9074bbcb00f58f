''' <summary>
''' Tracks one question's state during a test run: its question and category IDs, whether it is
''' answered or marked, and two hash tables of correct and selected answer IDs that the scoring code
''' compares. Both constructors create an empty selected table. The two-argument form also starts
''' with an empty correct table, which the caller fills later, while the three-argument form takes
''' the caller's table.
''' </summary>
Public Class QStatus


#Region "Properties"
    Private _QuestID As Integer
    Private _CatID As Integer
    Private _Answered As Boolean = False
    Private _Marked As Boolean = False
    Private _AnswerID As Integer
    ''' <summary>
    ''' Scoring looks answers up with Hashtable.Contains, which tests keys, so the correct answer
    ''' IDs must be stored as keys.
    ''' </summary>
    Private _CorrectAnswerIDsList As Hashtable
    Private _SelectedAnswerIDsList As Hashtable

    Public ReadOnly Property QuestID() As Integer
        Get
            QuestID = _QuestID
        End Get
    End Property
    Public ReadOnly Property CatId() As Integer
        Get
            CatId = _CatID
        End Get
    End Property
    Public Property Marked() As Boolean
        Get
            Marked = _Marked
        End Get
        Set(ByVal Value As Boolean)
            _Marked = Value
        End Set
    End Property
    Public Property Answered() As Boolean
        Get
            Answered = _Answered
        End Get
        Set(ByVal Value As Boolean)
            _Answered = Value
        End Set
    End Property
    Public Property AnswerID() As Integer
        Get
            AnswerID = _AnswerID
        End Get
        Set(ByVal Value As Integer)
            _AnswerID = Value
        End Set
    End Property
    Public Property CorrectAnswerIDsList() As Hashtable
        Get
            CorrectAnswerIDsList = _CorrectAnswerIDsList
        End Get
        Set(ByVal Value As Hashtable)
            _CorrectAnswerIDsList = Value
        End Set
    End Property
    Public Property SelectedAnswerIDsList() As Hashtable
        Get
            SelectedAnswerIDsList = _SelectedAnswerIDsList
        End Get
        Set(ByVal Value As Hashtable)
            _SelectedAnswerIDsList = Value
        End Set
    End Property

#End Region

#Region "Constructors"
    Public Sub New(ByVal QuestID As Integer, ByVal CatID As Integer)
        _QuestID = QuestID
        _CatID = CatID
        _CorrectAnswerIDsList = New Hashtable
        _SelectedAnswerIDsList = New Hashtable
    End Sub
    Public Sub New(ByVal QuestID As Integer, ByVal CatID As Integer, ByVal CorrectAnswerIDsList As Hashtable)
        _QuestID = QuestID
        _CatID = CatID
        ' The passed table is stored as given, not copied, so later changes made through the
        ' caller's reference show up here.
        _CorrectAnswerIDsList = CorrectAnswerIDsList
        _SelectedAnswerIDsList = New Hashtable
    End Sub
#End Region

End Class
