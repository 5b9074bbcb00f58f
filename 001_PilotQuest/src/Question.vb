''' <summary>
''' One question with its answers, plus the chapter codes and titles used for display.
''' </summary>
Public Class Question
#Region "Properties"
    ''' <summary>
    ''' Only the full constructor and the string constructor set this field, and the empty
    ''' constructor leaves it at 0.
    ''' </summary>
    Private _QuestID As Integer
    Private _TestID As String
    Private _CatID As Integer
    Private _Overview As String
    Private _ImExt As String
    ''' <summary>
    ''' Only the full constructor creates this table, so after either other constructor it is
    ''' Nothing and must be checked before it is enumerated or indexed.
    ''' </summary>
    Private _AnswerList As Hashtable
    Private _Order As Integer
    Private _Img As String
    Private _mImg As String
    Private _SMKCode As String
    Private _SMKDescription As String
    Private _CFRCode As String
    Private _CFRDescription As String
    Private _CorrectAnswerIDsList As Hashtable

    ''' <summary>
    ''' The properties are read-only, so a Question's fields are fixed once its constructor returns,
    ''' although the Hashtable objects it hands out can still be changed through the returned
    ''' references.
    ''' </summary>
    Public ReadOnly Property QuestID() As Integer
        Get
            QuestID = _QuestID
        End Get
    End Property
    Public ReadOnly Property TestID() As String
        Get
            TestID = _TestID
        End Get
    End Property
    Public ReadOnly Property CatID() As Integer
        Get
            CatID = _CatID
        End Get
    End Property
    Public ReadOnly Property Overview() As String
        Get
            Overview = _Overview
        End Get
    End Property
    Public ReadOnly Property AnswerList() As Hashtable
        Get
            AnswerList = _AnswerList
        End Get
    End Property
    Public ReadOnly Property Order() As Integer
        Get
            Order = _Order
        End Get
    End Property
    Public ReadOnly Property CorrectAnswerIDsList() As Hashtable
        Get
            CorrectAnswerIDsList = _CorrectAnswerIDsList
        End Get
    End Property
    Public ReadOnly Property Img() As String
        Get
            Img = _Img
        End Get
    End Property
    Public ReadOnly Property mImg() As String
        Get
            mImg = _mImg
        End Get
    End Property
    Public ReadOnly Property SMKCode() As String
        Get
            SMKCode = _SMKCode
        End Get
    End Property
    Public ReadOnly Property SMKDescription() As String
        Get
            SMKDescription = _SMKDescription
        End Get
    End Property
    Public ReadOnly Property CFRCode() As String
        Get
            CFRCode = _CFRCode
        End Get
    End Property
    Public ReadOnly Property CFRDescription() As String
        Get
            CFRDescription = _CFRDescription
        End Get
    End Property
#End Region

#Region "Constructors"

    Public Sub New()
        'Empty constructor
    End Sub
    ''' <summary>
    ''' QuestID must be numeric text; CInt throws otherwise.
    ''' </summary>
    Public Sub New(ByVal QuestID As String)
        ' Only the id is set here and every other field keeps its default. For example, "42" gives
        ' 42, and "4.6" is rounded by CInt to 5.
        _QuestID = CInt(QuestID)
    End Sub

    ''' <summary>
    ''' Reads all answers for this question in the same call. AnswerList is keyed by AnsID.
    ''' CorrectAnswerIDsList uses AnsID as both key and value, so Contains(id) checks membership by
    ''' key.
    ''' </summary>
    Public Sub New(ByVal QuestID As Integer, ByVal TestID As String, ByVal CatID As Integer, ByVal Overview As String, ByVal Img As String, ByVal mImg As String, ByVal Order As Integer, ByVal SMKCode As String, ByVal SMKDescription As String, ByVal CFRCode As String, ByVal CFRDescription As String)

        _QuestID = QuestID
        _TestID = TestID
        _CatID = CatID
        _Overview = Overview
        _Order = Order
        _Img = Img
        _mImg = mImg
        _SMKCode = SMKCode
        _SMKDescription = SMKDescription
        _CFRCode = CFRCode
        _CFRDescription = CFRDescription
        Dim drRS As SqlServerCe.SqlCeDataReader
        ' The lookup uses the fields just assigned, so it fetches the answers for this question's
        ' id within this test.
        drRS = IDAL.GetAnswers(_QuestID, _TestID)
        ' If no reader comes back, AnswerList and CorrectAnswerIDsList stay Nothing.
        If IsNothing(drRS) = False Then
            _AnswerList = New Hashtable
            _CorrectAnswerIDsList = New Hashtable
            ' Each row becomes one Answer built from its raw column values, and the same row's
            ' Valid column decides whether its id also goes into the correct-answers table.
            Do While drRS.Read
                ' A repeated AnsID makes Hashtable.Add throw.
                _AnswerList.Add(CInt(drRS("AnsID")), New Answer(drRS("AnsID"), drRS("QuestID"), drRS("AText"), drRS("Img"), drRS("mImg"), drRS("Valid"), drRS("Ord")))
                ' More than one answer can count as correct. For example, rows with AnsID 3 and 7
                ' that are both Valid give a table holding 3 and 7.
                If CBool(drRS("Valid")) Then
                    _CorrectAnswerIDsList.Add(CInt(drRS("AnsID")), CInt(drRS("AnsID")))
                End If
            Loop
            ' The reader is released only after every row has been read, and Close and Dispose run
            ' only while the reader is still open.
            If drRS.IsClosed = False Then
                drRS.Close()
                drRS.Dispose()
            End If
        End If
    End Sub

#End Region

#Region "Functions"
    Function GetAnswers(ByVal QuestID As Integer) As Hashtable


    End Function
    Function UpdateQuestion() As Boolean

    End Function

    Public Function AddAnswer(ByVal Answer As Answer) As Boolean

    End Function
    Public Function DeleteAnswer(ByVal Answer As Answer) As Boolean

    End Function
    Public Function CopyAndPasteAnswer(ByVal AnsID As Integer, ByVal QuestID As String) As Boolean

    End Function
#End Region

End Class
