' Sets up the application's starting state: it creates the shared objDAL, confirms that the
' configuration database exists, and fills the Users and Tests lists from IDAL readers. Users and
' Tests are cached in fields, and their getters reload from the database only when the field is
' Nothing. Assigning Nothing therefore forces a fresh read on the next access. Any failure during
' construction surfaces as one exception whose message starts with "ObjApp;New: ", for example
' "ObjApp;New: Configuration database file does not exist!".
Imports System.Data.SqlServerCe
Public Class ObjApp
    Private _DBExist As Boolean
    Private _DBFileName As String
    Private _Users As ArrayList
    Private _Tests As ArrayList

    Public ReadOnly Property DBExist() As Boolean
        Get
            Return _DBExist
        End Get
    End Property

    Public ReadOnly Property DBFileName() As String
        Get
            Return _DBFileName
        End Get
    End Property

    Public Property Users() As ArrayList
        Get
            If Not _Users Is Nothing Then
                Return _Users
            Else
                _Users = GetUsers()
                Return _Users
            End If
        End Get
        Set(ByVal Value As ArrayList)
            _Users = Value
        End Set
    End Property

    Public Property Tests() As ArrayList
        Get
            If Not _Tests Is Nothing Then
                Return _Tests
            Else
                _Tests = GetTests()
                Return _Tests
            End If
        End Get
        Set(ByVal Value As ArrayList)
            _Tests = Value
        End Set
    End Property

    Public Sub New()
        Try
            ' objDAL has to be created first, because CheckDBExistence and every IDAL wrapper call
            ' through it.
            objDAL = New AppObjDAL
            _DBExist = CheckDBExistence()
            ' A missing database stops construction here, before any user or test query runs.
            If Not _DBExist Then
                Throw New Exception("Configuration database file does not exist!")
            End If

            _DBFileName = GetDBFileName()
            ' Both lists are filled here, so the lazy getters return these cached lists until
            ' someone replaces them.
            If _DBExist Then _Users = GetUsers()
            If _DBExist Then _Tests = GetTests()
        Catch ex As Exception
            Throw New Exception("ObjApp;New: " & ex.Message)
        End Try

    End Sub

    Private Function CheckDBExistence() As Boolean
        Return objDAL.CheckDBExistence()
    End Function
    Private Function GetDBFileName() As String

    End Function
    ''' <summary>
    ''' Each row becomes an IDName built from the trimmed UserID, UserName and CallSign columns. A
    ''' Nothing reader gives an empty list instead of an error.
    ''' </summary>
    Public Function GetUsers() As ArrayList
        Dim result As SqlCeDataReader
        Dim objList As New ArrayList
        result = IDAL.GetUsers
        If Not result Is Nothing Then
            Do While result.Read
                objList.Add(New IDName(Trim(result("UserID")), Trim(result("UserName")), Trim(result("CallSign"))))
            Loop
            If Not result.IsClosed Then result.Close()
        End If
        If Not objList Is Nothing Then
            Return objList
        End If
    End Function

    ''' <summary>
    ''' Unlike GetUsers, a Nothing reader throws here, so a test list comes back only when the query
    ''' could run.
    ''' </summary>
    Private Function GetTests() As ArrayList
        Dim result As SqlCeDataReader
        Dim objList As New ArrayList
        result = IDAL.GetTests
        If Not result Is Nothing Then
            Do While result.Read
                Dim strBase As String
                Dim strDescription As String
                Dim strTestID As String
                Dim strPercentageToPass As String
                Dim strVersion As String
                Dim boolDisplayIm As Boolean
                Dim strTimer As String

                ' NULL columns (DBNull) become "", except DisplayIm, which defaults to True.
                If IsDBNull(result("TestID")) Then
                    strTestID = ""
                Else
                    strTestID = result("TestID")
                End If
                If IsDBNull(result("Description")) Then
                    strDescription = ""
                Else
                    strDescription = CStr(result("Description"))
                End If

                If IsDBNull(result("Version")) Then
                    strVersion = ""
                Else
                    strVersion = result("Version")
                End If
                If IsDBNull(result("Base")) Then
                    strBase = ""
                Else
                    strBase = result("Base")
                End If
                If IsDBNull(result("DisplayIm")) Then
                    boolDisplayIm = True
                Else
                    boolDisplayIm = CBool(Trim(result("DisplayIm")))
                End If
                If IsDBNull(result("PercentageToPass")) Then
                    strPercentageToPass = ""
                Else
                    strPercentageToPass = result("PercentageToPass")
                End If
                If IsDBNull(result("Timer")) Then
                    strTimer = ""
                Else
                    strTimer = result("Timer")
                End If

                ' PercentageToPass must hold integer text after trimming, or CInt throws and the
                ' whole load fails; for example, " 70 " becomes 70. The text fields are passed
                ' through trimmed.
                objList.Add(New PilotQuest.Test(Trim(strTestID), Trim(strDescription), Trim(strVersion), Trim(strBase), boolDisplayIm, CInt(Trim(strPercentageToPass)), Trim(strTimer)))
            Loop
            If Not result.IsClosed Then result.Close()
        Else
            Throw New Exception("GetTests : Cannot create SqlServerCe.SqlCeDataReader")
        End If
        If Not objList Is Nothing Then
            Return objList
        End If
    End Function

End Class
