' Keeps one SQL Server Compact connection to the Common.SQL_CE_PQDB database for derived
' data-access classes, which reach it through CN.
Imports System.Data.SqlServerCe
Public Class BaseObjUpdateDAL
    Private _Connection As SqlServerCe.SqlCeConnection
    Protected ReadOnly Property CN() As SqlServerCe.SqlCeConnection
        Get
            ' Any state other than Open makes CN reopen the connection, so callers get an open
            ' connection or an exception.
            If _Connection.State <> ConnectionState.Open Then
                _Connection.Open()
            End If
            Return _Connection
        End Get
    End Property
    Public Sub New()
        Try
            _Connection = New SqlServerCe.SqlCeConnection("DataSource=" & Common.SQL_CE_PQDB & ";" & "Password = PASSWORD_PREFIX_PLACEHOLDER<" & Common.UTest & ">PASSWORD_SUFFIX_PLACEHOLDER;")
        Catch ex As Exception
            MsgBox("BaseObjUpdateDAL; New: Cannot create 'SqlServerCe.SqlCeConnection' ")
        End Try
    End Sub
End Class
