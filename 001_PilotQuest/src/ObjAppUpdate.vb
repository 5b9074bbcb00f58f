''' <summary>
''' Entry point for the update side. The constructor installs a new AppObjUpdateDAL in
''' Common.objUpdateDAL, so the IUpdateDAL calls made afterwards use it. It then checks that the
''' database exists and loads the test list. A missing database or a failure while reading surfaces
''' as one exception whose message is prefixed with "ObjAppUpdate;New: ". GetTests turns each row of
''' IUpdateDAL.GetTests into a TestUpdate: it trims the text columns, converts DisplayIm to Boolean
''' and PercentageToPass to Integer, and passes Timer as "h:m:s" text. Each such TestUpdate may
''' issue its own category and attribute queries. Setting Tests to Nothing makes the next read
''' reload the list from the database.
''' </summary>
Public Class ObjAppUpdate
    Private _DBExist As Boolean
    Private _DBFileName As String
    Private _Tests As ArrayList
#Region "Public Property"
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
#End Region
#Region "Private Methods"
    Private Function CheckDBExistence() As Boolean
        Return Common.objUpdateDAL.CheckDBExistence()
    End Function
    Private Function GetDBFileName() As String
    End Function
    Private Function GetTests() As ArrayList
        Dim lstTmp As New ArrayList
        Dim dr As SqlServerCe.SqlCeDataReader = IUpdateDAL.GetTests()
        If Not dr Is Nothing Then
            While dr.Read
                lstTmp.Add(New TestUpdate(Trim(dr.Item("TestID")), Trim(dr.Item("Description")), Trim(dr.Item("Version")), Trim(dr.Item("Base")), CBool(Trim(dr.Item("DisplayIm"))), CInt(dr.Item("PercentageToPass")), Trim(dr.Item("Timer"))))
            End While
            If Not dr.IsClosed Then
                dr.Close()
            End If
        Else
            Throw New Exception("GetTests : Cannot create SqlServerCe.SqlCeDataReader")
        End If
        If Not lstTmp Is Nothing Then
            Return lstTmp
        End If
    End Function
#End Region
#Region "New"
    Public Sub New()
        Try
            Common.objUpdateDAL = New AppObjUpdateDAL
            _DBExist = CheckDBExistence()
            If Not _DBExist Then
                Throw New Exception("Configuration database file does not exist!")
            End If
            _DBFileName = GetDBFileName()
            If _DBExist Then
                _Tests = GetTests()
            End If
        Catch ex As Exception
            Throw New Exception("ObjAppUpdate;New: " & ex.Message)
        End Try
    End Sub
#End Region
End Class
