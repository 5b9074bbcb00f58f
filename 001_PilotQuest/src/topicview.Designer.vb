Partial Public Class TopicView
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(TopicView))
        Me.TBHelp = New System.Windows.Forms.ToolBar
        Me.TBHPreviousTopic = New System.Windows.Forms.ToolBarButton
        Me.TBHNextTopic = New System.Windows.Forms.ToolBarButton
        Me.imlToolBarViewTopic = New System.Windows.Forms.ImageList
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        '
        'TBHelp
        '
        Me.TBHelp.Buttons.Add(Me.TBHPreviousTopic)
        Me.TBHelp.Buttons.Add(Me.TBHNextTopic)
        Me.TBHelp.Dock = System.Windows.Forms.DockStyle.Bottom
        '
        'imlToolBarViewTopic
        '
        Me.imlToolBarViewTopic.ImageSize = New System.Drawing.Size(16, 16)
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "Back to Topic "
        '
        'TopicView
        '
        Me.ControlBox = False
        Me.Controls.Add(Me.TBHelp)
        Me.Menu = Me.MainMenu1
        Me.Text = "PQ 1.0"

    End Sub

#End Region

    Friend WithEvents TBHelp As System.Windows.Forms.ToolBar
    Friend WithEvents TBHPreviousTopic As System.Windows.Forms.ToolBarButton
    Friend WithEvents TBHNextTopic As System.Windows.Forms.ToolBarButton
    Friend WithEvents imlToolBarViewTopic As System.Windows.Forms.ImageList

End Class
