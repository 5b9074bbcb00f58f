''' <summary>
''' Holds a user's ID, name and call sign, as ObjApp.GetUsers builds them from trimmed reader
''' columns; the parameterless constructor leaves all three as Nothing.
''' </summary>
Public Class IDName
    Private _UserID As String
    Private _UserName As String
    Private _CallSign As String

    Public Sub New(ByVal UserID As String, ByVal UserName As String, ByVal CallSign As String)
        _UserID = UserID
        _UserName = UserName
        _CallSign = CallSign
    End Sub
    Public Sub New()
    End Sub

    Public ReadOnly Property UserID() As String
        Get
            Return _UserID
        End Get
    End Property

    Public ReadOnly Property UserName() As String
        Get
            Return _UserName
        End Get
    End Property
    Public ReadOnly Property CallSign() As String
        Get
            Return _CallSign
        End Get
    End Property

    ''' <summary>
    ''' Used as display text: UserID "12" and UserName "Pilot" give "12 - Pilot", and CallSign is
    ''' left out.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _UserID + " - " + _UserName
    End Function
End Class
