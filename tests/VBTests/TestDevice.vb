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
    ''' Lays the program's folder out in a new temporary folder (Data holding a copy of the
    ''' shipped databases) and points the program's paths at it, as Start does.
    ''' </summary>
    Public Function UseFreshData() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "pq-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "Data"))
        For Each f As String In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data"), "*.sdf")
            File.Copy(f, Path.Combine(dir, "Data", Path.GetFileName(f)))
        Next
        PilotQuest.Common.BaseDir = dir
        PilotQuest.Common.strBaseAImgPath = dir & "\AImg\"
        PilotQuest.Common.strBaseTImgPath = dir & "\TImg\"
        PilotQuest.Common.SQL_CE_PilotQuestDB = dir & "\Data\PilotQuest.sdf"
        PilotQuest.Common.SQL_CE_TestsRoot = dir & "\Data\"
        PilotQuest.Common.SQL_CE_PQDB = ""
        Return dir
    End Function

    ''' <summary>Runs action, answering each message box with answer; returns their texts.</summary>
    Public Function Answering(ByVal answer As DialogResult, ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       If text Is Nothing Then Continue For
                                       texts.Add(CStr(text.GetValue(f)))
                                       f.DialogResult = answer
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return texts
    End Function

    Public Function CallPrivate(ByVal target As Object, ByVal method As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(target, args)
    End Function

    Public Function FieldOf(Of T)(ByVal target As Object, ByVal name As String) As T
        Return CType(target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase).GetValue(target), T)
    End Function

End Module
