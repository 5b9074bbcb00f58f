''' <summary>
''' One category's review result: number of questions and percentage.
''' </summary>
Public Class ObjReview
    ''' <summary>
    ''' Values are stored exactly as passed, with no range check, so a Percentage above 100 or a
    ''' negative NoQuest is kept unchanged.
    ''' </summary>
    Public Sub New(ByVal CatID As Integer, ByVal NoQuest As Integer, ByVal Percentage As Integer)
        _CatID = CatID
        _NoQuest = NoQuest
        _Percentage = Percentage
    End Sub
    ''' <summary>
    ''' Leaves all four fields at 0, so every value has to be supplied through the properties.
    ''' </summary>
    Public Sub New()
    End Sub
#Region "Properties"
    ''' <summary>
    ''' Neither constructor sets RID; it must be assigned through the property.
    ''' </summary>
    Private _RID As Integer
    Private _CatID As Integer
    Private _NoQuest As Integer
    ''' <summary>
    ''' Only whole numbers can be held here, and the class never derives this value from NoQuest
    ''' itself.
    ''' </summary>
    Private _Percentage As Integer

    ''' <summary>
    ''' Each getter returns its value by assigning to the property name, and each setter writes the
    ''' backing field without validation.
    ''' </summary>
    Public Property RID() As Integer
        Get
            RID = _RID
        End Get
        Set(ByVal Value As Integer)
            _RID = Value
        End Set
    End Property
    Public Property CatID() As Integer
        Get
            CatID = _CatID
        End Get
        Set(ByVal Value As Integer)
            _CatID = Value
        End Set
    End Property
    Public Property NoQuest() As Integer
        Get
            NoQuest = _NoQuest
        End Get
        Set(ByVal Value As Integer)
            _NoQuest = Value
        End Set
    End Property
    Public Property Percentage() As Integer
        Get
            Percentage = _Percentage
        End Get
        Set(ByVal Value As Integer)
            _Percentage = Value
        End Set
    End Property
#End Region
End Class
