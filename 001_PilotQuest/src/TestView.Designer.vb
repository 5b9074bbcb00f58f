Partial Class TestView

    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents TBView As System.Windows.Forms.ToolBar
    Friend WithEvents ToolBarBtnNext As System.Windows.Forms.ToolBarButton
    Friend WithEvents imlToolBarViewTest As System.Windows.Forms.ImageList
    Friend WithEvents ToolBarBtnPrevious As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarBtnMark As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarEndTest As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarJump As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarCalculator As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuJump As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents ToolBarHelp As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarBtnAnswer As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuFont As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents ToolBarFont As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TBView = New System.Windows.Forms.ToolBar()
        Me.ToolBarJump = New System.Windows.Forms.ToolBarButton()
        Me.MenuJump = New System.Windows.Forms.ContextMenu()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.ToolBarBtnPrevious = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarBtnNext = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarBtnAnswer = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarBtnMark = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarCalculator = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarEndTest = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarHelp = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarFont = New System.Windows.Forms.ToolBarButton()
        Me.MenuFont = New System.Windows.Forms.ContextMenu()
        Me.MenuItem8 = New System.Windows.Forms.MenuItem()
        Me.MenuItem9 = New System.Windows.Forms.MenuItem()
        Me.MenuItem10 = New System.Windows.Forms.MenuItem()
        Me.MenuItem11 = New System.Windows.Forms.MenuItem()
        Me.MenuItem12 = New System.Windows.Forms.MenuItem()
        Me.MenuItem13 = New System.Windows.Forms.MenuItem()
        Me.imlToolBarViewTest = New System.Windows.Forms.ImageList()
        '
        'TBView
        '
        Me.TBView.Buttons.Add(Me.ToolBarJump)
        Me.TBView.Buttons.Add(Me.ToolBarBtnPrevious)
        Me.TBView.Buttons.Add(Me.ToolBarBtnNext)
        Me.TBView.Buttons.Add(Me.ToolBarBtnAnswer)
        Me.TBView.Buttons.Add(Me.ToolBarBtnMark)
        Me.TBView.Buttons.Add(Me.ToolBarCalculator)
        Me.TBView.Buttons.Add(Me.ToolBarEndTest)
        Me.TBView.Buttons.Add(Me.ToolBarHelp)
        Me.TBView.Buttons.Add(Me.ToolBarFont)
        '
        'ToolBarJump
        '
        Me.ToolBarJump.DropDownMenu = Me.MenuJump
        Me.ToolBarJump.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        '
        'MenuJump
        '
        Me.MenuJump.MenuItems.Add(Me.MenuItem1)
        Me.MenuJump.MenuItems.Add(Me.MenuItem2)
        Me.MenuJump.MenuItems.Add(Me.MenuItem3)
        Me.MenuJump.MenuItems.Add(Me.MenuItem4)
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "First Unanswered"
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "Next Unanswered"
        '
        'MenuItem3
        '
        Me.MenuItem3.Text = "First Marked"
        '
        'MenuItem4
        '
        Me.MenuItem4.Text = "Next Marked"
        '
        'ToolBarBtnMark
        '
        Me.ToolBarBtnMark.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        '
        'MenuFont
        '
        Me.MenuFont.MenuItems.Add(Me.MenuItem13)
        Me.MenuFont.MenuItems.Add(Me.MenuItem8)
        Me.MenuFont.MenuItems.Add(Me.MenuItem9)
        Me.MenuFont.MenuItems.Add(Me.MenuItem10)
        Me.MenuFont.MenuItems.Add(Me.MenuItem11)
        Me.MenuFont.MenuItems.Add(Me.MenuItem12)
        '
        'MenuItem8
        '
        Me.MenuItem8.Text = "Font Size - 8"
        '
        'MenuItem9
        '
        Me.MenuItem9.Text = "Font Size - 9"
        '
        'MenuItem10
        '
        Me.MenuItem10.Text = "Font Size - 10"
        '
        'MenuItem11
        '
        Me.MenuItem11.Text = "Font Size - 11"
        '
        'MenuItem12
        '
        Me.MenuItem12.Text = "Font Size - 12"
        '
        'MenuItem13
        '
        Me.MenuItem13.Text = "Select Size"
        '
        'imlToolBarViewTest
        '
        Me.imlToolBarViewTest.ImageSize = New System.Drawing.Size(16, 16)
        '
        'TestView
        '
        Me.TBView.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Controls.Add(Me.TBView)
        Me.Text = "PQ 1.0"

    End Sub

End Class
