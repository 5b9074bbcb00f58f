''' <summary>
''' Pairs a form identifier string with a numeric help topic ID. Both values stay writable after
''' construction, and the parameterless constructor leaves FormID as Nothing and HelpTopicID as 0.
''' </summary>
Public Class ObjHelp
    Private _FormID As String
    Private _HelpTopicID As Integer

    Public Sub New(ByVal FormID As String, ByVal HelpTopicID As Integer)
        _FormID = FormID
        _HelpTopicID = HelpTopicID
    End Sub
    Public Sub New()
    End Sub

    Public Property FormID() As String
        Get
            Return _FormID
        End Get
        Set(ByVal Value As String)
            _FormID = Value
        End Set
    End Property

    Public Property HelpTopicID() As Integer
        Get
            Return _HelpTopicID
        End Get
        Set(ByVal Value As Integer)
            _HelpTopicID = Value
        End Set
    End Property

End Class
