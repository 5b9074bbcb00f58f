''' <summary>
''' Pairs a Type string with a Code string as a fixed value; both are set only by the constructor
''' and exposed read-only.
''' </summary>
Public Class CustomTestAttributes
    Private _Type As String
    Private _Code As String

    Public Sub New(ByVal Type As String, ByVal Code As String)
        _Type = Type
        _Code = Code
    End Sub

    Public ReadOnly Property Type() As String
        Get
            Return _Type
        End Get
    End Property

    Public ReadOnly Property Code() As String
        Get
            Return _Code
        End Get
    End Property
End Class
