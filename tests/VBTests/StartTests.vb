Imports Microsoft.Win32

''' <summary>
''' The start: BaseUIObject's constructor and Load, on the registry the device's installers leave.
''' </summary>
<Collection("registry")>
Public Class StartTests

    Public Sub New()
        TestDevice.ClearRegistry()
        TestDevice.UseFreshData()
        Registry.CurrentUser.CreateSubKey("Security\Software\Microsoft").Close()
        Dim trial As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\ZALRARO CORP\PQ\Tests\PQ_Trial")
        trial.SetValue("Tr", 1)
        trial.Close()
    End Sub

    Private Function LoadMenu() As List(Of String)
        Dim shown As List(Of String) = Nothing
        TestDevice.OnOwnThread(Sub()
                                   Dim menu As New BaseUIObject
                                   Assert.Equal("Pilot", CurrentUser.CallSign)
                                   shown = TestDevice.Answering(DialogResult.No, Sub() menu.Show())
                                   menu.Close()
                               End Sub)
        Return shown
    End Function

    <Fact>
    Public Sub Start_RecordsTheTrialAndLetsTheShippedTrialTestIn()
        Assert.Equal({"Day 1 from the 30 days trial period. Register now?"}, LoadMenu())
        Assert.True(New Settings.Support().Installed())
    End Sub

    <Fact>
    Public Sub Start_RefusesATestWithoutItsRegistryEntry()
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\ZALRARO CORP\PQ\Tests\PQ_Trial")

        Assert.Equal({"Day 1 from the 30 days trial period. Register now?", "Test error(2)! Pilot Quest will now close!"}, LoadMenu())
    End Sub

End Class
