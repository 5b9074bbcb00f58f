' Represents a standard or custom test and drives one run through it. The settings constructor
' loads only descriptive data, categories and custom attributes. The run constructor reads the
' question rows through IDAL and builds a QStatus for each kept question, filtering by category
' attributes for a custom test; ProcessOrderList then trims the list and may shuffle it. During a
' run, _counter points at the current QStatus. GetQuestion loads and caches the Question and
' copies its correct answers into that QStatus, and the scoring functions compare selected answers
' with correct ones. A custom test reads its categories and questions under its base test's ID.
Option Strict Off
Option Explicit On 
Public Class Test
#Region "Properties"
    Private _TestID As String
    Private _Description As String
    Private _Version As String
    Private _UserID As String
    Private _Base As String
    Private _DisplayImgs As Boolean
    Private _minPercentage As Integer
    Private _ElapseTime As TimeSpan
    Private _CustomTestAttributes As ArrayList
    Private _BaseDescription As String

    'not all property will have "Let properties"
    'Base property will contain it's base's ID if a customized test
    Private _Randomized As Boolean
    ''' <summary>
    ''' Either "All" or a count as text. ProcessOrderList replaces it with the number of questions
    ''' actually picked, which PercentageComplete and the overall grade divide by.
    ''' </summary>
    Private _NumberOfQuestions As String

    Private _CategoryList As ArrayList
    ''' <summary>
    ''' Cache of loaded Question objects keyed by question ID, filled by GetQuestion.
    ''' </summary>
    Private _QuestsList As Hashtable


    ''' <summary>
    ''' QStatus entries in the order they are asked. After ProcessOrderList it holds only the
    ''' questions chosen for this run.
    ''' </summary>
    Private _QuestStatusList As ArrayList
    ''' <summary>
    ''' Numerator of PercentageComplete; this class only reads it, and it is set from outside
    ''' through advCounter.
    ''' </summary>
    Private _advcounter As Integer
    ''' <summary>
    ''' Index of the current entry in _QuestStatusList, used by GetQuestion when no ID is given and
    ''' by IsQuestionAnswersCorrect.
    ''' </summary>
    Private _counter As Integer
    ''' <summary>
    ''' 999 marks the grade as not yet computed. The first read of OverallTestPercentage or
    ''' TestStatus computes it, and after that the stored value is returned without rescoring.
    ''' </summary>
    Private _intOverallTestPercentage As Integer = 999
    ''' <summary>
    ''' Holds the pass result as text: with Option Strict Off, the Boolean assigned in
    ''' ComputeOverallTestGrade becomes "True" or "False", and TestStatus turns it back with CBool.
    ''' </summary>
    Private _boolTestStatus As String

    Public ReadOnly Property TestID() As String
        Get
            TestID = _TestID
        End Get
    End Property
    Public ReadOnly Property Description() As String
        Get
            Description = _Description
        End Get
    End Property
    Public ReadOnly Property BaseDescription() As String
        Get
            BaseDescription = _BaseDescription
        End Get
    End Property
    Public ReadOnly Property Version() As String
        Get
            Version = _Version
        End Get
    End Property
    Public ReadOnly Property UserID() As String
        Get
            UserID = _UserID
        End Get
    End Property
    Public ReadOnly Property Base() As String
        Get
            Base = _Base
        End Get
    End Property
    Public Property DisplayImgs() As Boolean
        Get
            DisplayImgs = _DisplayImgs
        End Get
        Set(ByVal Value As Boolean)
            _DisplayImgs = Value
        End Set
    End Property
    Public Property PercentageToPass() As Integer
        Get
            PercentageToPass = _minPercentage
        End Get
        Set(ByVal Value As Integer)
            _minPercentage = Value
        End Set
    End Property
    Public Property ElapseTime() As TimeSpan
        Get
            ElapseTime = _ElapseTime
        End Get
        Set(ByVal Value As TimeSpan)
            _ElapseTime = Value
        End Set
    End Property

    Public ReadOnly Property NumberOfQuestions() As String
        Get
            NumberOfQuestions = _NumberOfQuestions
        End Get
    End Property
    Public ReadOnly Property HaveQuestions() As Boolean
        Get
            ' False both when no question list was built, as when the database returned no reader,
            ' and when the list is empty.
            If _QuestStatusList Is Nothing Then
                HaveQuestions = False
            Else
                HaveQuestions = IIf(_QuestStatusList.Count > 0, True, False)
            End If
        End Get
    End Property
    Public ReadOnly Property CategoryList() As ArrayList
        Get
            CategoryList = _CategoryList
        End Get
    End Property
    Public ReadOnly Property CustomTestAttributes() As ArrayList
        Get
            CustomTestAttributes = _CustomTestAttributes
        End Get
    End Property
    Public Property Counter() As Integer
        Get
            Counter = _counter
        End Get
        Set(ByVal Value As Integer)
            _counter = Value
        End Set
    End Property
    Public Property advCounter() As Integer
        Get
            advCounter = _advcounter
        End Get
        Set(ByVal Value As Integer)
            _advcounter = Value
        End Set
    End Property
    Public ReadOnly Property QuestsList() As Hashtable
        Get
            QuestsList = _QuestsList
        End Get
    End Property
    Public Property QuestStatusList() As ArrayList
        Get
            QuestStatusList = _QuestStatusList
        End Get
        Set(ByVal Value As ArrayList)
            _QuestStatusList = Value
        End Set
    End Property
    Public ReadOnly Property PercentageComplete() As Integer
        Get
            ' Int truncates the share of questions advanced: 7 of 20 gives 7 * 5 = 35, and 1 of 3
            ' gives 33.33, which becomes 33. NumberOfQuestions must already hold a number, which
            ' ProcessOrderList ensures.
            PercentageComplete = Int(_advcounter * (100 / CInt(_NumberOfQuestions)))
        End Get
    End Property
    Public ReadOnly Property OverallTestPercentage() As Integer
        Get
            If _intOverallTestPercentage = 999 Then
                ComputeOverallTestGrade()
            End If
            OverallTestPercentage = _intOverallTestPercentage
        End Get
    End Property
    Public ReadOnly Property TestStatus() As Boolean
        Get
            ' Checks the same sentinel as OverallTestPercentage, so either property can be read
            ' first.
            If _intOverallTestPercentage = 999 Then
                ComputeOverallTestGrade()
            End If
            TestStatus = CBool(_boolTestStatus)
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Settings constructor: builds the test for display and editing without loading any questions.
    ''' </summary>
    Public Sub New(ByVal TestID As String, ByVal Description As String, ByVal Version As String, ByVal Base As String, ByVal DisplayIms As Boolean, ByVal PercentageToPass As Integer, ByVal Timer As String)

        _TestID = TestID
        _Base = Base
        ' A standard test shows its own description, with " / V" and the version appended when
        ' there is a version. A custom test keeps its own description and looks up its base test's
        ' description separately.
        If _Base = "" Then
            If Trim(version) <> "" Then
                _Description = Description + " / V" + version
            Else
                _Description = Description
            End If
            _BaseDescription = _Description
        Else
            _Description = Description
            _BaseDescription = GetBaseTestDescription(_Base)
        End If
        _Version = version
        _DisplayImgs = DisplayIms
        _minPercentage = PercentageToPass
        If Trim(Timer) <> "" Then
            ' Timer is split on colons into hours, minutes and seconds, so "1:30:00" becomes one
            ' hour thirty minutes. A blank Timer leaves ElapseTime at its zero default.
            _ElapseTime = New TimeSpan(CInt(Split(Timer, ":")(0)), CInt(Split(Timer, ":")(1)), CInt(Split(Timer, ":")(2)))
        End If

        ' An ID of "0" skips loading categories and attributes, leaving both lists Nothing.
        If Trim(_TestID) <> "0" Then
            If _Base <> "" Then
                _CategoryList = GetCategories(_Base)
                _CustomTestAttributes = GetAttributes(_TestID)
            Else
                _CategoryList = GetCategories(_TestID)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Run constructor: reads every question of the test, or of its base test for a custom test,
    ''' then keeps and orders the ones to ask.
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

        _QuestsList = New Hashtable

        Dim drRS As SqlServerCe.SqlCeDataReader
        If _Base <> "" Then
            _CategoryList = GetCategories(_Base)
            _CustomTestAttributes = GetAttributes(_TestID)
            drRS = IDAL.GetQuestions(_Base)
        Else
            _CategoryList = GetCategories(_TestID)
            drRS = IDAL.GetQuestions(_TestID)
        End If

        Dim objCst As CustomTestAttributes
        If IsNothing(drRS) = False Then
            _QuestStatusList = New ArrayList
            Do While drRS.Read
                ' A standard test keeps every question. A custom test keeps a question only when
                ' its trimmed category ID equals the Code of an attribute whose Type is
                ' "Category", and it adds one QStatus for each such matching attribute.
                If _Base = "" Then
                    _QuestStatusList.Add(New QStatus(drRS("QuestID"), drRS("CatID")))
                Else
                    For Each objCst In _CustomTestAttributes
                        If objCst.Type = "Category" And objCst.Code = Trim(drRS("CatID")) Then
                            _QuestStatusList.Add(New QStatus(drRS("QuestID"), drRS("CatID")))
                        End If
                    Next
                End If
            Loop
            If drRS.IsClosed = False Then
                drRS.Close()
                drRS.Dispose()
            End If
            ' Starts the run at the first question.
            _counter = 0
        End If
        ProcessOrderList()
    End Sub

#End Region

#Region "Functions"
    ''' <summary>
    ''' Returns one Category per row for the given test ID, or Nothing when the data layer returned
    ''' no reader.
    ''' </summary>
    Public Function GetCategories(ByVal _strTestID As String) As ArrayList
        Dim _cat As ArrayList
        Dim drRS As SqlServerCe.SqlCeDataReader

        drRS = IDAL.GetCategories(_strTestID)

        If IsNothing(drRS) = False Then
            _cat = New ArrayList
            Do While drRS.Read

                _cat.Add(New Category(drRS("CatID"), drRS("Description")))
            Loop
            If drRS.IsClosed = False Then
                drRS.Close()
                drRS.Dispose()
            End If
        End If
        GetCategories = _cat
    End Function

    ''' <summary>
    ''' Cuts the list to the requested number of questions and, when the test is randomized,
    ''' shuffles the questions while picking them.
    ''' </summary>
    Private Sub ProcessOrderList()
        Try
            Dim intRandomIndex As Integer
            Dim counter As Integer
            ' The requested count is capped at the number available, so asking for 50 of 30 gives
            ' 30. Either way the chosen count is written back to _NumberOfQuestions.
            If Trim(_NumberOfQuestions) = "All" Then
                counter = _QuestStatusList.Count
                _NumberOfQuestions = _QuestStatusList.Count
            Else
                counter = Trim(_NumberOfQuestions)
                If counter > _QuestStatusList.Count Then
                    counter = _QuestStatusList.Count
                End If
                _NumberOfQuestions = counter
            End If

            Dim lstTmp As New ArrayList

            Dim i As Integer
            For i = 0 To counter - 1
                If _Randomized Then
                    ' Randomize reseeds the generator from the system timer before each draw.
                    Randomize()
                    ' Rnd returns a value in [0, 1), so this picks an index from 0 to Count - 1
                    ' among the questions still left. Removing each pick afterwards means no
                    ' question is chosen twice.
                    intRandomIndex = Int(_QuestStatusList.Count * Rnd() + 0)
                    lstTmp.Insert(i, _QuestStatusList(intRandomIndex))
                    _QuestStatusList.RemoveAt(intRandomIndex)

                Else
                    ' Without randomizing, the first counter questions are kept in the order they
                    ' were read.
                    lstTmp.Insert(i, _QuestStatusList(i))
                End If
            Next

            ' The list is replaced only when something was picked, so a test with no questions
            ' keeps its original empty list.
            If (Not lstTmp Is Nothing) AndAlso (lstTmp.Count > 0) Then
                _QuestStatusList.Clear()
                _QuestStatusList = lstTmp
            End If
        Catch ex As Exception
            ' Any error here is shown in a message box and is not passed to the caller.
            MsgBox(ex.Message)
        End Try

    End Sub

    Function GetQuestion(Optional ByVal intQuestID As Integer = Nothing) As Question
        Dim objQstatus As QStatus
        Dim objQ As Question
        ' An Integer compared with Nothing is compared with 0, so calling without an ID, or with
        ' ID 0, returns the question at _counter.
        If intQuestID = Nothing Then
            objQstatus = _QuestStatusList(_counter)
            intQuestID = objQstatus.QuestID
        Else
            For Each objQstatus In _QuestStatusList
                If objQstatus.QuestID = intQuestID Then
                    Exit For
                End If
            Next
            ' Moving _counter to the found entry makes later calls without an ID, and
            ' IsQuestionAnswersCorrect, refer to this question.
            _counter = _QuestStatusList.IndexOf(objQstatus)
        End If
        ' Questions are cached by ID, so each is read from the database once. On that first read
        ' its correct answers are copied into the QStatus. Until then the QStatus has an empty
        ' correct list, and scoring counts the question as wrong. A question that failed to build
        ' (Nothing) is not cached, so the next call reads it again.
        If Not _QuestsList.Contains(intQuestID) Then
            objQ = GetQuestionByID(intQuestID)
            If Not objQ Is Nothing Then
                _QuestsList.Add(intQuestID, objQ)
                'Fix it on the test object itself
                objQstatus.CorrectAnswerIDsList = objQ.CorrectAnswerIDsList
            End If
        Else
            objQ = _QuestsList.Item(intQuestID)
        End If
        GetQuestion = objQ
    End Function
    Public Function GetQuestionByID(ByVal QuestID As Integer) As Question

        Dim drRS As SqlServerCe.SqlCeDataReader
        ' A custom test reads the question under its base test's ID.
        If _Base <> "" Then
            drRS = IDAL.GetQuestionByID(_Base, QuestID)
        Else
            drRS = IDAL.GetQuestionByID(_TestID, QuestID)
        End If

        Dim objQ As Question

        If IsNothing(drRS) = False Then
            ' Only the first row is used, because Exit Do leaves the loop after it.
            Do While drRS.Read
                'is it custom or standard test
                Dim cst_std As String = drRS("SMKCode")

                Dim CFR As String
                Dim SMKTitle As String
                Dim CFRTitle As String
                ' If the chapter columns cannot be read, empty values are used and the user is
                ' told, so the question still loads.
                Try

                    CFR = drRS("CFRCode")
                    SMKTitle = drRS("SMKDescription")
                    CFRTitle = drRS("CFRDescription")
                Catch
                    'quick fix to be able to open db which was missing values for the chapter columns
                    CFR = ""
                    SMKTitle = ""
                    CFRTitle = ""
                    MessageBox.Show("Database is missing some chapter information. Continue!", "PilotQuest")
                End Try


                ' If building the Question fails, the error is shown and Nothing is returned,
                ' which GetQuestion then does not cache.
                Try
                    objQ = New Question(drRS("QuestID"), drRS("TestID"), drRS("CatID"), drRS("Overview"), drRS("Img"), drRS("mImg"), CInt(drRS("Ord")), drRS("SMKCode"), SMKTitle, CFR, CFRTitle)
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                End Try


                Exit Do
            Loop
        End If
        ' The reader is closed whether or not a row was read or the Question was built.
        If Not drRS Is Nothing AndAlso drRS.IsClosed = False Then
            drRS.Close()
            drRS.Dispose()
        End If
        GetQuestionByID = objQ
    End Function
    ''' <summary>
    ''' A question counts as right only when the selected and correct tables are the same size, the
    ''' correct table is not empty, and each selected value is a key of the correct table.
    ''' </summary>
    Private Sub ComputeOverallTestGrade()
        Dim CorrectQuestCounter As Integer = 0
        Dim objQstatus As QStatus
        For Each objQstatus In _QuestStatusList
            If objQstatus.SelectedAnswerIDsList.Count = objQstatus.CorrectAnswerIDsList.Count Then
                Dim boolFlag As Boolean = True
                If objQstatus.CorrectAnswerIDsList.Count > 0 Then
                    Dim ans As Integer
                    For Each ans In objQstatus.SelectedAnswerIDsList.Values
                        If objQstatus.CorrectAnswerIDsList.Contains(ans) = False Then
                            boolFlag = False
                        End If
                    Next
                Else
                    boolFlag = False
                End If

                If boolFlag = True Then
                    CorrectQuestCounter = CorrectQuestCounter + 1
                End If
            End If
        Next
        ' Int truncates, so 17 correct of 20 gives 17 * 5 = 85. ComputeCategoryGrade writes the
        ' same Common fields, so they reflect whichever of the two ran last.
        _intOverallTestPercentage = Int(CorrectQuestCounter * (100 / CInt(_NumberOfQuestions)))
        Common.CatNoQuestions = _NumberOfQuestions
        Common.CatNoCorrectQuestions = CorrectQuestCounter
        ' The test passes when the grade reaches PercentageToPass; an equal value counts as a
        ' pass.
        If _intOverallTestPercentage >= _minPercentage Then
            _boolTestStatus = True
        Else
            _boolTestStatus = False
        End If
    End Sub
    ''' <summary>
    ''' Applies the same correctness rule as ComputeOverallTestGrade, but only to the current
    ''' question at _counter.
    ''' </summary>
    Function IsQuestionAnswersCorrect() As Boolean
        Dim objQstatus As QStatus
        objQstatus = _QuestStatusList(_counter)
        Dim boolFlag As Boolean = True
        If objQstatus.SelectedAnswerIDsList.Count = objQstatus.CorrectAnswerIDsList.Count Then
            If objQstatus.CorrectAnswerIDsList.Count > 0 Then
                Dim ans As Integer
                For Each ans In objQstatus.SelectedAnswerIDsList.Values
                    If objQstatus.CorrectAnswerIDsList.Contains(ans) = False Then
                        boolFlag = False
                    End If
                Next
            Else
                boolFlag = False
            End If
        Else
            boolFlag = False
        End If
        IsQuestionAnswersCorrect = boolFlag
    End Function

    ''' <summary>
    ''' Grades one category with the overall rule. It returns -1 when the run has no questions in
    ''' that category; otherwise 2 right of 3 gives Int(66.67) = 66. Common's counts are set in both
    ''' cases.
    ''' </summary>
    Function ComputeCategoryGrade(ByVal CatID As Integer) As Integer
        Dim CorrectQuestCounter As Integer = 0
        Dim TotalQuestCounter As Integer = 0
        Dim objQstatus As QStatus
        For Each objQstatus In _QuestStatusList
            If objQstatus.CatId = CatID Then
                TotalQuestCounter = TotalQuestCounter + 1
                If objQstatus.SelectedAnswerIDsList.Count = objQstatus.CorrectAnswerIDsList.Count Then
                    Dim boolFlag As Boolean = True
                    If objQstatus.CorrectAnswerIDsList.Count > 0 Then
                        Dim ans As Integer
                        For Each ans In objQstatus.SelectedAnswerIDsList.Values
                            If objQstatus.CorrectAnswerIDsList.Contains(ans) = False Then
                                boolFlag = False
                            End If
                        Next
                    Else
                        boolFlag = False
                    End If

                    If boolFlag = True Then
                        CorrectQuestCounter = CorrectQuestCounter + 1
                    End If
                End If
            End If
        Next
        If TotalQuestCounter = 0 Then
            Common.CatNoQuestions = 0
            Common.CatNoCorrectQuestions = 0
            ComputeCategoryGrade = -1
        Else
            Common.CatNoQuestions = TotalQuestCounter
            Common.CatNoCorrectQuestions = CorrectQuestCounter
            ComputeCategoryGrade = Int(CorrectQuestCounter * (100 / TotalQuestCounter))
        End If
    End Function

    ''' <summary>
    ''' Counts this run's questions in one category, returning -1 instead of 0 when there are none.
    ''' </summary>
    Function ComputeCategoryNoQuest(ByVal CatID As Integer) As Integer
        Dim TotalQuestCounter As Integer = 0
        Dim objQstatus As QStatus
        For Each objQstatus In _QuestStatusList
            If objQstatus.CatId = CatID Then
                TotalQuestCounter = TotalQuestCounter + 1
            End If
        Next
        If TotalQuestCounter = 0 Then
            ComputeCategoryNoQuest = -1
        Else
            ComputeCategoryNoQuest = TotalQuestCounter
        End If
    End Function

    ''' <summary>
    ''' Returns the custom test's Type/Code attribute pairs, or Nothing when no reader came back.
    ''' The run constructor filters questions by the pairs whose Type is "Category".
    ''' </summary>
    Function GetAttributes(ByVal _strTestID As String) As ArrayList
        Dim _Attributes As ArrayList
        Dim drRS As SqlServerCe.SqlCeDataReader

        drRS = IDAL.GetAttributes(_strTestID)

        If IsNothing(drRS) = False Then
            _Attributes = New ArrayList
            Do While drRS.Read
                _Attributes.Add(New CustomTestAttributes(drRS("Type"), drRS("Code")))
            Loop
            If drRS.IsClosed = False Then
                drRS.Close()
                drRS.Dispose()
            End If
        End If
        GetAttributes = _Attributes
    End Function

    Function GetBaseTestDescription(ByVal BaseID As String) As String

        Return Common.objDAL.GetTestDescription(BaseID)

    End Function
    Function AddUpdateCst(ByVal _strDescription As String, ByVal _Type As String, ByVal _Code As String) As Boolean
        ' With a Base set, the existing custom test is updated; otherwise AddCTest is called with
        ' this test's ID and version.
        If _Base <> "" Then
            Return IDAL.UpdateCTest(_TestID, _strDescription, _Type, _Code)
        Else
            Return IDAL.AddCTest(_TestID, _strDescription, _Version, _Type, _Code)
        End If
    End Function
    Function AddUpdateStd() As Boolean

    End Function
    Public Function Remove() As Boolean

        ' Custom and standard tests are removed through different data-layer calls, chosen by
        ' whether Base is set.
        If _Base <> "" Then
            Return IDAL.RemoveCTest(_TestID)
        Else
            Return IDAL.RemoveSTest(_TestID)
        End If
    End Function
    Public Function UpdateTestSettings() As Boolean
        ' For spans under a day, TimeSpan.ToString writes hh:mm:ss, the same colon form the
        ' settings constructor splits.
        Return IDAL.UpdateTestSettings(TestID, DisplayImgs, PercentageToPass, ElapseTime.ToString)
    End Function
    Public Function AddQuestion(ByVal Question As Question) As Boolean

    End Function
    Public Function DeleteQuestion(ByVal Question As Question) As Boolean

    End Function
    Public Function CopyAndPasteQuestion(ByVal QuestID As Integer, ByVal TestID As String) As Boolean

    End Function
#End Region


End Class
