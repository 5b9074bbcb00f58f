Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32

''' <summary>
''' The tests' device: an empty registry (kept by test.runsettings in a folder of the tests' own),
''' a fresh copy of the shipped databases, and an answer to each message box the code shows.
''' </summary>
Module TestDevice

    Public Sub ClearRegistry()
        For Each root As RegistryKey In New RegistryKey() {Registry.LocalMachine, Registry.CurrentUser}
            For Each name As String In root.GetSubKeyNames()
                root.DeleteSubKeyTree(name, False)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Lays the program's folder out in a new temporary folder (copies of the shipped databases
    ''' and pictures) and points the program's paths at it, as Start does.
    ''' </summary>
    Public Function UseFreshData() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "pq-" & Guid.NewGuid().ToString("N"))
        Dim output As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) & Path.DirectorySeparatorChar
        For Each f As String In Directory.GetFiles(output, "*", SearchOption.AllDirectories)
            Dim name As String = f.Substring(output.Length)
            If name.StartsWith("Data") Or name.StartsWith("AImg") Or name.StartsWith("TImg") Then
                Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(dir, name)))
                File.Copy(f, Path.Combine(dir, name))
            End If
        Next
        PilotQuest.Common.BaseDir = dir
        PilotQuest.Common.strBaseAImgPath = dir & "\AImg\"
        PilotQuest.Common.strBaseTImgPath = dir & "\TImg\"
        PilotQuest.Common.SQL_CE_PilotQuestDB = dir & "\Data\PilotQuest.sdf"
        PilotQuest.Common.SQL_CE_TestsRoot = dir & "\Data\"
        PilotQuest.Common.SQL_CE_PQDB = ""
        Return dir
    End Function

    ''' <summary>UseFreshData, then the application object the menu makes; returns its data layer.</summary>
    Public Function UseFreshApp() As AppObjDAL
        UseFreshData()
        PilotQuest.Common._objApp = New ObjApp
        Return PilotQuest.Common.objDAL
    End Function

    ''' <summary>Runs action while tick runs every 50 ms in its message loops, a dialog's too.</summary>
    Public Sub Watching(ByVal action As Action, ByVal tick As Action)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub() tick()
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
    End Sub

    ''' <summary>Runs action, answering each message box with answer; returns their texts.</summary>
    Public Function Answering(ByVal answer As DialogResult, ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim answered As New HashSet(Of Form)
        Watching(action, Sub()
                             For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                 Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                 If text Is Nothing OrElse Not answered.Add(f) Then Continue For
                                 texts.Add(CStr(text.GetValue(f)))
                                 f.DialogResult = answer
                             Next
                         End Sub)
        Return texts
    End Function

    ''' <summary>
    ''' Runs action on a thread of its own, as the program's one UI thread: a path that ends in
    ''' Application.Exit stops that thread's message loops for good. The quit it posts here too is
    ''' taken by DoEvents, or the next dialog on this thread would close at once.
    ''' </summary>
    Public Sub OnOwnThread(ByVal action As Action)
        Dim failure As Exception = Nothing
        Dim ui As New Threading.Thread(Sub()
                                           Try
                                               action()
                                           Catch ex As Exception
                                               failure = ex
                                           End Try
                                       End Sub)
        ui.Start()
        ui.Join()
        Application.DoEvents()
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ''' <summary>Runs sql on the program's database, e.g. to take away what a screen reads.</summary>
    Public Sub Execute(ByVal sql As String)
        Using cn As New System.Data.SqlServerCe.SqlCeConnection("DataSource=" & PilotQuest.Common.SQL_CE_PilotQuestDB & ";")
            cn.Open()
            Call New System.Data.SqlServerCe.SqlCeCommand(sql, cn).ExecuteNonQuery()
        End Using
    End Sub

    Public Function CallPrivate(ByVal target As Object, ByVal method As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(target, args)
    End Function

    Public Function FieldOf(Of T)(ByVal target As Object, ByVal name As String) As T
        Return CType(target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase).GetValue(target), T)
    End Function

End Module
