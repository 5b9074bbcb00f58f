Option Explicit On 

Imports System.IO
Imports System.Reflection
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Data.SqlServerCe
Imports Settings

''' <summary>
''' Start-up entry point: pulls in a separately installed update package, then opens the matching
''' first form.
''' </summary>
Module Start

    ''' <summary>
    ''' Opens UpdateTests when an update database was found, otherwise the normal UI. An error is
    ''' shown with the critical icon.
    ''' </summary>
    Sub Main()


        ' Must run before the check below, because it sets SQL_CE_PQDB.
        SetCompileDirectories()

        If Not Common.SQL_CE_PQDB = "" Then
            Try
                Application.Run(New UpdateTests)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        Else
            Try
                Application.Run(New BaseUIObject)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End If


    End Sub
    Sub SetCompileDirectories()

        ' Folder of the running executable; every data and image path is built from it.
        Dim CurrentDir As String = System.IO.Path.GetDirectoryName([Assembly].GetExecutingAssembly().GetModules()(0).FullyQualifiedName)
        Common.BaseDir = CurrentDir
        Common.strBaseAImgPath = CurrentDir & "\AImg\"
        Common.strBaseTImgPath = CurrentDir & "\TImg\"

        Common.SQL_CE_PilotQuestDB = CurrentDir & "\Data\PilotQuest.sdf"
        Common.SQL_CE_TestsRoot = CurrentDir & "\Data\"

        Dim strUpdateFile As String
        Try
            ' Runs before the Updates folder is scanned, because it may create, fill or replace
            ' that folder.
            SetUpdates()
        Catch ex As Exception
            MessageBox.Show("Start(SetCompileDirectories): " & ex.Message, Common.AppHeaderName)
        End Try

        Dim strUDocumentsDir As String = Common.BaseDir & "\Updates"

        'information about the Database, its name - for updating the database
        If Directory.Exists(strUDocumentsDir) Then
            Dim Sources As String() = Directory.GetFiles(strUDocumentsDir, "*.sdf")
            If Not Sources Is Nothing AndAlso Sources.Length > 0 Then
                strUpdateFile = Sources(0)
                ' File name without its ".sdf" extension. Example: "\A\Q2.sdf" gives "Q2".
                Common.UTest = Path.GetFileNameWithoutExtension(strUpdateFile)
                'Test if Data is updated with a new database
                If File.Exists(strUDocumentsDir & "\" & Common.UTest & ".sdf") Then
                    Common.SQL_CE_PQDB = CurrentDir & "\Updates\" & Common.UTest & ".sdf"
                Else
                    Common.SQL_CE_PQDB = ""
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Moves the database and images of the "PilotQuest Test" package into this app's folder, then
    ''' removes that package. Returns False when either package is not installed, and also when an
    ''' exception is caught.
    ''' </summary>
    Private Function SetUpdates() As Boolean

        Dim inst As New InterfaceR
        Try
            Dim appInstallDir As String = inst.GetInstallDir("ZALRARO CORP PilotQuest")
            Dim appInstallDirUpdate As String = inst.GetInstallDir("ZALRARO CORP PilotQuest Test")
            'if the product had been uninstalled then there is nothing to update to
            If appInstallDir = "" Or appInstallDirUpdate = "" Then
                Return (False)
            End If

            'Check for updates to the DB
            'and if nothing to update then just quit
            If appInstallDir = appInstallDirUpdate Then
                ' Both packages share one folder, so there is nothing to move; only the package
                ' entry is removed.
                inst.UninstallApp("ZALRARO CORP PilotQuest Test")
                Return (True)
            End If

            'Cleaning the Updates folder
            If Directory.Exists(Common.BaseDir & "\Updates") Then
                ' Cleared before anything is copied or moved in, so no files from an earlier
                ' update remain. The Move below also needs this destination to be absent.
                Directory.Delete(Common.BaseDir & "\Updates", True)
            End If

            Dim supCE As New Support
            'This update will only apply when the application can be installed on an SD card
            If supCE.Installed Then
                Dim UpdatesAppInsl As String() = appInstallDirUpdate.Split("\")
                Dim strAppInsl As String() = appInstallDir.Split("\")
                ' Paths start with "\", so element 1 is the top-level folder, e.g. "Storage Card"
                ' in "\Storage Card\PilotQuest". Different top folders mean different storage,
                ' where Directory.Move cannot be used, so files are copied instead.
                If UpdatesAppInsl(1) <> strAppInsl(1) Then
                    'means the default path for the two versions is different, so update required
                    If Directory.Exists(appInstallDirUpdate & "\Updates") Then
                        Dim Sources As String() = Directory.GetFiles(appInstallDirUpdate & "\Updates", "*.sdf")
                        ' Only exactly one database file is taken; with none or several, nothing
                        ' is copied.
                        If Sources.Length() = 1 Then
                            ' File name including its extension.
                            Dim strNameFile As String = Path.GetFileName(Sources(0))
                            If Not Directory.Exists(Common.BaseDir & "\Updates") Then
                                Directory.CreateDirectory(Common.BaseDir & "\Updates")
                            End If
                            File.Copy(Sources(0), Common.BaseDir & "\Updates\" & strNameFile, True)
                            ' A package without pictures has no TImg folder.
                            If Directory.Exists(appInstallDirUpdate & "\Updates\TImg") Then Sources = Directory.GetFiles(appInstallDirUpdate & "\Updates\TImg") Else Sources = New String() {}
                            If Sources.Length > 0 Then
                                If Not Directory.Exists(Common.BaseDir & "\Updates\TImg") Then
                                    Directory.CreateDirectory(Common.BaseDir & "\Updates\TImg")
                                End If
                                For Each st As String In Sources
                                    strNameFile = Path.GetFileName(st)
                                    File.Copy(st, Common.BaseDir & "\Updates\TImg\" & strNameFile, True)
                                Next
                            End If
                        End If
                    End If
                Else
                    'The versions are installed on the same device, so just move the Updates directory
                    If Directory.Exists(appInstallDirUpdate & "\Updates") Then
                        Directory.Move(appInstallDirUpdate & "\Updates", Common.BaseDir & "\Updates")
                    End If
                End If
            Else
                'Start copy the Databases  
                If Directory.Exists(appInstallDirUpdate & "\Data") Then
                    Dim Sources As String() = Directory.GetFiles(appInstallDirUpdate & "\Data", "*.sdf")
                    If Sources.Length() = 1 Then
                        Dim strNameFile As String = Path.GetFileName(Sources(0))
                        If Not Directory.Exists(Common.BaseDir & "\Data") Then
                            Directory.CreateDirectory(Common.BaseDir & "\Data")
                        End If
                        File.Copy(Sources(0), Common.BaseDir & "\Data\" & strNameFile, True)
                    End If
                End If
                'Start copy the TImg directory
                Dim UpdatesAppInsl As String() = appInstallDirUpdate.Split("\")
                Dim strAppInsl As String() = appInstallDir.Split("\")
                If UpdatesAppInsl(1) <> strAppInsl(1) Then
                    'that means the default path for the two versions is different
                    If Directory.Exists(appInstallDirUpdate & "\TImg\PQ_Trial") Then
                        Dim Sources As String() = Directory.GetFiles(appInstallDirUpdate & "\TImg\PQ_Trial")
                        If Sources.Length > 0 Then
                            If Not Directory.Exists(Common.BaseDir & "\TImg") Then
                                Directory.CreateDirectory(Common.BaseDir & "\TImg")
                            End If
                            If Not Directory.Exists(Common.BaseDir & "\TImg\PQ_Trial") Then
                                Directory.CreateDirectory(Common.BaseDir & "\TImg\PQ_Trial")
                            End If
                            For Each st As String In Sources
                                Dim strNameFile As String = st
                                strNameFile = Path.GetFileName(strNameFile)
                                File.Copy(st, Common.BaseDir & "\TImg\PQ_Trial\" & strNameFile, True)
                            Next
                        End If
                    End If
                Else
                    'the two versions share the same the application folder
                    'so just move the directory
                    If Not Directory.Exists(Common.BaseDir & "\TImg") Then
                        Directory.CreateDirectory(Common.BaseDir & "\TImg")
                    End If
                    If Directory.Exists(appInstallDirUpdate & "\TImg\PQ_Trial") Then
                        ' Directory.Move throws if BaseDir\TImg\PQ_Trial already exists, so an earlier
                        ' update's pictures give way to this one's.
                        If Directory.Exists(Common.BaseDir & "\TImg\PQ_Trial") Then Directory.Delete(Common.BaseDir & "\TImg\PQ_Trial", True)
                        Directory.Move(appInstallDirUpdate & "\TImg\PQ_Trial", Common.BaseDir & "\TImg\PQ_Trial")
                    End If
                End If
            End If
            'Delete the version's application directory
            If appInstallDirUpdate = "\Program Files\PilotQuest" Then
                If Directory.Exists(appInstallDirUpdate) Then
                    Directory.Delete(appInstallDirUpdate, True)
                End If
            Else
                ' Deletes the package's own folder, e.g. "\Storage Card\PQTest"; its parent may
                ' hold the application too.
                Dim str() As String = appInstallDirUpdate.Split("\")
                If Not str Is Nothing Then
                    If Directory.Exists(appInstallDirUpdate) Then
                        Directory.Delete(appInstallDirUpdate, True)
                    End If
                End If
            End If


            inst.UninstallApp("ZALRARO CORP PilotQuest Test")
            ' The equality check above then treats the package as already applied if GetInstallDir
            ' returns this value.
            inst.SetAppInstallDir("ZALRARO CORP PilotQuest Test", appInstallDir)
            Return (True)
        Catch ex As Exception
            MessageBox.Show("Start(SetUpdates): " & ex.Message, Common.AppHeaderName)
        End Try

    End Function

End Module
