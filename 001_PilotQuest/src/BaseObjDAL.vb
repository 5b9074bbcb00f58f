Imports System.Data.SqlServerCe

''' <summary>
''' Holds one connection to the main database and one connection per base test, all opened in
''' the constructor.
''' </summary>
Public Class BaseObjDAL


#Region " Constructor "

    Sub New()
        Try
            ' With Persist Security Info=False, the password is dropped from ConnectionString
            ' once the connection is open.
            _Connection = New SqlServerCe.SqlCeConnection( _
              "Persist Security Info=False; DataSource = " & SQL_CE_PilotQuestDB & ";" & _
               "Password = {DATABASE_PASSWORD};")

            _Connection.Open()
            _TestConArray = New ArrayList ' create a new TestConnection arrayList

        Catch ex As Exception
            ' A failure here only shows a message. The query below goes through CN, which
            ' tries to open the connection again.
            MsgBox("BaseObjDAL; New: Cannot create 'SqlServerCe.SqlCeConnection' ")
        End Try
        ' Read list of tests in MasterTest database
        Dim SQL As String = ""
        SQL = "SELECT TestID, Description, Version, Base , DisplayIM, PercentageToPass, " & _
              "Timer FROM MasterTests ORDER BY ID"

        ' Create a command object
        Dim cmd As New SqlCeCommand
        Try
            cmd = New SqlCeCommand(SQL, CN)
            Dim dr As SqlCeDataReader = cmd.ExecuteReader
            If Not (dr Is Nothing) Then
                ' Only tests with an empty Base get their own database and entry. The path is
                ' SQL_CE_TestsRoot plus the trimmed TestID plus ".sdf", so TestID "PPL" gives
                ' SQL_CE_TestsRoot & "PPL.sdf".
                Dim strDBPath As String
                'Iterate through the tests
                Do While dr.Read()  'iterate through the Tests
                    ' Set the TestID paths
                    If Trim(dr.Item("Base")) = "" Then
                        ' The test is not based on another one so add the the mastertest database 
                        strDBPath = SQL_CE_TestsRoot & Trim(CType(dr.Item("TestID"), String)) & ".sdf"
                        ' and create add the new connection to the TestConArray
                        Me._TestConArray.Add(New TestConnection(Trim(CType(dr.Item("TestID"), String)), strDBPath))

                    End If
                Loop

                ' TestConArray is a structure array with TestID and its connection pointer. To find the required 
                ' connection pointer (from the array) a FOR-EACH iteration is taking place in the get of CNTest
                ' read only item of CNTest. 

                If Not dr.IsClosed Then dr.Close()
            Else
                Throw New System.Exception("BaseGetTests : Cannot create SqlServerCe.SqlCeDataReader")
            End If
            ' Exit Try still runs Finally, so cmd is disposed on every path.
            Exit Try
        Catch eSQL As SqlCeException
            Throw eSQL
        Catch eX As Exception
            Throw eX
        Finally
            ' Release resources
            cmd.Dispose()
        End Try
    End Sub

#End Region

#Region " Properties and Structures "

#Region " CN "

    Private _Connection As SqlServerCe.SqlCeConnection

    ' connection pointer to pilotQuestDB database. If the the connection is CLOSED 
    ' puts it into OPEN state before returning 
    Protected ReadOnly Property CN() As SqlServerCe.SqlCeConnection
        Get
            ' Reopens a closed connection, so CloseConnection can be called and the object
            ' reused.
            If _Connection.State <> ConnectionState.Open Then
                _Connection.Open()
            End If

            Return _Connection
        End Get
    End Property


#End Region

#Region " CNTest "

    Private _TestConArray As ArrayList ' an array with the connections to the tests

    ''' <summary>
    ''' Pairs a TestID with its own connection. The password wraps the TestID in fixed text, so
    ''' each test file has its own password.
    ''' </summary>
    Public Structure TestConnection

        Public TestID As String ' the ID of the test
        Public ConnectionT As SqlCeConnection

        Public Sub New(ByVal test As String, ByVal strDBPath As String)
            TestID = test

            Try
                Me.ConnectionT = New SqlServerCe.SqlCeConnection( _
                  "DataSource=" & strDBPath & ";" & "Password = {TEST_PASSWORD_PREFIX}" & test & "{TEST_PASSWORD_SUFFIX};")

                ' An open failure only shows a message. The entry is still added, and CNTest
                ' tries to open it again.
                ConnectionT.Open()

            Catch ex As Exception
                MsgBox("BaseObjDAL; New: Cannot create test 'SqlServerCe.SqlCeConnection' ")
            End Try
        End Sub

    End Structure

    ' returns a specific test connection pointer (from the test array).
    ' If the the connection is CLOSED puts it into OPEN state before returning 

    Protected Default ReadOnly Property CNTest(ByVal TestID As String) As SqlServerCe.SqlCeConnection
        Get
            ' find the connection pointer for the requested test
            Dim objTestCon As New TestConnection
            ' Stored IDs are trimmed and compared with =, so pass the TestID without padding.
            For Each objTestCon In _TestConArray
                If objTestCon.TestID = TestID Then Exit For
            Next
            ' A test without its own database (a custom test) has no entry, and no connection.
            If objTestCon.TestID <> TestID OrElse objTestCon.ConnectionT Is Nothing Then Return Nothing

            ' Reopening here lets CloseTestConnections run between uses.
            If objTestCon.ConnectionT.State <> ConnectionState.Open Then
                objTestCon.ConnectionT.Open()
            End If

            Return objTestCon.ConnectionT
        End Get
    End Property

#End Region

#End Region


#Region " Public Functions and Subs "

    ''' <summary>
    ''' Connections are closed, not disposed. They stay in the array so CNTest can reopen them.
    ''' </summary>
    Public Sub CloseTestConnections()
        Dim objTestCon As New TestConnection
        Try
            For Each objTestCon In _TestConArray
                If objTestCon.ConnectionT.State = ConnectionState.Open Then
                    objTestCon.ConnectionT.Close()
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("Error on closing test connections!", AppHeaderName)
        End Try
    End Sub


#End Region

End Class
