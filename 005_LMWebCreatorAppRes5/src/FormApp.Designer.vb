Partial Class FormApp
#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ImageIcons As System.Windows.Forms.ImageList
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents MenuItemNewPages As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents ContextMenuApp As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemNew As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemNewProjects As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemOpen As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemPreferences As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemProjectProperties As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemSave As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormApp))
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ContextMenuApp = New System.Windows.Forms.ContextMenu()
        Me.MenuItemNew = New System.Windows.Forms.MenuItem()
        Me.MenuItemNewProjects = New System.Windows.Forms.MenuItem()
        Me.MenuItemNewPages = New System.Windows.Forms.MenuItem()
        Me.MenuItemOpen = New System.Windows.Forms.MenuItem()
        Me.MenuItemSave = New System.Windows.Forms.MenuItem()
        Me.MenuItem7 = New System.Windows.Forms.MenuItem()
        Me.MenuItemProjectProperties = New System.Windows.Forms.MenuItem()
        Me.MenuItem8 = New System.Windows.Forms.MenuItem()
        Me.MenuItemPreferences = New System.Windows.Forms.MenuItem()
        Me.ImageIcons = New System.Windows.Forms.ImageList(Me.components)
        '
        'ImageList
        '
        Me.ImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'ContextMenuApp
        '
        Me.ContextMenuApp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemNew, Me.MenuItemOpen, Me.MenuItemSave, Me.MenuItem7, Me.MenuItemProjectProperties, Me.MenuItem8, Me.MenuItemPreferences})
        Me.ContextMenuApp.RightToLeft = System.Windows.Forms.RightToLeft.No
        '
        'MenuItemNew
        '
        Me.MenuItemNew.Index = 0
        Me.MenuItemNew.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemNewProjects, Me.MenuItemNewPages})
        Me.MenuItemNew.Text = "&New"
        '
        'MenuItemNewProjects
        '
        Me.MenuItemNewProjects.Index = 0
        Me.MenuItemNewProjects.Text = "Projects..."
        '
        'MenuItemNewPages
        '
        Me.MenuItemNewPages.Index = 1
        Me.MenuItemNewPages.Text = "Pages..."
        '
        'MenuItemOpen
        '
        Me.MenuItemOpen.Index = 1
        Me.MenuItemOpen.Text = "&Open..."
        '
        'MenuItemSave
        '
        Me.MenuItemSave.Index = 2
        Me.MenuItemSave.Text = "&Save"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 3
        Me.MenuItem7.Text = "-"
        '
        'MenuItemProjectProperties
        '
        Me.MenuItemProjectProperties.Index = 4
        Me.MenuItemProjectProperties.Text = "Project properties..."
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 5
        Me.MenuItem8.Text = "-"
        '
        'MenuItemPreferences
        '
        Me.MenuItemPreferences.Index = 6
        Me.MenuItemPreferences.Text = "Preferences..."
        '
        'ImageIcons
        '
        Me.ImageIcons.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageIcons.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageIcons.ImageStream = CType(resources.GetObject("ImageIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageIcons.TransparentColor = System.Drawing.Color.Transparent
        '
        'FormApp
        '
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(692, 466)
        Me.ContextMenu = Me.ContextMenuApp
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Name = "FormApp"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Web Creator 2"
    End Sub

#End Region

End Class
