' Draws image-backed buttons and word-wrapped text boxes, and shows or hides the SIP through
' coredll.dll. CustomButton paints a state bitmap with centred text, and its mouse and enabled
' handlers swap between the active, pushed and disabled images held by a ButtonGraphics set. The
' bitmaps come from the assembly's embedded resources through GetBmp and are cached in shared
' fields on first request, so buttons built from the same size set share the same Image objects.
' CustomBox splits its text into lines with WordWrapString and paints only the lines of the last
' wrap. Its text and font must therefore be set before the wrap width, whose setter wraps at once.
Imports Microsoft.VisualBasic.ControlChars
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Resources

''' <summary>
''' Paints its own face: the current ImageBack at its natural size from the top-left corner, then
''' Text centred over it in penColor. The face image and the pen colour are the only state the mouse
''' and enabled handlers change.
''' </summary>
Public Class CustomButton
    Inherits Control
#Region "Declarations"
#End Region
#Region "New"
    ''' <summary>
    ''' Field initializers run after MyBase.New, so ImageBack is still Nothing at the test below.
    ''' Every button made through this constructor therefore starts with the shared ImageLbl bitmap,
    ''' which the overloads taking an image then replace.
    ''' </summary>
    Public Sub New(ByVal txt As String)
        MyBase.New()
        ' Goes through the overridden Text setter, so the string lands in textx and a repaint is
        ' queued.
        Me.Text = txt
        If ImageBack Is Nothing Then
            ImageBack = ImageLbl()
        End If
    End Sub
    ''' <summary>
    ''' Only the ButtonGraphics constructors fill bkActiveButton, bkPushedButton and
    ''' bkDisabledButton, which the mouse and enabled handlers copy into ImageBack; a button
    ''' built without them keeps its one image.
    ''' </summary>
    Public Sub New(ByVal txt As String, ByVal imagBck As Image)
        Me.New(txt)
        Me.ImageBack = imagBck
        BaseImageBack = imagBck
    End Sub
    Public Sub New(ByVal txt As String, ByVal imagBck As Image, ByVal fontColor As Color)
        Me.New(txt, imagBck)
        Me.penColor = fontColor
    End Sub
    ''' <summary>
    ''' Does not chain to New(txt), so this path does not load the ImageLbl bitmap. The three state
    ''' images are copied by reference from bg, so every button built from the same shared set draws
    ''' the same Image objects.
    ''' </summary>
    Public Sub New(ByVal txt As String, ByVal bg As ButtonGraphics, ByVal fontColor As Color)
        MyBase.New()
        Me.Text = txt
        Me.penColor = Color.DarkBlue
        ' ImageBack starts as the very object in bkActiveButton; EnabledChanged compares by
        ' identity to tell which look is showing.
        Me.ImageBack = bg.Active_G
        Me.bkActiveButton = bg.Active_G
        Me.bkPushedButton = bg.Pushed_G
        Me.bkDisabledButton = bg.Disabled_G
    End Sub
    Public Sub New(ByVal txt As String, ByVal bg As ButtonGraphics, ByVal fontColor As Color, ByVal f As Font)
        Me.New(txt, bg, fontColor)
        Me.fontx = f
    End Sub
#End Region
#Region "Destructor"
#End Region

#Region "Members"
    ''' <summary>
    ''' Default face font; only the four-argument ButtonGraphics constructor replaces it.
    ''' </summary>
    Dim fontx As Font = New Font("Tahoma", 9, FontStyle.Regular)
    ''' <summary>
    ''' OnLabelPaint hands ImageBack to DrawImage, which needs it non-Nothing, so the image or the
    ''' set's Active_G given to a constructor must not be Nothing.
    ''' </summary>
    Dim ImageBack As Image = Nothing, BaseImageBack As Image = Nothing
    Dim penColor As Color = Color.Black
    ''' <summary>
    ''' Rebuilt from penColor on every paint; setColors clears it.
    ''' </summary>
    Dim mainBrush As Brush      ' main brush for drawing
    '// the constants for the corners.
    Const cornerRadius As Integer = 5
    Const cornerDiam As Integer = cornerRadius * 2
    Dim textx As String
    ''' <summary>
    ''' Set from outside the class; when True, MouseUp leaves the face as it is and skips its
    ''' Refresh.
    ''' </summary>
    Public bFormClosed As Boolean = False
    ''' <summary>
    ''' A state field left Nothing makes the matching handler keep the current ImageBack, through
    ''' the two-argument If.
    ''' </summary>
    Public bkActiveButton As Image = Nothing
    Public bkPushedButton As Image = Nothing
    Public bkDisabledButton As Image = Nothing
    Public BG As ButtonGraphics = Nothing

#End Region
#Region "Properties"
#End Region
#Region "Methods"
    ''' <summary>
    ''' Changes only the text colour, with no repaint requested. The next paint builds a fresh brush
    ''' from penColor, so the new colour shows at the next repaint.
    ''' </summary>
    Public Sub setColors(ByVal c1 As Color)
        Me.penColor = c1
        Me.mainBrush = Nothing
    End Sub
    ''' <summary>
    ''' Centring example: a 90-pixel face with text measured at 40 pixels puts the text at x = (90 -
    ''' 40) / 2 = 25. The width is measured from textx, the same string Text returns.
    ''' </summary>
    Public Sub OnLabelPaint(ByVal sender As Object, ByVal args As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim g As Graphics = args.Graphics
        g.DrawImage(Me.ImageBack, 0, 0)
        Dim size As SizeF = args.Graphics.MeasureString(Me.textx, Me.fontx)
        mainBrush = New SolidBrush(Me.penColor)
        args.Graphics.DrawString(Me.Text, Me.fontx, mainBrush, _
        (Me.Size.Width - size.Width) / 2.0F, _
        (Me.Size.Height - size.Height) / 2.0F)
    End Sub
    ''' <summary>
    ''' Runs on MouseDown, so the tap sound plays on press. The stream name must
    ''' match the manifest resource name of the embedded wave file.
    ''' </summary>
    Public Sub CustomButton_MouseDownSound(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ' A new Sound is built from the resource stream on every press. GetManifestResourceStream
        ' returns Nothing when no resource has that name, and Sound then receives Nothing.
        Dim s As New Sound(Assembly.GetExecutingAssembly().GetManifestResourceStream("PilotQuest.O1Tap.wav"))
        s.Play()
    End Sub
    ''' <summary>
    ''' Shows the pushed look: the pushed image when the button has one, otherwise the current
    ''' image, plus a fixed blue text colour.
    ''' </summary>
    Public Sub CustomButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        Me.ImageBack = If(Me.bkPushedButton, Me.ImageBack)
        Me.penColor = Color.FromArgb(11, 136, 168)

        ' Refresh repaints at once instead of queueing, so the pushed look is visible while the
        ' button is held.
        Me.Refresh()
    End Sub


    ''' <summary>
    ''' Restores the active look only while enabled; a disabled button keeps the image
    ''' EnabledChanged gave it, but is still repainted.
    ''' </summary>
    Public Sub CustomButton_onMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        If Me.bFormClosed Then
            Return
        End If
        If Me.Enabled Then
            Me.ImageBack = If(Me.bkActiveButton, Me.ImageBack)
            Me.penColor = Color.DarkBlue
        End If

        Me.Refresh()
    End Sub
    Public Sub CustomButton_EnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.EnabledChanged
        ' The branch is chosen by which image is showing, not by the new Enabled value: an active
        ' or pushed face switches to the disabled look, and any other face switches to the active
        ' look. A button made without a ButtonGraphics set has all three state fields Nothing, so
        ' the test is False, the image stays and only the text turns DarkBlue.
        If (Me.ImageBack Is Me.bkActiveButton Or Me.ImageBack Is Me.bkPushedButton) = True Then
            Me.ImageBack = If(Me.bkDisabledButton, Me.ImageBack)
            Me.penColor = color.fromargb(182,182,182)
        Else
            Me.ImageBack = If(Me.bkActiveButton, Me.ImageBack)
            Me.penColor = Color.DarkBlue
        End If
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Only queues a repaint through Invalidate; the new text appears at the next paint.
    ''' </summary>
    Public Sub SetText(ByVal txt As String)
        Me.textx = txt
        Me.Invalidate()
    End Sub
    '//Using the .GetObject method, you'll retrieve an object, 
    '//giving it the name of the resource (this is a string). You also need to specify 
    '//the type of the object returned (in the above case, a bitmap). The way I loaded images 
    '//from the embedded resources descends from the ResourceManager class and its GetObject() method.

#End Region
#Region "Image Variables"
    ''' <summary>
    ''' Cached bitmaps, each loaded by the first call of its getter below and then shared by every
    ''' caller.
    ''' </summary>
    Public Shared _image As Image
    Public Shared _imageBck As Image
    Public Shared _imageGreen As Image
    Public Shared _imageRed As Image
    Public Shared _imageBlue As Image
#End Region
#Region "Image Properties"
    '/// Image normal
    Public Shared Function ImageLbl() As Image
        ' A name missing from the resource set comes back from GetBmp as Nothing, so the field
        ' stays Nothing and the load is retried on the next call.
        If _image Is Nothing Then
            _image = CustomButton.GetBmp("resource")
        End If
        Return _image
    End Function
    Public Shared Function ImageBck() As Image
        If _imageBck Is Nothing Then
            _imageBck = CustomButton.GetBmp("resource1")
        End If
        Return _imageBck
    End Function
    Public Shared Function ColorBack() As Color
        Return color.fromargb(96, 96, 133)
    End Function
    Public Shared Function ImageGreen() As Image
        If _imageGreen Is Nothing Then
            _imageGreen = CustomButton.GetBmp("resource2")
        End If
        Return _imageGreen
    End Function
    Public Shared Function ImageRed() As Image
        If _imageRed Is Nothing Then
            _imageRed = CustomButton.GetBmp("resource3")
        End If
        Return _imageRed
    End Function
    Public Shared Function ImageBlue() As Image
        If _imageBlue Is Nothing Then
            _imageBlue = CustomButton.GetBmp("resource4")
        End If
        Return _imageBlue
    End Function


#End Region
#Region " Image Properties width 33"
    ''' <summary>
    ''' One shared set per button size, created empty and filled by its getter on first use.
    ''' </summary>
    Shared _bg33x19 As New ButtonGraphics
    Shared _bg56x19 As New ButtonGraphics
    Shared _bg85x19 As New ButtonGraphics
    Shared _bg90x19 As New ButtonGraphics
    Shared _bg100x19 As New ButtonGraphics
    Shared _bg120x19 As New ButtonGraphics

    'new dimensions
    Shared _bg69x19 As New ButtonGraphics
    Shared _bg110x19 As New ButtonGraphics

    '// 33x19
    Public Shared Function bg33x19() As ButtonGraphics
        ' Each state is checked and loaded separately, so a state whose load returned Nothing is
        ' tried again on the next call while loaded states are kept. This set reads the same names
        ' as ImageLbl, ImageBck and ImageGreen, but through its own GetBmp calls.
        If _bg33x19.Active_G Is Nothing Then
            _bg33x19.Active_G = CustomButton.GetBmp("resource")
        End If
        If _bg33x19.Pushed_G Is Nothing Then
            _bg33x19.Pushed_G = CustomButton.GetBmp("resource1")
        End If
        If _bg33x19.Disabled_G Is Nothing Then
            _bg33x19.Disabled_G = CustomButton.GetBmp("resource2")
        End If
        Return _bg33x19
    End Function
    '// 56X19
    Public Shared Function bg56x19() As ButtonGraphics
        ' resource3 and resource4 are also the names ImageRed and ImageBlue load.
        If _bg56x19.Active_G Is Nothing Then
            _bg56x19.Active_G = CustomButton.GetBmp("resource3")
        End If
        If _bg56x19.Pushed_G Is Nothing Then
            _bg56x19.Pushed_G = CustomButton.GetBmp("resource4")
        End If
        If _bg56x19.Disabled_G Is Nothing Then
            _bg56x19.Disabled_G = CustomButton.GetBmp("resource5")
        End If
        Return _bg56x19
    End Function

    '// 85X19
    Public Shared Function bg85x19() As ButtonGraphics
        If _bg85x19.Active_G Is Nothing Then
            _bg85x19.Active_G = CustomButton.GetBmp("resource6")
        End If
        If _bg85x19.Pushed_G Is Nothing Then
            _bg85x19.Pushed_G = CustomButton.GetBmp("resource7")
        End If
        If _bg85x19.Disabled_G Is Nothing Then
            _bg85x19.Disabled_G = CustomButton.GetBmp("resource8")
        End If
        Return _bg85x19
    End Function

    '// 90X19
    Public Shared Function bg90x19() As ButtonGraphics
        If _bg90x19.Active_G Is Nothing Then
            _bg90x19.Active_G = CustomButton.GetBmp("resource9")
        End If
        If _bg90x19.Pushed_G Is Nothing Then
            _bg90x19.Pushed_G = CustomButton.GetBmp("resource10")
        End If
        If _bg90x19.Disabled_G Is Nothing Then
            _bg90x19.Disabled_G = CustomButton.GetBmp("resource11")
        End If
        Return _bg90x19
    End Function

    '// 100X19
    Public Shared Function bg100x19() As ButtonGraphics
        If _bg100x19.Active_G Is Nothing Then
            _bg100x19.Active_G = CustomButton.GetBmp("resource12")
        End If
        If _bg100x19.Pushed_G Is Nothing Then
            _bg100x19.Pushed_G = CustomButton.GetBmp("resource13")
        End If
        If _bg100x19.Disabled_G Is Nothing Then
            _bg100x19.Disabled_G = CustomButton.GetBmp("resource14")
        End If
        Return _bg100x19
    End Function

    '// 120X19
    Public Shared Function bg120x19() As ButtonGraphics
        If _bg120x19.Active_G Is Nothing Then
            _bg120x19.Active_G = CustomButton.GetBmp("resource15")
        End If
        If _bg120x19.Pushed_G Is Nothing Then
            _bg120x19.Pushed_G = CustomButton.GetBmp("resource16")
        End If
        If _bg120x19.Disabled_G Is Nothing Then
            _bg120x19.Disabled_G = CustomButton.GetBmp("resource17")
        End If
        Return _bg120x19
    End Function

    '  new dimensions width 69

    '// 69X19
    Public Shared Function bg69x19() As ButtonGraphics
        ' The sets continue one naming run: 33x19 takes resource to resource2 and each later set
        ' takes the next three names, ending at resource23 for 110x19.
        If _bg69x19.Active_G Is Nothing Then
            _bg69x19.Active_G = CustomButton.GetBmp("resource18")
        End If
        If _bg69x19.Pushed_G Is Nothing Then
            _bg69x19.Pushed_G = CustomButton.GetBmp("resource19")
        End If
        If _bg69x19.Disabled_G Is Nothing Then
            _bg69x19.Disabled_G = CustomButton.GetBmp("resource20")
        End If
        Return _bg69x19
    End Function
    '// 110X19
    Public Shared Function bg110x19() As ButtonGraphics
        If _bg110x19.Active_G Is Nothing Then
            _bg110x19.Active_G = CustomButton.GetBmp("resource21")
        End If
        If _bg110x19.Pushed_G Is Nothing Then
            _bg110x19.Pushed_G = CustomButton.GetBmp("resource22")
        End If
        If _bg110x19.Disabled_G Is Nothing Then
            _bg110x19.Disabled_G = CustomButton.GetBmp("resource23")
        End If
        Return _bg110x19
    End Function
#End Region
#Region "Methods"
    ''' <summary>
    ''' Builds a new ResourceManager on each call over the PilotQuest.BaseUIObject resources of the
    ''' running assembly. GetObject returns Nothing for a name it lacks, and CType passes that
    ''' through as Nothing; an object of another type makes CType throw InvalidCastException.
    ''' </summary>
    Public Shared Function GetBmp(ByVal name As String) As Bitmap
        Dim resource As ResourceManager = New Global.System.Resources.ResourceManager("PilotQuest.BaseUIObject", Global.System.Reflection.Assembly.GetExecutingAssembly())
        Return CType(resource.GetObject(name), Bitmap)
    End Function

#End Region

#Region " Code Associated with the Label Text "

    ' // The text to be displayed.
    Public Overrides Property Text() As String
        Get
            ' Reads textx, so the base Control text is bypassed; the setter routes through SetText
            ' to queue a repaint.
            Return Me.textx
        End Get

        Set(ByVal Value As String)
            SetText(Value)
        End Set
    End Property
#End Region

End Class
#Region "BUTTON GRAPHICS: CLASSES: MISC: CUSTOM BOX"
''' <summary>
''' Keeps its text as an array of wrapped lines and paints them one under another from TextLocation.
''' The lines change only when ParseText, a TextWidth set or the three-argument constructor wraps
''' again.
''' </summary>
Public Class CustomBox
    Inherits Control

#Region "Members"
    ''' <summary>
    ''' Tabs become these seven spaces before wrapping, so a tab measures and breaks like ordinary
    ''' spaces.
    ''' </summary>
    Private myTAB As String = "       "        ' the way a tab is represented
    ''' <summary>
    ''' The default constructor gives the control this 60 by 30 size, while the wrapping constructor
    ''' resizes it to the wrapped height.
    ''' </summary>
    Private _TextSize As New Size(60, 30)        ' the original size of the text as it should be displayed
    Private _TextWidth As Integer        ' the width of the bounding box
    Private _TextHeight As Integer    '     // the height of the bounding box
    Private _Text As String           ' // the text it's self

    Private _TextLocation As New Point(0, 0)    ' // the location of the text in 0,0 coordinates relative to the box
    ''' <summary>
    ''' DrawLine tests only 0 and 1; any other value right-aligns.
    ''' </summary>
    Private _TextAlign As Integer        ' // 0 - left ; 1 - center; 2 - right;

    Private _Font As Font         '// the font of the text

    ''' <summary>
    ''' Set by each wrap to the line count; OnPaint draws exactly that many entries of _TextLines.
    ''' </summary>
    Public _NumberLines As Integer        ' // number of lines of text in label
    ''' <summary>
    ''' WordWrapString sizes it to the text's length, the most lines a text can wrap to.
    ''' </summary>
    Private _TextLines(40) As String    '// big enough vector to hold all the text to be displayed
    ''' <summary>
    ''' Index of the next free slot while wrapping; reset to 0 at the end of every wrap so the next
    ''' wrap starts at the first slot.
    ''' </summary>
    Private counter As Integer  '// of lines of text in the box

#End Region

#Region "Properties"

    Public Property TextSize() As Size
        Get
            Return (_TextSize)
        End Get
        Set(ByVal Value As Size)
            _TextSize = value
            _TextWidth = _TextSize.Width
            _TextHeight = _TextSize.Height
            ' Unlike the TextWidth and TextHeight setters, this one also resizes the control.
            MyBase.Size = _TextSize
        End Set
    End Property

    Public Property TextAlign() As Integer
        Get
            Return (_TextAlign)
        End Get
        Set(ByVal Value As Integer)
            _TextAlign = value

        End Set
    End Property

    Public Property TextLocation() As Point
        Get
            Return (_TextLocation)
        End Get
        Set(ByVal Value As Point)
            _TextLocation = value
        End Set
    End Property

    Public Overrides Property Text() As String
        Get

            Return (_Text)
        End Get
        Set(ByVal Value As String)
            ' Stores only: nothing is re-wrapped or repainted, so a new text reaches the drawn
            ' lines only after ParseText.
            _Text = value

        End Set
    End Property

    Public Overrides Property Font() As Font
        Get
            Return (_Font)
        End Get
        Set(ByVal Value As Font)
            ' Stores only; OnPaint measures line height with it at once, but the lines are not
            ' re-wrapped until ParseText runs.
            _Font = value

        End Set
    End Property

    Public Property TextWidth() As Integer
        Get
            Return (_TextWidth)
        End Get
        Set(ByVal Value As Integer)
            _TextWidth = value
            _TextSize.Width = value
            ' Re-wraps at once with the current _Text and _Font, which also resets TextHeight.
            ' _Text must already be set, since wrapping Nothing fails at the tab replacement.
            ParseText()
        End Set
    End Property

    Public Property TextHeight() As Integer
        Get
            Return (_TextHeight)
        End Get
        Set(ByVal Value As Integer)
            _TextHeight = value
            ' Changes the stored size only; the control's own Size is left as it was.
            _TextSize.Height = value
        End Set
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' No wrap runs here, so _NumberLines stays 0, _TextWidth stays 0 and nothing is drawn until a
    ''' wrap is triggered.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        MyBase.Size = _TextSize
        Me.Font = New Font(FontFamily.GenericSerif, 9, FontStyle.Regular)
        MyBase.ForeColor = Color.Black
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        MyBase.BackColor = Color.Transparent
        _TextLocation = New Point(0, 0)
        Me.Text = "Empty"
        _TextAlign = 0
        MyBase.Refresh()
    End Sub

    Public Sub New(ByVal t As String, ByVal p As Point, ByVal w As Integer)
        MyBase.New()
        _Text = t
        Me.Font = New Font("Arial", 9, FontStyle.Regular)
        MyBase.ForeColor = Color.Black
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        MyBase.BackColor = Color.Transparent
        TextLocation = New Point(0, 0)
        ' Setting the width runs ParseText, so _Text and the font have to be set above first.
        TextWidth = w
        TextAlign = 0
        ' The 1x1 bitmap only supplies a Graphics for measuring. The earlier wrap reset counter to
        ' 0, so this wrap rebuilds the lines from the first slot.
        Dim b As New Bitmap(1, 1)
        Dim g As Graphics = Graphics.FromImage(b)
        WordWrapString(g, Me.Text, _Font, _TextWidth)
        g.Dispose()
        ' Example: with w = 100 and three lines measured at 14.6 pixels each, the control becomes
        ' 100 by 44.
        MyBase.Size = TextSize
        MyBase.Location = p
        MyBase.Refresh()
    End Sub
    ''' <summary>
    ''' Clears a band two pixels wider than the wrap width with BackColor, then draws each wrapped
    ''' line and steps down by the measured height of "Q" in _Font.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim currentX As Integer = _TextLocation.X        ' //X address in according to text alignement

        Dim currentY As Integer = _TextLocation.Y
        Dim rectox As New Rectangle()
        rectox.X = _TextLocation.X
        rectox.Y = _TextLocation.Y
        rectox.Width = _TextWidth + 2
        rectox.Height = _TextHeight

        Dim test As String = "Q"    ' //this test is to see what is the line height
        Dim b As New Bitmap(1, 1)
        Dim g As Graphics = Graphics.FromImage(b)
        Dim fsize As SizeF = g.MeasureString(test, _Font)
        Dim myBrush As Brush = New SolidBrush(BackColor)
        e.Graphics.FillRectangle(myBrush, rectox)
        g.Dispose()
        Dim i As Integer

        For i = 0 To (_NumberLines - 1)
            DrawLine(_TextLines(i), _Font, currentX, currentY, _TextWidth, _TextAlign, e)
            ' currentY is an Integer, so each step is rounded: with a line height of 14.6 the
            ' lines land at y = 0, 15 and 30.
            currentY += fsize.Height
        Next
        myBrush.Dispose()
    End Sub
    ''' <summary>
    ''' Centred text starts at x + (w - width) / 2 and right-aligned text at x + (w - width). For w
    ''' = 100 and a 40-pixel line that gives x + 30 and x + 60; a line wider than w gets a negative
    ''' offset and starts left of x.
    ''' </summary>
    Public Sub DrawLine(ByVal sir As String, ByVal f As Font, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal alignment As Integer, ByVal p As PaintEventArgs)
        Dim brush As Brush = New SolidBrush(ForeColor)
        Dim bt As New Bitmap(1, 1)
        Dim g As Graphics = Graphics.FromImage(bt)
        Dim size As SizeF = g.MeasureString(sir, f)
        If alignment = 0 Then
            p.Graphics.DrawString(sir, f, brush, x, y)
        Else
            If alignment = 1 Then
                p.Graphics.DrawString(sir, f, brush, x + (w - size.Width) / 2, y)
            Else
                p.Graphics.DrawString(sir, f, brush, x + (w - size.Width), y)
            End If
        End If
        g.Dispose()
        brush.Dispose()
        bt.Dispose()
    End Sub

    ''' <summary>
    ''' Re-wraps _Text at _TextWidth with _Font; this is what brings the drawn lines up to date
    ''' after Text or Font change.
    ''' </summary>
    Public Sub ParseText()
        Dim b As New Bitmap(1, 1)
        Dim g As Graphics = Graphics.FromImage(b)

        WordWrapString(g, _Text, _Font, _TextWidth)
        g.Dispose()
        b.Dispose()
    End Sub

    ''' <summary>
    ''' Grows a prefix of the remaining text one character at a time. A line feed in the prefix ends
    ''' a line there. In the wrapping branch, a prefix wider than desWidth breaks at its last space,
    ''' or else after all k characters measured. Whatever remains when the prefix passes the end
    ''' becomes the last line.
    ''' </summary>
    Public Sub WordWrapString(ByVal g As System.Drawing.Graphics, ByVal text As String, ByVal f As Font, ByVal desWidth As Integer)
        text = text.Replace(Tab, myTAB)
        ' An empty text skips both loops and leaves zero lines and a TextHeight of 0.
        ReDim _TextLines(text.Length)
        Dim s As String = text
        Dim sFit As String = "" ' //current probe
        Dim k As Integer = 1
        Dim i As Integer = 0
        Dim lWidth As Integer = 0
        Dim index As Integer = 0
        Dim test2 As String
        Dim sa As New SizeF()
        ' MeasureString reports the widest line of a text with line feeds, so the second branch,
        ' which splits only at line feeds, is taken when every line already fits.
        Dim SizeV As SizeF = g.MeasureString(text, f)
        If (SizeV.Width > desWidth) Then
            While s.length > 0      ' //as long as string is not empty 
                ' k has passed the end, so sFit from the previous step holds the whole remaining
                ' text and becomes the last line.
                If k > s.Length Then
                    _TextLines(counter) = sFit
                    counter += 1
                    Exit While
                End If

                sFit = s.Substring(0, k)
                ' The prefix grows by one character and restarts after each break, so a line feed
                ' found here is always the last character of sFit.
                index = sFit.LastIndexOf(Lf)

                ' A line feed at the very start of the remaining text ends an empty line. Only Lf
                ' splits lines, so a CrLf pair leaves the Cr at the end of the line.
                If index >= 0 Then
                    _TextLines(counter) = sFit.Substring(0, index)
                    counter += 1
                    s = s.Substring(index + 1, s.Length - (index + 1))
                    k = 0
                Else
                    ' Example, supposing each character measures 10 pixels and desWidth is 50: for
                    ' "ab cd ef" the prefix "ab cd " measures 60 and its last space is at 5. That
                    ' stores "ab cd", leaves s as "ef", and "ef" is later stored whole as the last
                    ' line.
                    lWidth = g.MeasureString(sFit, f).Width

                    If lWidth > desWidth Then
                        i = sFit.LastIndexOf(" ")
                        ' A space at position 0 counts as no space, so the hard break below is
                        ' taken.
                        If i > 0 Then
                            _TextLines(counter) = s.Substring(0, i)
                            counter += 1
                            s = s.Substring(i + 1, (s.Length - (i + 1)))
                            k = 0
                        Else
                            _TextLines(counter) = s.Substring(0, k)
                            counter += 1
                            s = s.Substring(k, s.Length - k)
                            k = 0
                        End If
                    End If
                End If
                ' After a break k was set to 0, so this makes the next prefix one character long.
                k += 1
            End While
        Else    ' // in case word is NOT bigger than Width of the Box
            While s.Length > 0
                If k > s.Length Then
                    _TextLines(counter) = sFit
                    counter += 1
                    Exit While
                End If
                sFit = s.Substring(0, k)
                index = sFit.LastIndexOf(Lf)
                ' Text ending in a line feed leaves s empty after this split, so no trailing empty
                ' line is added.
                If index >= 0 Then
                    _TextLines(counter) = sFit.Substring(0, index)
                    counter += 1
                    s = s.Substring(index + 1, (s.Length - (index + 1)))
                    k = 0
                End If
                k += 1
            End While
        End If
        ' //end of else
        _NumberLines = counter
        counter = 0
        test2 = "Q" ' //this test is to see what is the line height
        sa = g.MeasureString(test2, _Font)
        ' Line height comes from _Font, not the f argument. Three lines at 14.6 pixels give 43.8,
        ' stored as 44 through the TextHeight setter.
        TextHeight = (_NumberLines * sa.Height)
    End Sub
#End Region
End Class

#End Region
#Region "BUTTON GRAPHICS: CLASS: MISC: STORE GRAPHIC RESOURCES"
''' <summary>
''' Holds the active, pushed and disabled images a CustomButton copies into its state fields. Any of
''' them may be Nothing, and the button then keeps its current image for that state.
''' </summary>
Public Class ButtonGraphics


    Public Active_G As Image = Nothing
    Public Pushed_G As Image = Nothing
    Public Disabled_G As Image = Nothing

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Leaves Disabled_G Nothing, so a button built from such a set keeps its face on disable and
    ''' only greys its text.
    ''' </summary>
    Public Sub New(ByVal activeg As Image, ByVal pushed As Image)
        Me.Active_G = activeg
        Me.Pushed_G = pushed
    End Sub
    Public Sub New(ByVal activeg As Image, ByVal pushed As Image, ByVal disabledg As Image)
        Me.new(activeg, pushed)
        Me.Disabled_G = disabledg
    End Sub

End Class
#End Region
#Region "SIP KEYBOARD"
Public Class SIP
    ''' <summary>
    ''' The flag values are separate bits and can be combined with Or; SIPF_ON Or SIPF_LOCKED is 5.
    ''' </summary>
    Public Const SIPF_OFF As Int32 = 0
    Public Const SIPF_ON As Int32 = 1
    Public Const SIPF_DOCKED As Int32 = 2
    Public Const SIPF_LOCKED As Int32 = 4

    Public Const SIP_STATUS_UNAVAILABLE As Int32 = 0
    Public Const SIP_STATUS_AVAILABLE As Int32 = 1

    ''' <summary>
    ''' Both calls check SipStatus first and do nothing when it reports SIP_STATUS_UNAVAILABLE; any
    ''' other status value is treated as available.
    ''' </summary>
    Public Shared Sub ShowKeyboard()
        If (SIP.SipStatus() = SIP.SIP_STATUS_UNAVAILABLE) Then
        Else
            SIP.SipShowIM(SIP.SIPF_ON)
        End If
    End Sub

    Public Shared Sub HideKeyboard()
        If (SIP.SipStatus() = SIP.SIP_STATUS_UNAVAILABLE) Then
        Else
            SIP.SipShowIM(SIP.SIPF_OFF)
        End If
    End Sub

    '   coredll.dll functions that show or hide the SIP and report its status.
    Public Declare Sub SipShowIM Lib "coredll.dll" (ByVal dwFlag As Int32)
    Public Declare Function SipStatus Lib "coredll.dll" () As Int32
#Region "infoSIP"
    ''' <summary>
    ''' SIPINFO is a class, so passing it ByVal marshals a pointer to its fields.
    ''' </summary>
    Public Declare Function SipGetInfo Lib "coredll.dll" (ByVal pSipInfo As SIPINFO) As Int32

    Public Declare Function SipSetInfo Lib "coredll.dll" (ByVal pSipInfo As SIPINFO) As Int32

    '/// SIPINFO structure.
    <StructLayout(LayoutKind.Sequential)> _
    Public Class SIPINFO
        Public cbSize As Int32
        Public fdwFlags As Int32
        ''' <summary>
        ''' With Sequential layout the declaration order is the unmanaged field order, so reordering
        ''' these fields changes the offsets the native side reads.
        ''' </summary>
        Public rcVisibleDesktop As RECT
        Public rcSipRect As RECT
        Public dwImDataSize As Int32
        Public pvImData As IntPtr
        '/// Constructor.
        Public Sub New()
            ' Marshal.SizeOf(Me) gives the unmanaged size of this layout, both RECTs included, so
            ' each instance made with New carries its size in cbSize.
            Me.cbSize = System.Runtime.InteropServices.Marshal.SizeOf(Me)
        End Sub
    End Class
    
    '/// RECT structure.
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure RECT
        ''' <summary>
        ''' Edges in left, top, right, bottom order, matching the Win32 RECT.
        ''' </summary>
        Public left As Int32
        Public top As Int32
        Public right As Int32
        Public bottom As Int32
    End Structure
#End Region


End Class
#End Region
