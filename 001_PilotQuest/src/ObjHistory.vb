''' <summary>
''' Represents one recorded test attempt: the test, the user, an RID, the date, a completion flag
''' and a percentage, plus the review rows for that attempt. The full constructor loads those rows
''' at once through GetReviews, which asks objDAL for them by RID. Each instance built that way
''' therefore carries its Reviews list from the start. The parameterless constructor loads nothing
''' and leaves Reviews as Nothing until it is set.
''' </summary>
Public Class ObjHistory
    Private _TestID As String
    Private _UserID As Integer
    Private _RID As Integer
    Private _TestDate As Date
    Private _Completed As Boolean
    Private _Percentage As Integer
    Private _Reviews As ArrayList

    Public Sub New(ByVal TestID As String, ByVal UserID As Integer, ByVal RID As Integer, ByVal TestDate As Date, ByVal Completed As Boolean, ByVal Percentage As Integer)
        _TestID = TestID
        _UserID = UserID
        _RID = RID
        _TestDate = TestDate
        _Completed = Completed
        _Percentage = Percentage
        ' _RID must already be assigned above, because GetReviews queries by it. Any failure is
        ' rethrown with the original message after an "ObjHistory: " prefix.
        Try
            _Reviews = GetReviews()
        Catch ex As Exception
            Throw New Exception("ObjHistory: " & ex.Message)
        End Try

    End Sub

    Public Sub New()
    End Sub

    Public Property TestID() As String
        Get
            Return _TestID
        End Get
        Set(ByVal Value As String)
            _TestID = Value
        End Set
    End Property

    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Integer)
            _UserID = Value
        End Set
    End Property

    Public Property RID() As Integer
        Get
            Return _RID
        End Get
        Set(ByVal Value As Integer)
            _RID = Value
        End Set
    End Property

    Public Property TestDate() As Date
        Get
            Return _TestDate
        End Get
        Set(ByVal Value As Date)
            _TestDate = Value
        End Set
    End Property

    Public Property Completed() As Boolean
        Get
            Return _Completed
        End Get
        Set(ByVal Value As Boolean)
            _Completed = Value
        End Set
    End Property

    Public Property Percentage() As Integer
        Get
            Return _Percentage
        End Get
        Set(ByVal Value As Integer)
            _Percentage = Value
        End Set
    End Property
    Public Property Reviews() As ArrayList
        Get
            Return _Reviews
        End Get
        Set(ByVal Value As ArrayList)
            _Reviews = Value
        End Set
    End Property


    ''' <summary>
    ''' Builds one ObjReview per row from the CatID, NoQuest and Percentage columns. Each value is
    ''' trimmed as text and converted to Int32, so a non-numeric value throws.
    ''' </summary>
    Public Function GetReviews() As ArrayList
        Dim objList As New ArrayList
        Dim rdr As System.Data.SqlServerCe.SqlCeDataReader

        rdr = objDAL.GetReviews(_RID)
        If Not rdr Is Nothing Then
            Do While rdr.Read
                objList.Add(New ObjReview(Convert.ToInt32(Trim(rdr("CatID"))), Convert.ToInt32(Trim(rdr("NoQuest"))), Convert.ToInt32(Trim(rdr("Percentage")))))
            Loop
            If Not rdr.IsClosed Then rdr.Close()
        End If
        ' objList was created with New, so the list is returned; it is empty when the reader is
        ' Nothing or has no rows.
        If Not objList Is Nothing Then
            Return objList
        End If
    End Function
End Class
