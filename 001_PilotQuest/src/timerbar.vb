''' <summary>
''' A 240 by 16 panel that lays out, left to right, a progress bar, a percent label, a clock image
''' and an elapsed-time label, all at fixed pixel positions set in the constructor. Each property
''' keeps its own copy of the value and pushes it into the matching child control, so the display is
''' updated through PercentageComplete, ElapseTime or the public timer label.
''' </summary>
Public Class TimerBar
    Inherits Panel

    Dim objGraph As New ProgressBar
    Dim objLabelProgBar As New Label
    Public objLabelTimer As New Label
    Dim objPictBoxClock As New PictureBox

    Dim _oLocation As System.Drawing.Point
    Dim _oSize As System.Drawing.Size
    Dim _intPercentage As Int32
    Dim _tTime As String

    Public Property PercentageComplete() As Int32
        Get
            Return _intPercentage
        End Get
        Set(ByVal Value As Int32)
            _intPercentage = Value
            ' Passing the value to the bar's Value makes the bar repaint with the new fill.
            objGraph.Value = Value
        End Set
    End Property

    Public Property ElapseTime() As String
        Get
            Return _tTime
        End Get
        Set(ByVal Value As String)
            _tTime = Value
            objLabelTimer.Text = _tTime
        End Set
    End Property

    Public Sub New()

        'progress bar
        Dim ptGraphLocation As System.Drawing.Point
        ptGraphLocation.X = 3
        ptGraphLocation.Y = 5
        objGraph.GraphLocation = ptGraphLocation
        Dim szGraphSize As System.Drawing.Size
        szGraphSize.Width = 140
        szGraphSize.Height = 6
        objGraph.GraphSize = szGraphSize
        ' The field still holds its default of 0 here, so a new bar starts empty.
        objGraph.Value = _intPercentage
        Me.Controls.Add(objGraph)

        'progress % label
        objLabelProgBar.Font = New Font("Tahoma", 8.9, FontStyle.Bold)
        objLabelProgBar.ForeColor = Color.Brown
        objLabelProgBar.Location = New Point(145, 1)
        objLabelProgBar.Size = New Size(20, 16)
        objLabelProgBar.Text = "%"

        Dim im As Image
        If im Is Nothing = False Then
            im.Dispose()
        End If

        ' The path is strBaseAImgPath and strImClock joined and resolved against the current
        ' directory; the Bitmap constructor throws if the file cannot be opened, which ends
        ' construction.
        im = New Bitmap(IO.Path.GetFullPath(strBaseAImgPath & strImClock))
        objPictBoxClock.Image = im
        objPictBoxClock.Location = New Point(170, 2)
        objPictBoxClock.Size = New System.Drawing.Size(13, 13)

        'timer label
        objLabelTimer.Font = New Font("Tahoma", 8.9, FontStyle.Bold)
        objLabelTimer.ForeColor = Color.Brown
        objLabelTimer.Location = New Point(184, 1)
        objLabelTimer.Size = New Size(58, 16)
        objLabelTimer.Text = _tTime

        Me.BackColor = SystemColors.ScrollBar
        Me.Controls.Add(objLabelProgBar)
        Me.Controls.Add(objLabelTimer)
        Me.Controls.Add(objPictBoxClock)
        Me.Size = New Size(240, 16)
        Me.Location = New Point(0, 0)

    End Sub

    Public Sub New(ByVal intPercentage As Int32)

        Me.New()
        ' Only the field changes here: the getter returns the new value at once, but the bar keeps
        ' the 0 it got in New() until PercentageComplete is assigned.
        Me._intPercentage = intPercentage

    End Sub

End Class
