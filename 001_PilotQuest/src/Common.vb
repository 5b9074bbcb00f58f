' Holds the program's shared state as public module fields, which any form can read or replace.
' These include the app and update objects, the data-access objects, the selected test, the view
' options, the current user, the database path strings and image file names. CustomTest, for
' example, passes the chosen test between its handlers through objTest.
Imports System.Data.SqlClient
Imports System.Data.SqlServerCe
Module Common
    Public _objApp As ObjApp
    Public _objAppUpdate As ObjAppUpdate
    Public objDAL As AppObjDAL
    Public objUpdateDAL As AppObjUpdateDAL
    Public objTest As Test
    Public objViewOption As ViewOption
    Public BaseDir As String
    ''' <summary>
    ''' Declared without As, so the field's type is Object; CustomTest uses it as the form caption
    ''' and as the message box title.
    ''' </summary>
    Public AppHeaderName = "Pilot Quest"
    Public StateS As Boolean = False
    Public SelectUser As Boolean = False
    Public CurrentUser As IDName
    Public SQL_CE_PilotQuestDB As String
    Public SQL_CE_PQDB As String
    Public UTest As String
    Public SQL_CE_TestsRoot As String
    Public CatNoQuestions As Integer = 0
    Public CatNoCorrectQuestions As Integer = 0
    Public strImClock As String = "Time.bmp"
    Public strImSplash As String = "PQsplash.jpg"

    Public strImgAnswered_s As String = "aqs.jpg"
    Public strImgUnanswered_s As String = "uqs.gif"
    Public strImgMarked_s As String = "mqs.jpg"
    Public strBaseAImgPath As String
    Public strBaseTImgPath As String
End Module
