Imports System.Drawing.Drawing2D

Namespace Global.Asitcon.Charts

    ''' <summary>
    ''' One bar of a BarGraph: Value is a percentage (0-100), Text is written under the bar and Link
    ''' is what the chart's owner opens when the bar is tapped.
    ''' </summary>
    Public Class GraphEntity
        Public Property ID As Integer
        Public Property Text As String
        Public Property Value As Integer
        Public Property Color As Color
        Public Property Link As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal ID As Integer, ByVal Text As String, ByVal Value As Integer, ByVal Color As Color, ByVal Link As String)
            Me.ID = ID
            Me.Text = Text
            Me.Value = Value
            Me.Color = Color
            Me.Link = Link
        End Sub
    End Class

    ''' <summary>
    ''' Draws one vertical bar per GraphEntity of XValues, in list order, on a 0-100 scale: Title in
    ''' the TopHeight band, the bars' texts and XLabel in the BottomHeight band, YLabel on the y axis.
    ''' A press, release or tap on a bar raises its event with that bar.
    ''' </summary>
    Public Class BarGraph
        Inherits Control

        Private Const AxisWidth As Integer = 28
        Private _XValues As New ArrayList
        Private _Pressed As GraphEntity

        Public Property BackGround1 As Color = Color.White
        Public Property BackGround2 As Color = Color.White
        Public Property Title As String = ""
        Public Property XLabel As String = ""
        Public Property YLabel As String = ""
        Public Property TopHeight As Integer = 20
        Public Property BottomHeight As Integer = 30
        Public Property XLabelFontColor As Color = Color.Black
        Public Property YLabelFontColor As Color = Color.Black

        Public Event ClickEvent(ByVal data As GraphEntity)
        Public Event MouseDownEvent(ByVal data As GraphEntity)
        Public Event MouseUpEvent(ByVal data As GraphEntity)

        Public Property XValues() As ArrayList
            Get
                Return _XValues
            End Get
            Set(ByVal Value As ArrayList)
                _XValues = Value
                Me.Invalidate()
            End Set
        End Property

        ' The area between the bands, right of the y axis, where the bars stand.
        Private ReadOnly Property PlotArea() As Rectangle
            Get
                Return New Rectangle(AxisWidth, TopHeight, Math.Max(1, Me.Width - AxisWidth - 4), Math.Max(1, Me.Height - TopHeight - BottomHeight))
            End Get
        End Property

        ' Each bar has a column of equal width; the bar fills its middle half.
        Private Function Column(ByVal Index As Integer) As Rectangle
            Dim plot As Rectangle = PlotArea
            Dim width As Integer = plot.Width \ Math.Max(1, _XValues.Count)
            Return New Rectangle(plot.X + Index * width, plot.Y, width, plot.Height)
        End Function

        Private Function EntityAt(ByVal X As Integer, ByVal Y As Integer) As GraphEntity
            For Index As Integer = 0 To _XValues.Count - 1
                If Column(Index).Contains(X, Y) Then Return _XValues(Index)
            Next
            Return Nothing
        End Function

        Private Sub BarGraph_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles MyBase.Paint
            Dim g As Graphics = e.Graphics
            Dim plot As Rectangle = PlotArea
            Dim font As New Font("Tahoma", 7, FontStyle.Regular)
            Dim center As New StringFormat()
            center.Alignment = StringAlignment.Center

            Using back As New LinearGradientBrush(Me.ClientRectangle, BackGround1, BackGround2, LinearGradientMode.Vertical)
                g.FillRectangle(back, Me.ClientRectangle)
            End Using
            g.DrawString(Title, New Font("Tahoma", 9, FontStyle.Bold), Brushes.Black, New RectangleF(0, 2, Me.Width, TopHeight), center)

            ' The y axis with its 0, 50 and 100 marks, YLabel above it.
            g.DrawLine(Pens.Black, plot.Left, plot.Top, plot.Left, plot.Bottom)
            g.DrawLine(Pens.Black, plot.Left, plot.Bottom, plot.Right, plot.Bottom)
            For Mark As Integer = 0 To 100 Step 50
                Dim y As Integer = plot.Bottom - plot.Height * Mark \ 100
                g.DrawLine(Pens.Black, plot.Left - 3, y, plot.Left, y)
                g.DrawString(Mark.ToString, font, Brushes.Black, 0, y - 6)
            Next
            g.DrawString(YLabel, font, New SolidBrush(YLabelFontColor), 0, Math.Max(0, plot.Top - 14))

            For Index As Integer = 0 To _XValues.Count - 1
                Dim entity As GraphEntity = _XValues(Index)
                Dim col As Rectangle = Column(Index)
                Dim height As Integer = plot.Height * Math.Max(0, Math.Min(100, entity.Value)) \ 100
                Using bar As New SolidBrush(entity.Color)
                    g.FillRectangle(bar, col.X + col.Width \ 4, plot.Bottom - height, Math.Max(1, col.Width \ 2), height)
                End Using
                g.DrawString(entity.Text, font, Brushes.Black, New RectangleF(col.X - 4, plot.Bottom + 2, col.Width + 8, 14), center)
            Next
            g.DrawString(XLabel, font, New SolidBrush(XLabelFontColor), New RectangleF(0, plot.Bottom + 16, Me.Width, BottomHeight - 16), center)
        End Sub

        Private Sub BarGraph_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseDown
            _Pressed = EntityAt(e.X, e.Y)
            If Not _Pressed Is Nothing Then RaiseEvent MouseDownEvent(_Pressed)
        End Sub

        Private Sub BarGraph_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseUp
            Dim pressed As GraphEntity = _Pressed
            _Pressed = Nothing
            If pressed Is Nothing Then Return
            RaiseEvent MouseUpEvent(pressed)
            If EntityAt(e.X, e.Y) Is pressed Then RaiseEvent ClickEvent(pressed)
        End Sub

    End Class

End Namespace
