''' <summary>
''' Represents a test in two roles. The seven-argument constructor, used when listing tests, stores
''' metadata, parses the timer and loads categories. The eight-argument constructor builds an exam
''' session: it reads the question list, keeps only questions of the attribute categories when Base
''' is set, and lets ProcessOrderList cap and optionally shuffle the list. During the session
''' GetQuestion walks _QuestStatusList by _counter, reads each Question once into _QuestsList and
''' copies its correct-answer IDs into the matching status. The grading methods compare selected IDs
''' with correct IDs for each status, and the overall grade is computed on first request and cached
''' behind the value 999.
''' </summary>
Public Class TestUpdate
    Private _TestID As String
    Private _Description As String
    Private _Version As String
    Private _UserID As String
    Private _Base As String
    Private _DisplayImgs As Boolean
    Private _minPercentage As Integer
    Private _ElapseTime As TimeSpan
    Private _CustomTestAttributes As ArrayList
    Private _Randomized As Boolean
    ''' <summary>
    ''' Holds "All" or a count as text when passed in; ProcessOrderList replaces it with the actual
    ''' number of questions kept, as text.
    ''' </summary>
    Private _NumberOfQuestions As String
    Private _CategoryList As ArrayList
    Private _QuestsList As Hashtable 'Currently Loaded questions
    Private _QuestStatusList As ArrayList 'List of questions status
    ''' <summary>
    ''' Progress count read by PercentageComplete; this class never changes it, so callers advance
    ''' it through advCounter.
    ''' </summary>
    Private _advcounter As Integer
    ''' <summary>
    ''' Index into _QuestStatusList of the current question. It is set to 0 after loading, read by
    ''' GetQuestion traversal and IsQuestionAnswersCorrect, and moved when GetQuestion selects a
    ''' question by ID.
    ''' </summary>
    Private _counter As Integer


    'Computed Status members
    Private _intOverallTestPercentage As Integer = 999
    ''' <summary>
    ''' Filled by ComputeOverallTestGrade together with the cached percentage and returned by
    ''' TestStatus.
    ''' </summary>
    Private _boolTestStatus As String

#Region "Public Properties"
    Public ReadOnly Property TestID() As String
        Get
            Return _TestID
        End Get
    End Property
    Public ReadOnly Property Description() As String
        Get
            Return _Description
        End Get
    End Property
    Public ReadOnly Property Version() As String
        Get
            Return _Version
        End Get
    End Property
    Public ReadOnly Property UserID() As String
        Get
            Return _UserID
        End Get
    End Property
    Public ReadOnly Property Base() As String
        Get
            Return _Base
        End Get
    End Property
    Public Property DisplayImgs() As Boolean
        Get
            Return _DisplayImgs
        End Get
        Set(ByVal Value As Boolean)
            _DisplayImgs = Value
        End Set
    End Property
    Public Property PercentageToPass() As Integer
        Get
            Return _minPercentage
        End Get
        Set(ByVal Value As Integer)
            _minPercentage = Value
        End Set
    End Property
    Public Property ElapseTime() As TimeSpan
        Get
            Return _ElapseTime
        End Get
        Set(ByVal Value As TimeSpan)
            _ElapseTime = Value
        End Set
    End Property
    Public ReadOnly Property NumberOfQuestions() As String
        Get
            Return _NumberOfQuestions
        End Get
    End Property
    Public ReadOnly Property HaveQuestions() As Boolean
        Get
            ' False both when no question list was built and when the list is empty.
            If Not _QuestStatusList Is Nothing Then
                Return IIf(_QuestStatusList.Count > 0, True, False)
            Else
                Return False
            End If
        End Get
    End Property
    Public ReadOnly Property CategoryList() As ArrayList
        Get
            Return _CategoryList
        End Get
    End Property
    Public ReadOnly Property CustomTestAttributes() As ArrayList
        Get
            Return _CustomTestAttributes
        End Get
    End Property
    Public Property Counter() As Integer
        Get
            Return _counter
        End Get
        Set(ByVal Value As Integer)
            _counter = Value
        End Set
    End Property
    Public Property advCounter() As Integer
        Get
            Return _advcounter
        End Get
        Set(ByVal Value As Integer)
            _advcounter = Value
        End Set
    End Property

    Public ReadOnly Property QuestsList() As Hashtable
        Get
            Return _QuestsList
        End Get
    End Property
    Public Property QuestStatusList() As ArrayList
        Get
            Return _QuestStatusList
        End Get
        Set(ByVal Value As ArrayList)
            _QuestStatusList = Value
        End Set
    End Property
    Public ReadOnly Property PercentageComplete() As Integer
        Get
            ' Needs _NumberOfQuestions to hold a number, as ProcessOrderList leaves it; for
            ' example 3 answered of "8" gives Int(3 * 12.5) = 37.
            Return Int(_advcounter * (100 / CType(_NumberOfQuestions, Integer)))
        End Get
    End Property
    Public ReadOnly Property OverallTestPercentage() As Integer
        Get
            ' 999 marks the grade as not yet computed. Once computed the grade is kept, so answers
            ' changed afterwards alter neither this value nor TestStatus.
            If _intOverallTestPercentage = 999 Then
                ComputeOverallTestGrade()
            End If
            Return _intOverallTestPercentage
        End Get
    End Property
    Public ReadOnly Property TestStatus() As Boolean
        Get
            If _intOverallTestPercentage = 999 Then
                ComputeOverallTestGrade()
            End If
            Return _boolTestStatus
        End Get
    End Property
#End Region
#Region "New"
    Public Sub New() 'for doing update details
    End Sub
    Public Sub New(ByVal TestID As String, ByVal Description As String, ByVal Version As String, ByVal Base As String, ByVal DisplayIms As Boolean, ByVal PercentageToPass As Integer, ByVal Timer As String) 'for doing updates
        _TestID = TestID
        _Description = Description
        _Version = Version
        _Base = Base
        _DisplayImgs = DisplayIms
        _minPercentage = PercentageToPass
        ' Timer is "h:m:s", so "1:30:00" gives a TimeSpan of 1 hour 30 minutes. A blank value
        ' leaves ElapseTime at zero, and fewer than three parts raises an exception.
        If Trim(Timer) <> "" Then
            Dim h As Integer = CType(Split(Timer, ":")(0), Integer)
            Dim m As Integer = CType(Split(Timer, ":")(1), Integer)
            Dim s As Integer = CType(Split(Timer, ":")(2), Integer)
            _ElapseTime = New TimeSpan(h, m, s)
        End If
        ' A TestID of "0" loads neither categories nor attributes.
        If Trim(_TestID) <> "0" Then
            'Load categories and Attributes if with parent else load the categories of parent
            If _Base <> "" Then
                ' Categories come from the Base test but attributes come from this test's own ID;
                ' the session constructor later uses these attributes to choose which base
                ' questions to keep.
                _CategoryList = GetCategories(_Base)
                _CustomTestAttributes = GetAttributes(_TestID)
            Else
                _CategoryList = GetCategories(_TestID)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Session constructor: NumberOfQuestions must be "All" or numeric text, and the question list
    ''' it reads is reshaped by ProcessOrderList before the constructor returns.
    ''' </summary>
    Public Sub New(ByVal TestID As String, ByVal UserID As Integer, ByVal Randomized As Boolean, ByVal NumberOfQuestions As String, ByVal Base As String, ByVal DisplayIms As Boolean, ByVal PercentageToPass As Integer, ByVal TimeInterval As TimeSpan)
        _TestID = TestID
        _UserID = UserID
        _Randomized = Randomized
        _NumberOfQuestions = NumberOfQuestions
        _Base = Base
        _DisplayImgs = DisplayIms
        _minPercentage = PercentageToPass
        _ElapseTime = TimeInterval

        ' Starts the question cache empty; GetQuestion fills it one question at a time.
        _QuestsList = New Hashtable()
        'Read questions
        Dim dr As SqlServerCe.SqlCeDataReader
        ' Questions are read from the Base test when one is given, matching where the categories
        ' come from.
        If _Base <> "" Then
            _CategoryList = GetCategories(_Base)
            _CustomTestAttributes = GetAttributes(_TestID)
            dr = IUpdateDAL.GetQuestions(_Base)
        Else
            _CategoryList = GetCategories(_TestID)
            dr = IUpdateDAL.GetQuestions(_TestID)
        End If
        If Not dr Is Nothing Then
            _QuestStatusList = New ArrayList
            While dr.Read
                ' Without Base every row is kept. With Base, a row is kept once for each attribute
                ' whose Type is "Category" and whose Code equals the trimmed CatID. So attributes
                ' ("Category","3") and ("Category","5") keep the questions of categories 3 and 5,
                ' and two attributes with the same code add the question twice.
                If _Base = "" Then
                    _QuestStatusList.Add(New QStatus(dr.Item("QuestID"), dr.Item("CatID")))
                Else
                    For Each objAttribute As CustomTestAttributes In _CustomTestAttributes
                        If objAttribute.Type = "Category" And objAttribute.Code = Trim(dr.Item("CatID")) Then
                            _QuestStatusList.Add(New QStatus(dr.Item("QuestID"), dr.Item("CatID")))
                        End If
                    Next
                End If
            End While
            If Not dr.IsClosed Then
                dr.Close()
                dr.Dispose()
            End If

            ' Places the session on the first question for GetQuestion traversal.
            _counter = 0
        End If

        ProcessOrderList()
    End Sub
    ''' <summary>
    ''' Returns Nothing when no reader is obtained and an empty list when the test has no category
    ''' rows; each row becomes a Category of CatID and Description.
    ''' </summary>
    Public Function GetCategories(ByVal _strTestID As String) As ArrayList
        Dim _listCat As ArrayList
        Dim dr As SqlServerCe.SqlCeDataReader = IUpdateDAL.GetCategories(_strTestID)
        If Not dr Is Nothing Then
            _listCat = New ArrayList
            While dr.Read
                _listCat.Add(New Category(dr.Item("CatID"), dr.Item("Description")))
            End While
            If Not dr.IsClosed Then
                dr.Close()
                dr.Dispose()
            End If
        End If
        Return _listCat
    End Function

#End Region
#Region "Custom methods"
    ''' <summary>
    ''' Cuts the list to the requested count and optionally shuffles it. Exceptions, such as
    ''' non-numeric count text, are shown in a message box and the constructor carries on.
    ''' </summary>
    Private Sub ProcessOrderList()
        Dim e As Exception
        Try
            'Compute Number of questions. If specified <All> then count existing questions
            Dim QuestCount As Integer
            If Trim(_NumberOfQuestions) = "All" Then
                QuestCount = _QuestStatusList.Count
                _NumberOfQuestions = _QuestStatusList.Count
            Else
                ' A request above the available count is capped: "10" with 6 statuses keeps 6, and
                ' NumberOfQuestions becomes "6".
                QuestCount = CType(Trim(_NumberOfQuestions), Integer)
                If QuestCount > _QuestStatusList.Count Then
                    QuestCount = _QuestStatusList.Count
                End If
                _NumberOfQuestions = QuestCount
            End If

            'Processing randomization
            Dim intRandomIndex As Integer
            Dim tmpQuestStatusList As ArrayList = New ArrayList()
            For i As Integer = 0 To QuestCount - 1
                If _Randomized Then
                    Randomize()
                    ' Picks an index from 0 to Count-1 among the statuses still left and removes
                    ' that status, so none is drawn twice; with 5 left and Rnd returning 0.7 the
                    ' index is Int(3.5) = 3.
                    intRandomIndex = Int(_QuestStatusList.Count * Rnd() + 0)
                    tmpQuestStatusList.Insert(i, _QuestStatusList.Item(intRandomIndex))
                    _QuestStatusList.RemoveAt(intRandomIndex)
                Else
                    ' Without randomization the first QuestCount statuses are kept in their read
                    ' order.
                    tmpQuestStatusList.Insert(i, _QuestStatusList.Item(i))
                End If
            Next
            ' When QuestCount is 0 the new list stays empty and the original list is kept
            ' unchanged.
            If Not tmpQuestStatusList Is Nothing AndAlso tmpQuestStatusList.Count > 0 Then
                _QuestStatusList.Clear()
                _QuestStatusList = tmpQuestStatusList
            End If
        Catch e
            MsgBox(e.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Passing 0, the default, returns the question at _counter; any other value selects that
    ''' question ID, so an ID of 0 can only be reached by traversal.
    ''' </summary>
    Public Function GetQuestion(Optional ByVal intQuestID As Integer = 0) As Question
        Dim QuestStat As QStatus
        'Set current question status and questionID
        If intQuestID = 0 Then 'Question traversal
            ' Requires _counter to be within the list bounds; callers move it through Counter.
            QuestStat = _QuestStatusList.Item(_counter)
            intQuestID = QuestStat.QuestID
        Else 'By selected question
            For Each QuestStat In _QuestStatusList
                If QuestStat.QuestID = intQuestID Then
                    Exit For
                End If
            Next
            ' Keeps _counter on the selected question so that IsQuestionAnswersCorrect and later
            ' traversal work from it.
            _counter = _QuestStatusList.IndexOf(QuestStat)
        End If

        'If not contains question, read it from DB, else return the existing object
        Dim Question As Question
        ' Each question is read from the database once. Grading compares against the correct IDs
        ' copied here, so a status gets them only once its question has been loaded.
        ' A question without its row (Nothing) is not cached.
        If Not _QuestsList.Contains(intQuestID) Then
            Question = GetQuestionByID(intQuestID)
            If Not Question Is Nothing Then
                _QuestsList.Add(intQuestID, Question)
                'Update CorrectAnswerIDsList
                QuestStat.CorrectAnswerIDsList = Question.CorrectAnswerIDsList
            End If
        Else
            Question = _QuestsList.Item(intQuestID)
        End If
        Return Question
    End Function
    ''' <summary>
    ''' Reads from the Base test when one is set, takes only the first row returned, and gives
    ''' Nothing when there is no reader or no row.
    ''' </summary>
    Public Function GetQuestionByID(ByVal QuestID As Integer) As Question
        'Get the question from specified test
        Dim dr As SqlServerCe.SqlCeDataReader
        If _Base <> "" Then
            dr = IUpdateDAL.GetQuestionByID(_Base, QuestID)
        Else
            dr = IUpdateDAL.GetQuestionByID(_TestID, QuestID)
        End If

        Dim Question As Question
        If Not dr Is Nothing Then
            While dr.Read
                Question = New Question(dr.Item("QuestID"), _
                                    dr.Item("TestID"), _
                                    dr.Item("CatID"), _
                                    dr.Item("Overview"), _
                                    dr.Item("Img"), _
                                    dr.Item("mImg"), _
                                    CType(dr.Item("Ord"), String), _
                                    CType(dr.Item("SMKCode"), String), CType(dr.Item("SMKDescription"), String), CType(dr.Item("CFRCode"), String), CType(dr.Item("CFRDescription"), String))
                Exit While
            End While
        End If
        ' The reader is closed and disposed only when one was obtained and is still open.
        If Not dr Is Nothing AndAlso Not dr.IsClosed Then
            dr.Close()
            dr.Dispose()
        End If
        Return Question
    End Function
    ''' <summary>
    ''' A question counts as correct only when it has at least one correct answer, the selected
    ''' count equals the correct count, and every selected ID is among the correct ones. Correct
    ''' {4,7} with selected {7,4} counts; selected {4} does not. Correct IDs are copied into a
    ''' status only when GetQuestion loads its question.
    ''' </summary>
    Private Sub ComputeOverallTestGrade()
        'Check if selected an answer.
        Dim iCorrect As Integer = 0
        For Each objStatus As QStatus In _QuestStatusList
            'Check whether all correct answers have been selected.
            If objStatus.SelectedAnswerIDsList.Count = objStatus.CorrectAnswerIDsList.Count Then
                Dim isCorrect As Boolean = True
                If objStatus.CorrectAnswerIDsList.Count > 0 Then
                    For Each ObjectAns As Integer In objStatus.SelectedAnswerIDsList.Values
                        If Not objStatus.CorrectAnswerIDsList.Contains(ObjectAns) Then
                            isCorrect = False
                        End If
                    Next
                Else
                    isCorrect = False
                End If
                If isCorrect Then
                    iCorrect += 1
                End If
            End If
        Next
        ' 7 correct with NumberOfQuestions "9" gives Int(77.78) = 77, a pass when PercentageToPass
        ' is 77 or less.
        _intOverallTestPercentage = Int(iCorrect * (100 / CType(_NumberOfQuestions, Integer)))
        If _intOverallTestPercentage >= _minPercentage Then
            _boolTestStatus = True
        Else
            _boolTestStatus = False
        End If
    End Sub
    ''' <summary>
    ''' Applies the same correctness rule to the current question at _counter only, returning False
    ''' when the counts differ or when there are no correct IDs.
    ''' </summary>
    Public Function IsQuestionAnswersCorrect() As Boolean
        Dim objStatus As QStatus = _QuestStatusList.Item(_counter)
        Dim isCorrect As Boolean = True 'Check whether all correct answers are selected.
        'Check whether all correct answers have been selected.
        If objStatus.SelectedAnswerIDsList.Count = objStatus.CorrectAnswerIDsList.Count Then
            If objStatus.CorrectAnswerIDsList.Count > 0 Then
                For Each ObjectAns As Integer In objStatus.SelectedAnswerIDsList.Values
                    If Not objStatus.CorrectAnswerIDsList.Contains(ObjectAns) Then
                        isCorrect = False
                    End If
                Next
            Else
                isCorrect = False
            End If
        Else
            isCorrect = False
        End If
        Return isCorrect
    End Function
    ''' <summary>
    ''' Grades only the statuses of CatID with the same rule: 2 correct of 3 gives Int(66.67) = 66,
    ''' and a category with no questions in this session gives -1 rather than 0.
    ''' </summary>
    Public Function ComputeCategoryGrade(ByVal CatID As Integer) As Integer
        Dim Grade As Integer
        Dim iCorrect As Integer = 0 'No of Correct Questions by category
        Dim iQuestCat As Integer = 0 'No of Questions by category
        For Each objStatus As QStatus In _QuestStatusList
            'Check if belong to the specified category
            If objStatus.CatId = CatID Then
                iQuestCat += 1 'Add up no of questions of this category
                'Check whether all correct answers have been selected.
                If objStatus.SelectedAnswerIDsList.Count = objStatus.CorrectAnswerIDsList.Count Then
                    Dim isCorrect As Boolean = True
                    If objStatus.CorrectAnswerIDsList.Count > 0 Then
                        For Each ObjectAns As Integer In objStatus.SelectedAnswerIDsList.Values
                            If Not objStatus.CorrectAnswerIDsList.Contains(ObjectAns) Then
                                isCorrect = False
                            End If
                        Next
                    Else
                        isCorrect = False
                    End If
                    If isCorrect Then
                        iCorrect += 1
                    End If
                End If
            End If
        Next
        If iQuestCat = 0 Then
            Grade = -1
        Else
            Grade = Int(iCorrect * (100 / iQuestCat))
        End If
        Return Grade
    End Function
    ''' <summary>
    ''' Returns -1 instead of 0 when the session has no question of CatID, matching the no-questions
    ''' value of ComputeCategoryGrade.
    ''' </summary>
    Public Function ComputeCategoryNoQuest(ByVal CatID As Integer) As Integer
        Dim iQuestCat As Integer = 0 'No of Questions by category
        For Each objStatus As QStatus In _QuestStatusList
            'Check if belong to the specified category
            If objStatus.CatId = CatID Then
                iQuestCat += 1 'Add up no of questions of this category
            End If
        Next
        If iQuestCat = 0 Then
            Return -1
        Else
            Return iQuestCat
        End If
    End Function
    ''' <summary>
    ''' Like GetCategories, returns Nothing without a reader and otherwise one CustomTestAttributes
    ''' per row from Type and Code; the session constructor filters these on Type "Category".
    ''' </summary>
    Public Function GetAttributes(ByVal _strTestID As String) As ArrayList
        Dim _listAttr As ArrayList
        Dim dr As SqlServerCe.SqlCeDataReader = IUpdateDAL.GetAttributes(_strTestID)
        If Not dr Is Nothing Then
            _listAttr = New ArrayList
            While dr.Read
                _listAttr.Add(New CustomTestAttributes(dr.Item("Type"), dr.Item("Code")))
            End While
            If Not dr.IsClosed Then
                dr.Close()
                dr.Dispose()
            End If
        End If
        Return _listAttr
    End Function
#End Region
#Region "AddDeleteQuestions"
    Public Function AddQuestion(ByVal Question As Question) As Boolean
    End Function
    Public Function DeleteQuestion(ByVal Question As Question) As Boolean
    End Function
    Public Function CopyAndPasteQuestion(ByVal QuestID As Integer, ByVal TestID As String) As Boolean
    End Function
#End Region
End Class
