''' <summary>
''' Draws a text string onto a Graphics surface the caller supplies, using a font and colour, at a
''' given location. The constructors chain from three to five arguments: text, location and surface
''' first, then the font, then the colour. Tahoma 9 and black are the defaults, and only the
''' five-argument form draws at once. The property setters only store values, so DrawLabel must be
''' called again to show any change.
''' </summary>
Public Class CustomLabel
    Private _Text As String
    Private _Font As New Font("Tahoma", 9, FontStyle.Regular)
    Private _FontColor As Color = Color.Black
    Private _g As Graphics
    Private _Location As Point

    Public Sub New()
        MyBase.New()

    End Sub

    Public Sub New(ByVal text As String, ByVal Location As Point, ByVal g As Graphics)
        MyBase.New()
        _Text = text
        _Location = Location
        _g = g

    End Sub

    Public Sub New(ByVal text As String, ByVal font As Font, ByVal Location As Point, ByVal g As Graphics)
        Me.New(text, Location, g)
        _Font = font
    End Sub

    Public Sub New(ByVal text As String, ByVal font As Font, ByVal FontColor As Color, ByVal Location As Point, ByVal g As Graphics)
        Me.New(text, font, Location, g)
        _FontColor = FontColor
        ' Drawing happens only after every field is filled, because the chained constructors run
        ' before this line.
        DrawLabel()
    End Sub

    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal Value As String)
            _Text = Value
        End Set
    End Property

    Public Property Font() As Font
        Get
            Return _Font
        End Get
        Set(ByVal Value As Font)
            _Font = Value
        End Set
    End Property

    Public Property FontColor() As Color
        Get
            Return _FontColor
        End Get
        Set(ByVal Value As Color)
            _FontColor = Value
        End Set
    End Property

    Public Property Location() As Point
        Get
            Return _Location
        End Get
        Set(ByVal Value As Point)
            _Location = Value
        End Set
    End Property

    Public Sub DrawLabel()
        Dim objBrush As SolidBrush
        objBrush = New SolidBrush(_FontColor)


        ' The text wraps inside a fixed 240 by 50 pixel box that starts at the location, whatever
        ' the text's length.
        Dim rect As New System.Drawing.RectangleF(_Location.X, _Location.Y, 240, 50)

        Try
            _g.DrawString(_Text, _Font, objBrush, rect)
        Catch ex As Exception
            ' A drawing error shows a message box instead of propagating, and the Finally disposes
            ' the brush in either case.
            MsgBox(ex.Message)
        Finally
            objBrush.Dispose()
        End Try

    End Sub
End Class
