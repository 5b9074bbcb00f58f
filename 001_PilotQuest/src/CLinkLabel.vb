''' <summary>
''' Hosts one label in a panel and raises the panel's own Click when that label is clicked, so
''' callers only need to handle the panel. Pressing the mouse, or moving with a button held, shades
''' the panel light gray, and releasing it sets the background back to transparent. The size, text,
''' font and fore color properties pass their values through to the inner label.
''' </summary>
Public Class CLinkLabel
    Inherits Panel

    ''' <summary>
    ''' Created with each instance and added to Controls in the constructor; every text, font and
    ''' color property reads or writes this label.
    ''' </summary>
    Private objLabel As New Label
    Private _LinkID As String
    Private _BaseFColor As Color

    Public Property ID() As String
        Get
            Return _LinkID
        End Get
        Set(ByVal Value As String)
            _LinkID = Value
        End Set
    End Property

    Public Property CSize() As Size
        Get
            Return Me.Size
        End Get
        Set(ByVal Value As Size)
            ' Both the panel and the label get the same size so the label keeps covering the
            ' panel; setting Size alone would resize only the panel.
            Me.Size = Value
            objLabel.Size = Value
        End Set
    End Property

    Public Property CText() As String
        Get
            Return objLabel.Text
        End Get
        Set(ByVal Value As String)
            objLabel.Text = Value
        End Set
    End Property

    Public Property CFont() As Font
        Get
            Return objLabel.Font
        End Get
        Set(ByVal Value As Font)
            objLabel.Font = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only, so there is no way to read the color back through this property.
    ''' </summary>
    Public WriteOnly Property CForeColor() As Color
        Set(ByVal Value As Color)
            objLabel.ForeColor = Value
            _BaseFColor = Value
        End Set
    End Property

    Private Sub CLinkLabel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        Me.BackColor = Color.LightGray
    End Sub

    ''' <summary>
    ''' Moving while pressed keeps the gray highlight, and MouseUp clears it. Moving with no
    ''' button down leaves the look alone.
    ''' </summary>
    Private Sub CLinkLabel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        If e.Button <> MouseButtons.None Then Me.BackColor = Color.LightGray
    End Sub

    Private Sub CLinkLabel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        Me.BackColor = Color.Transparent
    End Sub

    Public Sub New()
        Controls.Add(objLabel)
        ' The label covers the panel, so a click on it is the panel's click.
        AddHandler objLabel.Click, Sub(sender, e) Me.OnClick(e)
    End Sub
End Class
