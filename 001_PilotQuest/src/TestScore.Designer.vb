Partial Class TestScore
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents tbarTestScore As System.Windows.Forms.ToolBar
    Friend WithEvents ToolBarButton0 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarBtnHelp As System.Windows.Forms.ToolBarButton
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.tbarTestScore = New System.Windows.Forms.ToolBar
        Me.ToolBarButton0 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarBtnHelp = New System.Windows.Forms.ToolBarButton
        Me.ImageList1 = New System.Windows.Forms.ImageList
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.tbarTestScore.Buttons.Add(Me.ToolBarButton0)
        Me.tbarTestScore.Buttons.Add(Me.ToolBarBtnHelp)
        Me.ToolBarButton0.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem2)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem4)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem3)
        Me.MenuItem1.Text = "Menu"
        Me.MenuItem2.Text = "Save Results"
        Me.MenuItem4.Text = "-"
        Me.MenuItem3.Text = "Close Test"
        Me.tbarTestScore.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Controls.Add(Me.tbarTestScore)
        Me.Menu = Me.MainMenu1
        Me.Text = "PQ 1.0"

    End Sub

End Class
