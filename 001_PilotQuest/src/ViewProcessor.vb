Option Strict On
Option Explicit On 

Imports System.Drawing.Imaging.ImageAttributes
Imports System.Drawing.Imaging
Imports Microsoft.VisualBasic
Imports System.Data.SqlTypes
Imports System.Data.SqlServerCe

''' <summary>
''' Layout cursor for one panel. Each Compute call returns a size or position for the control at
''' the current location, then moves the cursor on. Whenever the cursor reaches the panel
''' height, the panel grows to it and ScrollBar becomes True.
''' </summary>
Public Class ViewProcessor

#Region "Properties"
    Private _PanelSize As Size ' Total panel height and width
    Private _ToolbarSize As Size ' Toolbar height and width
    ' This variable will be set to true if the dimensions of objects will be bigger than the screen
    Private _ScrollBar As Boolean
    Private _ScrollBarSize As Size
    Private _CurrentControlLocation As Point ' Keep the current control location in order to depict where the new control will be 
    Private _CurrentControlSize As Size ' Keep the current control size in order to depict where the new control will be 
    Private _Font As Font
    ''' <summary>
    ''' The integer overload of ComputeControlSize reads this for every measured element, so
    ''' callers must set it first.
    ''' </summary>
    Public _Text As String ' current text
    Private _CharsNoPerLineCategory As Integer ' Approximate number of characters per line related to the form width
    Private _CharsNoPerLineQuestion As Integer ' Approximate number of characters per line related to the form width
    Private _CharsNoPerLineAnswer As Integer ' Approximate number of characters per line related to the form width
    Private _RowsNoPerText As Integer
    Private _LineHeight As Integer ' Line spacing
    Private _YIndent As Integer
    Private _XIndent As Integer
    Private _XAnswerIndent As Integer
    ''' <summary>
    ''' Both are written by GetHeightText, then read and cleared by the CLink case.
    ''' </summary>
    Private _NrLines As Integer  ' number of lines for a link label
    Private _TextWidth As Integer

    Public Property TFont() As Font
        Get
            Return _Font
        End Get
        Set(ByVal Value As Font)
            _Font = Value
        End Set
    End Property
    ''' <summary>
    ''' The constructor reads _ToolbarSize before this can be set, so setting it later does not
    ''' change the panel size.
    ''' </summary>
    Public WriteOnly Property TToolbarSize() As Size
        Set(ByVal Value As Size)
            _ToolbarSize = Value
        End Set
    End Property

    ' This property returns the dimension of the objPanel control
    Public ReadOnly Property TPanelSize() As Size
        Get
            Return _PanelSize
        End Get
    End Property

    Public ReadOnly Property ScrollBar() As Boolean
        Get
            Return _ScrollBar
        End Get
    End Property
    ''' <summary>
    ''' Height follows the panel height at the time of reading. Template T1 fixes the width at
    ''' 10.
    ''' </summary>
    Public ReadOnly Property TScrollBarSize() As Size
        Get
            _ScrollBarSize.Height = _PanelSize.Height
            Return _ScrollBarSize
        End Get
    End Property

    Public ReadOnly Property TCurrentControlLocation() As Point
        Get
            Return _CurrentControlLocation
        End Get
    End Property

#End Region
    ' The constructor for the ViewProcessor object
    Public Sub New(ByVal Template As String, ByVal ClientRect As Rectangle, ByVal YIndent As Integer)
        ' Only "T1" is set up. Any other name leaves every size at zero, so the first layout
        ' call already enlarges the panel and turns ScrollBar on.
        Select Case Template
            Case "T1"									 ' Template 1 will be designed only as an example
                _Font = New Font(objDAL.GetFaceFont(), objDAL.GetSizeFont(), FontStyle.Regular) ' System font used for all controls
                _CharsNoPerLineCategory = 40
                _CharsNoPerLineQuestion = 39
                _CharsNoPerLineAnswer = 35
                _LineHeight = 18
                _ScrollBarSize.Width = 10
                ' Example: a client width of 240 gives a panel width of 230, leaving 10 pixels
                ' for the scroll bar.
                _PanelSize.Width = ClientRect.Width - _ScrollBarSize.Width
                _PanelSize.Height = ClientRect.Height - _ToolbarSize.Height ' Preset initialized with _ToolbarSize the size of the toolbar
                _XIndent = 2
                ' The caller's indent gets 5 extra pixels, so with YIndent 0 the first control
                ' sits at Y 5.
                _YIndent = YIndent + 5
                _XAnswerIndent = 10
                _CurrentControlLocation.X = _XIndent
                _CurrentControlLocation.Y = _YIndent
                _ScrollBar = False           ' Initialize scrollbar variable
        End Select
    End Sub

    ' ComputeControlSize calculates the size of a new control given a String or the
    ' number of characters to be displayed. Once the size is computed based on font and clientRectangle,
    ' the Location is set automaticaly by the class. If the location is greater than the width
    ' of the panel, the height of the panel is increased. Save the current size.
    Public Function ComputeControlSize(ByVal CharsNumber As Integer, ByVal ViewElement As String) As Size
        ' Only Spacer and AnswerSpacer use CharsNumber, as a number of pixels to move down.
        ' The measured cases read _Text and _Font instead. An unknown ViewElement returns an
        ' empty size and moves nothing.
        Dim objSize As Size
        ' A 1x1 bitmap supplies a Graphics for MeasureString without a visible control. Both
        ' are disposed before returning.
        Dim bm As Bitmap = New Bitmap(1, 1) ' The dummy bitmap used to compute control size
        Dim objGraphics As Graphics = System.Drawing.Graphics.FromImage(bm) ' The graphics object used to measure the text
        Select Case ViewElement
            Case "Category"
                objSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                objSize.Height = GetHeightText(objGraphics, _Text, _Font, objSize.Width)
                _CurrentControlLocation.X = _XIndent ' Category header starts fresh on a new line
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + objSize.Height
            Case "Overview"
                objSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                objSize.Height = GetHeightText(objGraphics, _Text, _Font, objSize.Width)
                _CurrentControlLocation.X = _XAnswerIndent ' Category header starts fresh on a new line
                ' Overview leaves 6 extra pixels below itself.
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + objSize.Height + 6
            Case "Spacer"
                _CurrentControlLocation.X = _XAnswerIndent ' Category header starts fresh on a new line
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + CharsNumber
            Case "AnswerCheckBox":   ' The default size for a checkbox
                objSize.Width = 16
                objSize.Height = 16
                ' The cursor moves right of the 16 pixel box without moving down, so the next
                ' control shares its row. APicture detects this X of _XAnswerIndent + 16.
                _CurrentControlLocation.X = _XAnswerIndent + objSize.Width
                _CurrentControlLocation.Y = _CurrentControlLocation.Y
            Case "Text"
                objSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                objSize.Height = GetHeightText(objGraphics, _Text, _Font, objSize.Width)
                _CurrentControlLocation.X = _XAnswerIndent
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + objSize.Height
            Case "AnswerSpacer"
                _CurrentControlLocation.X = _XAnswerIndent
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + CharsNumber
            Case "AdditionalImage"
                objSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                objSize.Height = GetHeightText(objGraphics, _Text, _Font, objSize.Width)
                _CurrentControlLocation.X = _XAnswerIndent
                ' The row is never shorter than a checkbox: text under 16 pixels high still
                ' advances the cursor by 16.
                If objSize.Height > 16 Then ' default size of a checkbox
                    _CurrentControlLocation.Y = _CurrentControlLocation.Y + _
                                                objSize.Height
                Else
                    _CurrentControlLocation.Y = _CurrentControlLocation.Y + 16
                End If
            Case "CLink"
                objSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                objSize.Height = GetHeightText(objGraphics, _Text, _Font, objSize.Width)
                ' For one-line text the width shrinks to _TextWidth. For example, a measure of
                ' 97.4 gives CInt(100.4) = 100. Both values are cleared so a later CLink
                ' starts fresh.
                If _NrLines = 1 Then
                    objSize.Width = _TextWidth
                    _TextWidth = 0
                    _NrLines = 0
                End If
                _CurrentControlLocation.X = _XAnswerIndent
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + objSize.Height
        End Select

        ' Because the test is >=, a cursor exactly at the bottom also turns the scroll bar on.
        ' The panel only grows, and it ends at the last cursor Y with no margin below.
        If (_CurrentControlLocation.Y >= _PanelSize.Height) Then
            _PanelSize.Height = _CurrentControlLocation.Y  ' Enlarge the panel to show the control
            _ScrollBar = True
        End If
        objGraphics.Dispose()
        bm.Dispose()

        Return objSize

    End Function

    ' ComputeControlSize calculates the size of a new control given a customBox. 
    ' Once the size is computed based on font and clientRectangle,
    ' the Location is set automaticaly by the class. If the location is greater than the width
    ' of the panel, the height of the panel is increased. Save the current size.
    Public Function ComputeControlSize(ByVal objCustomBox As CustomBox, ByVal ViewElement As String) As Size
        Dim objSize As Size
        Select Case ViewElement
            Case "Category"
                objSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                objCustomBox.TextWidth = objSize.Width
                objSize.Height = objCustomBox.TextHeight
                _CurrentControlLocation.X = _XIndent ' Category header starts fresh on a new line
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + objSize.Height
            Case "Overview"
                objSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                objCustomBox.TextWidth = objSize.Width
                objSize.Height = objCustomBox.TextHeight
                _CurrentControlLocation.X = _XAnswerIndent ' Category header starts fresh on a new line
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + objSize.Height + 6
            Case "Text"
                objSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                objCustomBox.TextWidth = objSize.Width
                objSize.Height = objCustomBox.TextHeight
                _CurrentControlLocation.X = _XAnswerIndent
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + objSize.Height
            Case "AdditionalImage"
                objSize.Width = _PanelSize.Width - _CurrentControlLocation.X
                objCustomBox.TextWidth = objSize.Width
                objSize.Height = objCustomBox.TextHeight
                _CurrentControlLocation.X = _XAnswerIndent
                If objSize.Height > 16 Then ' default size of a checkbox
                    _CurrentControlLocation.Y = _CurrentControlLocation.Y + _
                                                objSize.Height
                Else
                    _CurrentControlLocation.Y = _CurrentControlLocation.Y + 16
                End If
        End Select

        If (_CurrentControlLocation.Y >= _PanelSize.Height) Then
            _PanelSize.Height = _CurrentControlLocation.Y  ' Enlarge the panel to show the control
            _ScrollBar = True
        End If

        Return objSize

    End Function

    ' Compute in real time controls location
    Public Function ComputeImageLocation(ByVal ImageSize As Size, ByVal ControlType As String) As Point
        Dim ImageLocation As Point
        Select Case ControlType
            Case "OverviewPicture"
                If _PanelSize.Width > ImageSize.Width Then
                    'Means that we can display the Overview picture in the middle 
                    ImageLocation.X = CInt((_PanelSize.Width - ImageSize.Width) / 2)
                Else
                    ImageLocation.X = 0
                End If
                ImageLocation.Y = _CurrentControlLocation.Y
                _CurrentControlLocation.X = _XAnswerIndent ' Category image starts fresh on a new line
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + ImageSize.Height
            Case "AdditionalImage"
                ImageLocation.X = 20
                ImageLocation.Y = _CurrentControlLocation.Y
                _CurrentControlLocation.X = ImageLocation.X + ImageSize.Width + 5
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + 2 ' update the y coordonate
            Case "AnswerAdditionalImage"
                ImageLocation.X = 30
                ImageLocation.Y = _CurrentControlLocation.Y
                _CurrentControlLocation.X = ImageLocation.X + ImageSize.Width + 5
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + 2 ' update the y coordonate
            Case "APicture"
                ' X equal to _XAnswerIndent means nothing sits on this row yet. X equal to
                ' _XAnswerIndent + 16 means an AnswerCheckBox was placed. For any other X the
                ' image goes to X 0.
                If _CurrentControlLocation.X = _XAnswerIndent Then ' means that we did not click on radio button or check box
                    'Determine the middle of the available space
                    If _PanelSize.Width > ImageSize.Width Then
                        'Means that we can display the Overview picture in the middle 
                        ImageLocation.X = CInt((_PanelSize.Width - ImageSize.Width) / 2)
                    Else
                        ImageLocation.X = _XAnswerIndent
                    End If
                    ImageLocation.Y = _CurrentControlLocation.Y
                Else
                    If _CurrentControlLocation.X = _XAnswerIndent + 16 Then ' means that we clicked on a radio button or check box
                        'Determine the middle of the available space
                        If _PanelSize.Width - (_XAnswerIndent + 16) > ImageSize.Width Then
                            'Means that we can display the Overview picture in the middle 
                            ImageLocation.X = CInt(_XAnswerIndent + 16 + ((_PanelSize.Width - (_XAnswerIndent + 16) - ImageSize.Width) / 2))
                        Else
                            ImageLocation.X = _XAnswerIndent + 16
                        End If
                    End If
                    ImageLocation.Y = _CurrentControlLocation.Y
                End If
                _CurrentControlLocation.X = _XAnswerIndent ' Category image starts fresh on a new line
                _CurrentControlLocation.Y = _CurrentControlLocation.Y + ImageSize.Height
        End Select

        If (_CurrentControlLocation.Y >= _PanelSize.Height) Then
            _PanelSize.Height = _CurrentControlLocation.Y  ' Enlarge the panel to show the control
            _ScrollBar = True
        End If
        Return ImageLocation
    End Function

    ''' <summary>
    ''' Only X returns to the answer indent. Y does not move, so vertical space comes from
    ''' Spacer calls.
    ''' </summary>
    Public Sub LineFeed()
        'The current control location should be enlarged bt the necessary text that can't be displayed
        _CurrentControlLocation.X = _XAnswerIndent
    End Sub

    ' Determine the height of writing text depending on the font used
    Public Function GetHeightText(ByVal g As Graphics, ByVal text As String, ByVal f As Font, ByVal desWidth As Integer) As Integer
        Dim ResultSize As SizeF
        Dim h As Integer
        Dim tempSize As SizeF
        Dim strTABBuffer As String
        Dim k As Integer
        Dim j As Integer
        Dim i As Integer
        Dim TextWidth As Integer
        Dim s As String
        Dim ss As String
        Dim NrLines As Integer
        Dim strText As String

        strTABBuffer = "       "

        ' Replace \t with x spaces
        text = text.Replace(vbTab, strTABBuffer)


        j = 1
        s = text
        ss = ""
        NrLines = 0
        i = 0
        k = 0
        TextWidth = 0
        ' Measure text parameters
        tempSize = g.MeasureString(text, f)

        ' Get the Text Width
        _TextWidth = CInt(tempSize.Width + 3)

        ' Only text wider than desWidth is wrapped. A break is made after the last space of
        ' the prefix that got too wide, or right after that prefix when it has no space.
        ' Narrower text breaks only at line feeds.
        If tempSize.Width > desWidth Then    ' text wider than the desired width is wrapped
            Do While s.Length > 0
                If j > s.Length Then
                    NrLines = NrLines + 1
                    Exit Do
                Else
                    ss = s.Substring(0, j)
                    ' Look for a new line
                    k = ss.LastIndexOf(ControlChars.Lf)
                    ' A line feed anywhere, index 0 too (an empty line), ends a line. Example:
                    ' "ab" & Lf & "cd" counts 2 lines. A trailing line feed adds no line.
                    If k >= 0 Then
                        NrLines = NrLines + 1
                        s = s.Substring(k + 1, s.Length - (k + 1))
                        j = 0
                    Else
                        TextWidth = CInt(g.MeasureString(ss, f).Width)
                        If TextWidth > desWidth Then
                            ' We check for a space since a length of 'desWidth' will not fit
                            ' User should not press enter before a word that extends the text width
                            i = ss.LastIndexOf(" ")
                            If i > 0 Then
                                NrLines = NrLines + 1
                                s = s.Substring(i + 1, s.Length - (i + 1))
                                j = 0
                            Else
                                NrLines = NrLines + 1
                                s = s.Substring(j, s.Length - j)
                                j = 0

                            End If
                        End If
                    End If
                End If
                j = j + 1

            Loop
        Else
            ' Just get the char that present carriage return
            Do While s.Length > 0
                If j > s.Length Then
                    NrLines = NrLines + 1
                    Exit Do
                Else
                    ss = s.Substring(0, j)
                    ' Look for a new line
                    k = ss.LastIndexOf(ControlChars.Lf)
                    If k >= 0 Then
                        NrLines = NrLines + 1
                        s = s.Substring(k + 1, s.Length - (k + 1))
                        j = 0
                    End If
                End If
                j = j + 1

            Loop
        End If

        ' Every line is given the height of a single "X", whatever its content.
        strText = "X"
        ResultSize = g.MeasureString(strText, f)

        _NrLines = NrLines

        h = CInt(ResultSize.Height * NrLines)

        Return h
    End Function
End Class
