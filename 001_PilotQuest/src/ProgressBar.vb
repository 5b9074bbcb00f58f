''' <summary>
''' A control that draws a black outline and a dark blue fill whose width follows a percentage.
''' Setting Value stores the percentage and invalidates the control, and the Paint handler then
''' works out the fill width from the current client width.
''' </summary>
Public Class ProgressBar
    Inherits Control

    Dim _oLocation As System.Drawing.Point
    Dim _oSize As System.Drawing.Size
    Dim _intPercentage As Int32
    Dim _intPercentageMin As System.Int32

    Public WriteOnly Property Value() As Int32
        Set(ByVal Value As Int32)
            Me._intPercentage = Value
            ' Invalidate only queues a repaint, so the new width appears on the next Paint rather
            ' than at once.
            Me.Invalidate()
        End Set
    End Property


    Public WriteOnly Property GraphLocation() As System.Drawing.Point
        Set(ByVal Value As System.Drawing.Point)
            Me.Location = Value
        End Set
    End Property

    Public WriteOnly Property GraphSize() As System.Drawing.Size
        Set(ByVal Value As System.Drawing.Size)
            Me.Size = Value
        End Set
    End Property

    Private Sub ProgressBar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        Dim cWhite As New SolidBrush(Color.White)
        Dim cBackcolor As New SolidBrush(Color.DarkBlue)
        Dim pBox As New Pen(Color.Black)
        e.Graphics.DrawRectangle(pBox, Me.ClientRectangle)
        Dim fillWidth As Int32
        Dim objGraph As Rectangle

        ' Int floors the product: a 141-pixel client at 50 percent gives 70.5 and a 70-pixel fill,
        ' 0 gives no fill and 100 the full width.
        fillWidth = Int(Me.ClientRectangle.Size.Width * (Me._intPercentage / 100))
        ' The fill starts at the client origin and keeps a fixed height of 8, whatever the
        ' control's height.
        objGraph = New Rectangle(Me.ClientRectangle.X, Me.ClientRectangle.Y, fillWidth, 8)
        e.Graphics.FillRectangle(cBackcolor, objGraph)
        cWhite.Dispose()
        cBackcolor.Dispose()
        pBox.Dispose()

    End Sub

    Private Sub _DrawRectangleInt(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim cWhite As New SolidBrush(Color.DarkGray)
        Dim cBackcolor As New SolidBrush(Color.PowderBlue)
        Dim pBox As New Pen(Color.Black)
        Dim r As Rectangle = Me.ClientRectangle
        Dim objSolid As Rectangle = New Rectangle(r.X + 20, r.Y + 120, r.Width - 30, r.Y + 10)
        e.Graphics.FillRectangle(cWhite, objSolid)
        objSolid = New Rectangle(r.X + 20, r.Y + 120, r.Width - 80, r.Y + 10)
        e.Graphics.FillRectangle(cBackcolor, objSolid)

    End Sub

End Class
