Imports Microsoft.Win32

''' <summary>
''' Help (chapters, topics, each form's own help), About and Quit from the main menu.
''' </summary>
<Collection("registry")>
Public Class HelpAboutTests

    ''' <summary>
    ''' Each test starts from an emptied registry and a fresh application, so state left by one test
    ''' cannot reach the next. The "registry" collection makes xUnit run these classes one after
    ''' another rather than in parallel.
    ''' </summary>
    Public Sub New()
        TestDevice.ClearRegistry()
        TestDevice.UseFreshApp()
    End Sub

    ''' <summary>
    ''' Reads the form's private panel "objPanel" and returns the text of each link label in control
    ''' order. The chapter and topic lists are compared through this.
    ''' </summary>
    Private Shared Function Links(ByVal form As Form) As String()
        Return TestDevice.FieldOf(Of Panel)(form, "objPanel").Controls.OfType(Of CLinkLabel).Select(Function(l) l.CText).ToArray()
    End Function

    ''' <summary>
    ''' The first CustomBox on the panel holds the page heading, whether the page is a chapter list,
    ''' a chapter's topics or a topic.
    ''' </summary>
    Private Shared Function Heading(ByVal form As Form) As String
        Return TestDevice.FieldOf(Of Panel)(form, "objPanel").Controls.OfType(Of CustomBox).First().Text
    End Function

    <Fact>
    Public Sub Help_ChaptersLeadToTopicsAndTopicsPageWithBackAndNext()
        Dim index As New HelpChapter("All", True)
        index.Show()
        Assert.Equal({"1 - Getting started", "2 - Taking a test", "3 - Scores and reviews", "4 - Tests", "www.vendor.example"}, Links(index))
        ' Index 3 is the fourth link, "4 - Tests". Clicking it replaces the chapter list with that
        ' chapter's topic links on the same form.
        Dim tests As CLinkLabel = TestDevice.FieldOf(Of Panel)(index, "objPanel").Controls.OfType(Of CLinkLabel)()(3)
        TestDevice.CallPrivate(index, "LabelTopic_Clicked", tests, EventArgs.Empty)
        Assert.Equal("4 - Tests", Heading(index))
        Assert.True(TestForms.Uncovered(index, TestDevice.FieldOf(Of Panel)(index, "objPanel").Controls(0), 20, 5))
        Assert.Equal({"1. Installed tests", "2. Custom tests"}, Links(index))
        index.Close()

        ' The result shows that TopicView(1, 4, "All") opens topic 1 of chapter 4. On the first
        ' topic Previous is disabled, and once Next reaches the second and last topic, Next is
        ' disabled.
        Dim topic As New TopicView(1, 4, "All")
        topic.Show()
        Assert.Equal("1. Installed tests", Heading(topic))
        Assert.False(topic.TBHPreviousTopic.Enabled)
        Assert.True(TestForms.Uncovered(topic, TestDevice.FieldOf(Of Panel)(topic, "objPanel").Controls(0), 20, 5))
        ' Toolbar clicks are simulated by calling the private handler with event args that name
        ' the pressed button.
        TestDevice.CallPrivate(topic, "TBHelp_ButtonClick", topic.TBHelp, New ToolBarButtonClickEventArgs(topic.TBHNextTopic))
        Assert.Equal("2. Custom tests", Heading(topic))
        Assert.False(topic.TBHNextTopic.Enabled)
        TestDevice.CallPrivate(topic, "TBHelp_ButtonClick", topic.TBHelp, New ToolBarButtonClickEventArgs(topic.TBHPreviousTopic))
        Assert.Equal("1. Installed tests", Heading(topic))
        topic.Close()

        ' A chapter without topics closes its topic view.
        Dim none As New TopicView(1, 9, "All")
        ' ShowTopic(Nothing) runs inside TestForms.Opened on a view whose chapter 9 has no topics.
        ' The form must end up hidden, and it is disposed because it never stayed open.
        TestForms.Opened(Of TopicView)(Sub() none.ShowTopic(Nothing))
        Assert.False(none.Visible)
        none.Dispose()
    End Sub

    <Fact>
    Public Sub Help_EachFormsHelpButtonOpensItsOwnChapter()
        Dim screen As New Tests
        Dim settings As New TSettings
        Dim reviews As New Stats
        ' Anonymous records pair each form with its toolbar, its help button and the chapter
        ' heading that button must open. Stats is checked after the loop because its help comes
        ' from a picture click rather than a toolbar.
        For Each help In {New With {.Form = CType(screen, Form), .Bar = screen.ToolBar1, .Button = screen.ToolBarBtnHelp, .Chapter = "4 - Tests"},
                          New With {.Form = CType(settings, Form), .Bar = settings.ToolBar1, .Button = settings.ToolBarBtnHelp, .Chapter = "1 - Getting started"}}
            help.Form.Show()
            ' Probes 8 pixels in from the toolbar's left edge, at half its height.
            Assert.True(TestForms.Uncovered(help.Form, help.Bar, 8, help.Bar.Height \ 2))
            Dim args As New ToolBarButtonClickEventArgs(help.Button)
            Dim chapter As HelpChapter = TestForms.Opened(Of HelpChapter)(Sub() TestDevice.CallPrivate(help.Form, "ToolBar1_ButtonClick", help.Bar, args))
            Assert.Equal(help.Chapter, Heading(chapter))
            help.Form.Close()
        Next
        reviews.Show()
        Dim ownHelp As HelpChapter = TestForms.Opened(Of HelpChapter)(Sub() TestDevice.CallPrivate(reviews, "PictureBox1_Click", Nothing, EventArgs.Empty))
        ' The reviews screen's help opens chapter 3 with exactly one topic link.
        Assert.Equal({"3 - Scores and reviews", "1. Reviews"}, {Heading(ownHelp), Links(ownHelp).Single()})
        reviews.Close()
    End Sub

    <Fact>
    Public Sub About_ShowsItsHeaderAndWholeLink()
        Dim about As New About
        about.Show()
        Dim panel As Panel = TestDevice.FieldOf(Of Panel)(about, "objPanel")
        Dim header As CustomBox = panel.Controls.OfType(Of CustomBox).First()
        Assert.Equal("PilotQuest 1.0", header.Text)
        Assert.True(TestForms.Uncovered(about, header, 20, header.Height \ 2))
        Dim link As CLinkLabel = panel.Controls.OfType(Of CLinkLabel).Single()
        Assert.Equal("www.zalraro.example", link.CText)
        ' The link's first child control must be exactly as wide as the link itself.
        Assert.Equal(link.Width, link.Controls(0).Width)
        ' Only a pressed pointer grays the link.
        TestDevice.CallPrivate(link, "CLinkLabel_MouseMove", link, New MouseEventArgs(MouseButtons.None, 0, 5, 5, 0))
        Assert.NotEqual(Color.LightGray, link.BackColor)
        about.Close()
    End Sub

    <Fact>
    Public Sub Quit_ClosesTheMenuAndDropsTheApplicationState()
        ' Creates the same registry keys as PackageTests' constructor, including the trial test's
        ' entry with Tr = 1, before the menu is built.
        Registry.CurrentUser.CreateSubKey("Security\Software\Microsoft").Close()
        Dim trial As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\ZALRARO CORP\PQ\Tests\PQ_Trial")
        trial.SetValue("Tr", 1)
        trial.Close()
        Dim menu As BaseUIObject = Nothing
        ' The menu lives on its own thread. The prompt raised by Show is answered No, then the
        ' private Button3_Click handler quits.
        TestDevice.OnOwnThread(Sub()
                                   menu = New BaseUIObject
                                   TestDevice.Answering(DialogResult.No, Sub() menu.Show())
                                   TestDevice.CallPrivate(menu, "Button3_Click", Nothing, EventArgs.Empty)
                               End Sub)
        ' Quitting must dispose the menu and also clear the shared application object.
        Assert.True(menu.IsDisposed)
        Assert.Null(PilotQuest.Common._objApp)
    End Sub

End Class
