' Builds the About form at run time. After loading the user's font face and size, DisplayView
' stacks the header, notice, contact and link controls into one panel, and a ViewProcessor
' computes each control's size and the next flow position. The panel's final height comes from
' that processor. If the content outruns the client area, a vertical scroll bar is added whose
' handler slides the panel up. Clicking the link label starts a process through the Windows CE
' CreateProcess import, with the link text as the command line.
Option Strict Off
Option Explicit On 

Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports System.Data.SqlTypes
Imports System.Data.SqlServerCe
Public Class About
	''' <summary>
	''' The panel and scroll bar persist across DisplayView calls, so a repeated call clears and
	''' reuses them instead of recreating them.
	''' </summary>
	Dim objPanel As Panel
    Dim objScrollBar As VScrollBar
    ''' <summary>
    ''' These defaults feed every control font in DisplayView; About_Load overwrites both and they
    ''' stay Arial and 9 only when that read throws.
    ''' </summary>
    Dim FaceFont As String = "Arial"
    Dim SizeFont As Integer = 9

    ''' <summary>
    ''' Sequential layout lets the native CreateProcess fill these four integers in order; being a
    ''' class, it is passed as a reference, so the caller's instance receives the process and thread
    ''' handles and identifiers.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> Public Class ProcessInfo
        Public Process As Integer
        Public Thread As Integer
        Public ProcessID As Integer
        Public ThreadID As Integer
    End Class
    Declare Function CreateProcess Lib "coredll.Dll" (ByVal strImageName As String, _
                                 ByVal strCmdLine As String, _
                                 ByVal pProcessAttributes As IntPtr, _
                                 ByVal pThreadAttributes As IntPtr, _
                                 ByVal bInheritsHandle As Integer, _
                                 ByVal dwCreationFlags As Integer, _
                                 ByVal pEnvironment As IntPtr, _
                                 ByVal pCurrentDir As IntPtr, _
                                 ByVal bArray() As Byte, _
                                 ByVal oProc As ProcessInfo) As Integer

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()
        Me.Text = AppHeaderName + " - About"
		'Add any initialization after the InitializeComponent() call

	End Sub

    ''' <summary>
    ''' Each ComputeControlSize call both returns a size and moves the processor's current location,
    ''' so controls must be sized in the order they appear top to bottom.
    ''' </summary>
    Private Function DisplayView() As Boolean
        Dim objViewProperty As ViewProcessor
        Dim YIndent As Integer = 0
        Dim YR As Integer = 0
        Dim MyClientRect As Rectangle = Me.ClientRectangle

        ' Clearing the old controls and resetting Top to 0 undoes any earlier scrolling before
        ' rebuilding.
        If Not objPanel Is Nothing Then
            objPanel.Controls.Clear()
            objPanel.Top = 0
        End If
        If Not objScrollBar Is Nothing Then Me.Controls.Remove(objScrollBar)

        'Initialize object for view properties, sizes and locations of controls
        objViewProperty = New ViewProcessor("T1", Me.ClientRectangle, YIndent)
        If objPanel Is Nothing Then objPanel = New Panel

        'Add header 
        objViewProperty.ComputeControlSize(20, "Spacer")

        Dim objLabelHeader As New CustomBox
        With objLabelHeader
            .Text = "PilotQuest 1.0"
            .Font = New Font(FaceFont, SizeFont + 2, FontStyle.Bold)
            .ForeColor = Color.DarkBlue
            .Location = objViewProperty.TCurrentControlLocation
            ' The Overview case sizes the box to the remaining panel width, then moves the next
            ' position down by the text height plus 6 and resets X to the answer indent.
            .Size = objViewProperty.ComputeControlSize(objLabelHeader, "Overview")
            .Refresh()

        End With
        objPanel.Controls.Add(objLabelHeader)

        'Add copyright
        Dim objLabelCopyright As New CustomBox
        With objLabelCopyright
            .Text = "" & ControlChars.NewLine & "Copyright " & Chr(169) & " 2005 ZALRARO CORPORATION." & ControlChars.NewLine & "All rights reserved."
            .ForeColor = Color.Black
            .Font = New Font(FaceFont, 7, FontStyle.Regular)
            .Location = objViewProperty.TCurrentControlLocation
            .Size = objViewProperty.ComputeControlSize(objLabelCopyright, "Text")
            .Refresh()
        End With

        ' LineFeed only resets X to the answer indent; Y is unchanged.
        objViewProperty.LineFeed()
        'Add white space
        objViewProperty.ComputeControlSize(35, "Spacer")
        'Add warning notice
        Dim objWarningText As New CustomBox
        With objWarningText
            .Text = "Warning: This computer program is protected by copyright law and international treaties. " + ControlChars.NewLine + "Unauthorized reproduction or distribution of this program, or any portion of it, may result in severe civil and criminal penalities, and will be prosecuted to the maximum extent possible under law."
            .Font = New Font(FaceFont, 8, FontStyle.Regular)
            .ForeColor = Color.Black
            .Location = objViewProperty.TCurrentControlLocation
            .Size = objViewProperty.ComputeControlSize(objWarningText, "Text")
            .Refresh()
        End With
        objPanel.Controls.Add(objWarningText)
        objViewProperty.ComputeControlSize(10, "Spacer")

        objPanel.Controls.Add(objLabelCopyright)

        Dim objLabelEmail As New CustomBox
        With objLabelEmail
            .Text = "Email: support@zalraro.example"
            .Font = New Font(FaceFont, 8, FontStyle.Regular)
            .ForeColor = Color.Black
            .Location = objViewProperty.TCurrentControlLocation
            .Size = objViewProperty.ComputeControlSize(objLabelEmail, "Text")
            .Refresh()
        End With
        objPanel.Controls.Add(objLabelEmail)

        objViewProperty.LineFeed()

        Dim objLabelWebLink As New CLinkLabel

        With objLabelWebLink
            .CText = "www.zalraro.example"
            .CFont = New Font(FaceFont, 8, FontStyle.Underline)
            ' The CLink case ignores its numeric argument and measures the processor's current
            ' text and font, so both must be set before ComputeControlSize below; a one-line text
            ' gets its measured width plus 3.
            objViewProperty.TFont = .CFont
            objViewProperty._Text = .CText
            .CForeColor = Color.Blue
            .Location = New Point(objViewProperty.TCurrentControlLocation.X + 34, objViewProperty.TCurrentControlLocation.Y)
            .CSize = objViewProperty.ComputeControlSize(.CText.Length, "CLink")
            .Refresh()
        End With
        RemoveHandler objLabelWebLink.Click, AddressOf objLabelWebLink_Clicked
        AddHandler objLabelWebLink.Click, AddressOf objLabelWebLink_Clicked
        objPanel.Controls.Add(objLabelWebLink)

        'Size panel
        objPanel.Size = objViewProperty.TPanelSize

        'Add panel control to the form and display
        Me.Controls.Add(objPanel)
        objPanel.Show()

        'Add scroll bar control to the form
        If objViewProperty.ScrollBar = True Then
            If objScrollBar Is Nothing Then objScrollBar = New VScrollBar()
            objScrollBar.Value = 0
            objScrollBar.Height = MyClientRect.Height
            objScrollBar.Top = YR
            objScrollBar.Left = objPanel.Size.Width
            objScrollBar.Minimum = 0
            ' The range covers the overflow plus a 60 pixel margin: a 400 pixel panel in a 268
            ' pixel client gives Maximum 192.
            objScrollBar.Maximum = objPanel.Height + 60 - (Me.ClientSize.Height)
            objScrollBar.SmallChange = 10
            objScrollBar.LargeChange = 50
            ' Removing before adding keeps a single subscription when the reused scroll bar passes
            ' through DisplayView again.
            RemoveHandler objScrollBar.ValueChanged, AddressOf VScrollBar_ValueChanged
            AddHandler objScrollBar.ValueChanged, AddressOf VScrollBar_ValueChanged
            Me.Controls.Add(objScrollBar)
        End If

        Return True        ' Return value

    End Function
    ''' <summary>
    ''' The sender is cast back to CLinkLabel so that its CText becomes the command line of the
    ''' started process; the result and the filled ProcessInfo are not examined.
    ''' </summary>
    Private Sub objLabelWebLink_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim objCLinkLabel As CLinkLabel = DirectCast(sender, CLinkLabel)
        Dim myProcessInfo As New ProcessInfo
        CreateProcess("iexplore.exe", objCLinkLabel.CText, IntPtr.Zero, IntPtr.Zero, _
                             0, 0, IntPtr.Zero, IntPtr.Zero, New Byte(128) {}, myProcessInfo)
    End Sub

    ''' <summary>
    ''' The panel top is the negated scroll value plus 5: value 0 gives Top 5, and value 50 gives
    ''' Top -45.
    ''' </summary>
    Private Sub VScrollBar_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Move the panel along with the scroll bar.
        objPanel.Top = -objScrollBar.Value + 5
    End Sub

    Private Sub About_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A failed font read shows a message but still falls through to DisplayView with the
        ' defaults.
        Try
            'Get face font 
            FaceFont = objDAL.GetFaceFont()
            'Get size font
            SizeFont = objDAL.GetSizeFont()
        Catch ex As Exception
            MessageBox.Show("Test: Error reading fonts!", AppHeaderName)
        End Try
        If DisplayView() = False Then
            MessageBox.Show("About page be displayed!", AppHeaderName)
        End If
    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        ' Disposing closes the form, so showing it again needs a new About instance.
        Me.Dispose()
    End Sub
End Class
