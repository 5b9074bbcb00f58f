Partial Public Class CReview

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents tbarTestScore As System.Windows.Forms.ToolBar
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents miSaveResults As System.Windows.Forms.MenuItem
    Friend WithEvents miCloseTest As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.tbarTestScore = New System.Windows.Forms.ToolBar
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.miCloseTest = New System.Windows.Forms.MenuItem
        Me.miSaveResults = New System.Windows.Forms.MenuItem

        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.Add(Me.miCloseTest)
        Me.ContextMenu1.MenuItems.Add(Me.miSaveResults)
        '
        'miCloseTest
        '
        Me.miCloseTest.Text = "Close Test"
        '
        'miSaveResults
        '
        Me.miSaveResults.Text = "Save Results"
        '
        'CReview
        '
        Me.tbarTestScore.Visible = False
        Me.Controls.Add(Me.tbarTestScore)
        Me.Text = "PQ 1.0"

    End Sub

End Class
