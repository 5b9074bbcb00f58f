Partial Class nTestChart
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        'nTestChart
        Me.ClientSize = New System.Drawing.Size(240, 294)
        Me.Text = "nTestChart"

    End Sub

    Friend WithEvents btnPrevious As CustomButton
    Friend WithEvents btnNext As CustomButton
    Private WithEvents objGraph As Asitcon.Charts.BarGraph

End Class
