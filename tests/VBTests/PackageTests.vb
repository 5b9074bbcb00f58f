Imports Microsoft.Win32

''' <summary>
''' The E6-B from a question.
''' </summary>
<Collection("registry")>
Public Class PackageTests

    Private ReadOnly dir As String

    Public Sub New()
        TestDevice.ClearRegistry()
        dir = TestDevice.UseFreshData()
        Registry.CurrentUser.CreateSubKey("Security\Software\Microsoft").Close()
        Dim trial As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\ZALRARO CORP\PQ\Tests\PQ_Trial")
        trial.SetValue("Tr", 1)
        trial.Close()
    End Sub

    <Fact>
    Public Sub Calculator_GetsTheQuestionItsPictureFolderAndItsCalculatorPictures()
        Dim args As String() = Nothing
        ' Start Test on the menu and on its options, then toolbar button 5 on the question with pictures.
        TestDevice.OnOwnThread(Sub()
                                   Dim menu As New BaseUIObject
                                   TestDevice.Answering(DialogResult.No, Sub() menu.Show())
                                   TestDevice.CallPrivate(menu, "btnStartTest_Click", menu, EventArgs.Empty)
                                   Dim options As TestOptions = TestDevice.FieldOf(Of TestOptions)(menu, "_objFrmTestOption")
                                   TestDevice.CallPrivate(options, "btnTest_Click", options, EventArgs.Empty)
                                   Dim view As TestView = TestDevice.FieldOf(Of TestView)(menu, "_objFrmTest")
                                   AddHandler view.AVCalc, Sub(question, folder, pictures) args = {question, folder, pictures}
                                   While TestDevice.FieldOf(Of Question)(view, "objQuestion").mImg = ""
                                       TestDevice.CallPrivate(view, "ToolBar1_ButtonClick", view.TBView, New ToolBarButtonClickEventArgs(view.ToolBarBtnNext))
                                   End While
                                   TestDevice.CallPrivate(view, "ToolBar1_ButtonClick", view.TBView, New ToolBarButtonClickEventArgs(view.ToolBarCalculator))
                                   view.Close()
                                   menu.Close()
                               End Sub)

        Assert.Equal({"At a ground speed of 120 kt, how far does an aircraft fly in 1 h 30 min?", dir & "\TImg\PQ_Trial\", ",chart.jpg"}, args)
    End Sub

End Class
