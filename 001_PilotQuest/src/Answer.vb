''' <summary>
''' Holds one answer choice for a question, identified by AnsID and linked to its question by
''' QuestID. It also carries the answer text, two image strings (Img and mImg), a Valid flag and an
''' Order value. Every property is read-only and the fields are set only in the constructor, so an
''' instance cannot change once it is built. The constructor takes Img and mImg before Valid and
''' Order, which is not the property order, so positional callers must follow the parameter list.
''' </summary>
Public Class Answer
    Private _AnsID As Integer
    Private _QuestID As Integer
    Private _AText As String
    Private _Valid As Boolean
    Private _Order As Integer
    Private _Img As String
    Private _mImg As String

    Public ReadOnly Property AnsID() As Integer
        Get
            Return _AnsID
        End Get
    End Property
    Public ReadOnly Property QuestID() As Integer
        Get
            Return _QuestID
        End Get
    End Property
    Public ReadOnly Property Text() As String
        Get
            Return _AText
        End Get
    End Property

    Public ReadOnly Property Valid() As Boolean
        Get
            Return _Valid
        End Get
    End Property
    Public ReadOnly Property Order() As Integer
        Get
            Return _Order
        End Get
    End Property
    Public ReadOnly Property Img() As String
        Get
            Return _Img
        End Get
    End Property
    Public ReadOnly Property mImg() As String
        Get
            Return _mImg
        End Get
    End Property
    Public Sub New(ByVal AnsID As Integer, ByVal QuestID As Integer, ByVal Text As String, ByVal Img As String, ByVal mImg As String, ByVal Valid As Boolean, ByVal Order As Integer)
        _AnsID = AnsID
        _QuestID = QuestID
        _AText = Text
        _Valid = Valid
        _Order = Order
        _Img = Img
        _mImg = mImg
    End Sub
    Public Function UpdateAnswer() As Boolean
    End Function

End Class
