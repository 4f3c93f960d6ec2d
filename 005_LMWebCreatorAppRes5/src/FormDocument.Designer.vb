Partial Public Class FormDocument
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MenuItemPreferences As System.Windows.Forms.MenuItem
    Friend WithEvents tabEdit As System.Windows.Forms.TabPage
    Friend WithEvents tabPlay As System.Windows.Forms.TabPage
    Friend WithEvents MenuItemProjectProperties As System.Windows.Forms.MenuItem
    Friend WithEvents panelPlay As System.Windows.Forms.Panel
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAddCounter As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemRefresh As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemBack As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemHome As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents ContextMenuCreate As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem18 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemLink As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem25 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemUndo As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem31 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem33 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemBringtoFront As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemInsert As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemSendtoBack As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAddButton As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemEnlarge As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAddImage As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAddText As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAlign As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAddAnimation As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAddSound As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemProperties As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemCut As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemCopy As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemPageProperties As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemPaste As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemDelete As System.Windows.Forms.MenuItem
    Friend WithEvents tabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents MenuItemAlignLeft As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAlignRight As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemSelectAll As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAlignTop As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAlignBottom As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemEnlargeLeft As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemEnlargeRight As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemEnlargeBottom As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemEnlargeTop As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormDocument))
        Me.tabControl1 = New System.Windows.Forms.TabControl()
        Me.tabPlay = New System.Windows.Forms.TabPage()
        Me.tabEdit = New System.Windows.Forms.TabPage()
        Me.panelPlay = New System.Windows.Forms.Panel()
        Me.ContextMenuCreate = New System.Windows.Forms.ContextMenu()
        Me.MenuItemBringtoFront = New System.Windows.Forms.MenuItem()
        Me.MenuItemSendtoBack = New System.Windows.Forms.MenuItem()
        Me.MenuItem12 = New System.Windows.Forms.MenuItem()
        Me.MenuItemInsert = New System.Windows.Forms.MenuItem()
        Me.MenuItemAddButton = New System.Windows.Forms.MenuItem()
        Me.MenuItemAddImage = New System.Windows.Forms.MenuItem()
        Me.MenuItemAddText = New System.Windows.Forms.MenuItem()
        Me.MenuItemAddAnimation = New System.Windows.Forms.MenuItem()
        Me.MenuItemAddSound = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.MenuItemAddCounter = New System.Windows.Forms.MenuItem()
        Me.MenuItem25 = New System.Windows.Forms.MenuItem()
        Me.MenuItemUndo = New System.Windows.Forms.MenuItem()
        Me.MenuItemCut = New System.Windows.Forms.MenuItem()
        Me.MenuItemCopy = New System.Windows.Forms.MenuItem()
        Me.MenuItemPaste = New System.Windows.Forms.MenuItem()
        Me.MenuItemDelete = New System.Windows.Forms.MenuItem()
        Me.MenuItem18 = New System.Windows.Forms.MenuItem()
        Me.MenuItemSelectAll = New System.Windows.Forms.MenuItem()
        Me.MenuItem31 = New System.Windows.Forms.MenuItem()
        Me.MenuItemAlign = New System.Windows.Forms.MenuItem()
        Me.MenuItemAlignLeft = New System.Windows.Forms.MenuItem()
        Me.MenuItemAlignRight = New System.Windows.Forms.MenuItem()
        Me.MenuItemAlignTop = New System.Windows.Forms.MenuItem()
        Me.MenuItemAlignBottom = New System.Windows.Forms.MenuItem()
        Me.MenuItemEnlarge = New System.Windows.Forms.MenuItem()
        Me.MenuItemEnlargeLeft = New System.Windows.Forms.MenuItem()
        Me.MenuItemEnlargeRight = New System.Windows.Forms.MenuItem()
        Me.MenuItemEnlargeTop = New System.Windows.Forms.MenuItem()
        Me.MenuItemEnlargeBottom = New System.Windows.Forms.MenuItem()
        Me.MenuItem33 = New System.Windows.Forms.MenuItem()
        Me.MenuItemPreferences = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.MenuItemHome = New System.Windows.Forms.MenuItem()
        Me.MenuItemBack = New System.Windows.Forms.MenuItem()
        Me.MenuItemRefresh = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.MenuItemProjectProperties = New System.Windows.Forms.MenuItem()
        Me.MenuItemPageProperties = New System.Windows.Forms.MenuItem()
        Me.MenuItemProperties = New System.Windows.Forms.MenuItem()
        Me.MenuItemLink = New System.Windows.Forms.MenuItem()
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.tabControl1.SuspendLayout()
        Me.tabEdit.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabControl1
        '
        Me.tabControl1.AccessibleDescription = CType(resources.GetObject("tabControl1.AccessibleDescription"), String)
        Me.tabControl1.AccessibleName = CType(resources.GetObject("tabControl1.AccessibleName"), String)
        Me.tabControl1.Alignment = CType(resources.GetObject("tabControl1.Alignment"), System.Windows.Forms.TabAlignment)
        Me.tabControl1.Anchor = CType(resources.GetObject("tabControl1.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.tabControl1.Appearance = CType(resources.GetObject("tabControl1.Appearance"), System.Windows.Forms.TabAppearance)
        Me.tabControl1.BackgroundImage = CType(resources.GetObject("tabControl1.BackgroundImage"), System.Drawing.Image)
        Me.tabControl1.Controls.AddRange(New System.Windows.Forms.Control() {Me.tabPlay, Me.tabEdit})
        Me.tabControl1.Dock = CType(resources.GetObject("tabControl1.Dock"), System.Windows.Forms.DockStyle)
        Me.tabControl1.Enabled = CType(resources.GetObject("tabControl1.Enabled"), Boolean)
        Me.tabControl1.Font = CType(resources.GetObject("tabControl1.Font"), System.Drawing.Font)
        Me.tabControl1.ImeMode = CType(resources.GetObject("tabControl1.ImeMode"), System.Windows.Forms.ImeMode)
        Me.tabControl1.ItemSize = CType(resources.GetObject("tabControl1.ItemSize"), System.Drawing.Size)
        Me.tabControl1.Location = CType(resources.GetObject("tabControl1.Location"), System.Drawing.Point)
        Me.tabControl1.Name = "tabControl1"
        Me.tabControl1.Padding = CType(resources.GetObject("tabControl1.Padding"), System.Drawing.Point)
        Me.tabControl1.RightToLeft = CType(resources.GetObject("tabControl1.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.tabControl1.SelectedIndex = 0
        Me.tabControl1.ShowToolTips = CType(resources.GetObject("tabControl1.ShowToolTips"), Boolean)
        Me.tabControl1.Size = CType(resources.GetObject("tabControl1.Size"), System.Drawing.Size)
        Me.tabControl1.TabIndex = CType(resources.GetObject("tabControl1.TabIndex"), Integer)
        Me.tabControl1.Text = resources.GetString("tabControl1.Text")
        Me.tabControl1.Visible = CType(resources.GetObject("tabControl1.Visible"), Boolean)
        '
        'tabPlay
        '
        Me.tabPlay.AccessibleDescription = CType(resources.GetObject("tabPlay.AccessibleDescription"), String)
        Me.tabPlay.AccessibleName = CType(resources.GetObject("tabPlay.AccessibleName"), String)
        Me.tabPlay.Anchor = CType(resources.GetObject("tabPlay.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.tabPlay.AutoScroll = CType(resources.GetObject("tabPlay.AutoScroll"), Boolean)
        Me.tabPlay.AutoScrollMargin = CType(resources.GetObject("tabPlay.AutoScrollMargin"), System.Drawing.Size)
        Me.tabPlay.AutoScrollMinSize = CType(resources.GetObject("tabPlay.AutoScrollMinSize"), System.Drawing.Size)
        Me.tabPlay.BackgroundImage = CType(resources.GetObject("tabPlay.BackgroundImage"), System.Drawing.Image)
        Me.tabPlay.Dock = CType(resources.GetObject("tabPlay.Dock"), System.Windows.Forms.DockStyle)
        Me.tabPlay.Enabled = CType(resources.GetObject("tabPlay.Enabled"), Boolean)
        Me.tabPlay.Font = CType(resources.GetObject("tabPlay.Font"), System.Drawing.Font)
        Me.tabPlay.ImageIndex = CType(resources.GetObject("tabPlay.ImageIndex"), Integer)
        Me.tabPlay.ImeMode = CType(resources.GetObject("tabPlay.ImeMode"), System.Windows.Forms.ImeMode)
        Me.tabPlay.Location = CType(resources.GetObject("tabPlay.Location"), System.Drawing.Point)
        Me.tabPlay.Name = "tabPlay"
        Me.tabPlay.RightToLeft = CType(resources.GetObject("tabPlay.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.tabPlay.Size = CType(resources.GetObject("tabPlay.Size"), System.Drawing.Size)
        Me.tabPlay.TabIndex = CType(resources.GetObject("tabPlay.TabIndex"), Integer)
        Me.tabPlay.Text = resources.GetString("tabPlay.Text")
        Me.tabPlay.ToolTipText = resources.GetString("tabPlay.ToolTipText")
        Me.tabPlay.Visible = CType(resources.GetObject("tabPlay.Visible"), Boolean)
        '
        'tabEdit
        '
        Me.tabEdit.AccessibleDescription = CType(resources.GetObject("tabEdit.AccessibleDescription"), String)
        Me.tabEdit.AccessibleName = CType(resources.GetObject("tabEdit.AccessibleName"), String)
        Me.tabEdit.Anchor = CType(resources.GetObject("tabEdit.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.tabEdit.AutoScroll = CType(resources.GetObject("tabEdit.AutoScroll"), Boolean)
        Me.tabEdit.AutoScrollMargin = CType(resources.GetObject("tabEdit.AutoScrollMargin"), System.Drawing.Size)
        Me.tabEdit.AutoScrollMinSize = CType(resources.GetObject("tabEdit.AutoScrollMinSize"), System.Drawing.Size)
        Me.tabEdit.BackgroundImage = CType(resources.GetObject("tabEdit.BackgroundImage"), System.Drawing.Image)
        Me.tabEdit.Controls.AddRange(New System.Windows.Forms.Control() {Me.panelPlay})
        Me.tabEdit.Dock = CType(resources.GetObject("tabEdit.Dock"), System.Windows.Forms.DockStyle)
        Me.tabEdit.Enabled = CType(resources.GetObject("tabEdit.Enabled"), Boolean)
        Me.tabEdit.Font = CType(resources.GetObject("tabEdit.Font"), System.Drawing.Font)
        Me.tabEdit.ImageIndex = CType(resources.GetObject("tabEdit.ImageIndex"), Integer)
        Me.tabEdit.ImeMode = CType(resources.GetObject("tabEdit.ImeMode"), System.Windows.Forms.ImeMode)
        Me.tabEdit.Location = CType(resources.GetObject("tabEdit.Location"), System.Drawing.Point)
        Me.tabEdit.Name = "tabEdit"
        Me.tabEdit.RightToLeft = CType(resources.GetObject("tabEdit.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.tabEdit.Size = CType(resources.GetObject("tabEdit.Size"), System.Drawing.Size)
        Me.tabEdit.TabIndex = CType(resources.GetObject("tabEdit.TabIndex"), Integer)
        Me.tabEdit.Text = resources.GetString("tabEdit.Text")
        Me.tabEdit.ToolTipText = resources.GetString("tabEdit.ToolTipText")
        Me.tabEdit.Visible = CType(resources.GetObject("tabEdit.Visible"), Boolean)
        '
        'panelPlay
        '
        Me.panelPlay.AccessibleDescription = CType(resources.GetObject("panelPlay.AccessibleDescription"), String)
        Me.panelPlay.AccessibleName = CType(resources.GetObject("panelPlay.AccessibleName"), String)
        Me.panelPlay.AllowDrop = True
        Me.panelPlay.Anchor = CType(resources.GetObject("panelPlay.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.panelPlay.AutoScroll = CType(resources.GetObject("panelPlay.AutoScroll"), Boolean)
        Me.panelPlay.AutoScrollMargin = CType(resources.GetObject("panelPlay.AutoScrollMargin"), System.Drawing.Size)
        Me.panelPlay.AutoScrollMinSize = CType(resources.GetObject("panelPlay.AutoScrollMinSize"), System.Drawing.Size)
        Me.panelPlay.BackgroundImage = CType(resources.GetObject("panelPlay.BackgroundImage"), System.Drawing.Image)
        Me.panelPlay.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.panelPlay.ContextMenu = Me.ContextMenuCreate
        Me.panelPlay.Dock = CType(resources.GetObject("panelPlay.Dock"), System.Windows.Forms.DockStyle)
        Me.panelPlay.Enabled = CType(resources.GetObject("panelPlay.Enabled"), Boolean)
        Me.panelPlay.Font = CType(resources.GetObject("panelPlay.Font"), System.Drawing.Font)
        Me.panelPlay.ImeMode = CType(resources.GetObject("panelPlay.ImeMode"), System.Windows.Forms.ImeMode)
        Me.panelPlay.Location = CType(resources.GetObject("panelPlay.Location"), System.Drawing.Point)
        Me.panelPlay.Name = "panelPlay"
        Me.panelPlay.RightToLeft = CType(resources.GetObject("panelPlay.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.panelPlay.Size = CType(resources.GetObject("panelPlay.Size"), System.Drawing.Size)
        Me.panelPlay.TabIndex = CType(resources.GetObject("panelPlay.TabIndex"), Integer)
        Me.panelPlay.Text = resources.GetString("panelPlay.Text")
        Me.panelPlay.Visible = CType(resources.GetObject("panelPlay.Visible"), Boolean)
        '
        'ContextMenuCreate
        '
        Me.ContextMenuCreate.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemLink, Me.MenuItem2, Me.MenuItemBringtoFront, Me.MenuItemSendtoBack, Me.MenuItem12, Me.MenuItemInsert, Me.MenuItem25, Me.MenuItemUndo, Me.MenuItemCut, Me.MenuItemCopy, Me.MenuItemPaste, Me.MenuItemDelete, Me.MenuItem18, Me.MenuItemSelectAll, Me.MenuItem31, Me.MenuItemAlign, Me.MenuItemEnlarge, Me.MenuItem33, Me.MenuItemPreferences, Me.MenuItem4, Me.MenuItemHome, Me.MenuItemBack, Me.MenuItemRefresh, Me.MenuItem5, Me.MenuItemProjectProperties, Me.MenuItemPageProperties, Me.MenuItemProperties})
        Me.ContextMenuCreate.RightToLeft = CType(resources.GetObject("ContextMenuCreate.RightToLeft"), System.Windows.Forms.RightToLeft)
        '
        'MenuItemBringtoFront
        '
        Me.MenuItemBringtoFront.Enabled = CType(resources.GetObject("MenuItemBringtoFront.Enabled"), Boolean)
        Me.MenuItemBringtoFront.Index = 2
        Me.MenuItemBringtoFront.Shortcut = CType(resources.GetObject("MenuItemBringtoFront.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemBringtoFront.ShowShortcut = CType(resources.GetObject("MenuItemBringtoFront.ShowShortcut"), Boolean)
        Me.MenuItemBringtoFront.Text = resources.GetString("MenuItemBringtoFront.Text")
        Me.MenuItemBringtoFront.Visible = CType(resources.GetObject("MenuItemBringtoFront.Visible"), Boolean)
        '
        'MenuItemSendtoBack
        '
        Me.MenuItemSendtoBack.Enabled = CType(resources.GetObject("MenuItemSendtoBack.Enabled"), Boolean)
        Me.MenuItemSendtoBack.Index = 3
        Me.MenuItemSendtoBack.Shortcut = CType(resources.GetObject("MenuItemSendtoBack.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemSendtoBack.ShowShortcut = CType(resources.GetObject("MenuItemSendtoBack.ShowShortcut"), Boolean)
        Me.MenuItemSendtoBack.Text = resources.GetString("MenuItemSendtoBack.Text")
        Me.MenuItemSendtoBack.Visible = CType(resources.GetObject("MenuItemSendtoBack.Visible"), Boolean)
        '
        'MenuItem12
        '
        Me.MenuItem12.Enabled = CType(resources.GetObject("MenuItem12.Enabled"), Boolean)
        Me.MenuItem12.Index = 4
        Me.MenuItem12.Shortcut = CType(resources.GetObject("MenuItem12.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItem12.ShowShortcut = CType(resources.GetObject("MenuItem12.ShowShortcut"), Boolean)
        Me.MenuItem12.Text = resources.GetString("MenuItem12.Text")
        Me.MenuItem12.Visible = CType(resources.GetObject("MenuItem12.Visible"), Boolean)
        '
        'MenuItemInsert
        '
        Me.MenuItemInsert.Enabled = CType(resources.GetObject("MenuItemInsert.Enabled"), Boolean)
        Me.MenuItemInsert.Index = 5
        Me.MenuItemInsert.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemAddButton, Me.MenuItemAddImage, Me.MenuItemAddText, Me.MenuItemAddAnimation, Me.MenuItemAddSound, Me.MenuItem1, Me.MenuItemAddCounter})
        Me.MenuItemInsert.Shortcut = CType(resources.GetObject("MenuItemInsert.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemInsert.ShowShortcut = CType(resources.GetObject("MenuItemInsert.ShowShortcut"), Boolean)
        Me.MenuItemInsert.Text = resources.GetString("MenuItemInsert.Text")
        Me.MenuItemInsert.Visible = CType(resources.GetObject("MenuItemInsert.Visible"), Boolean)
        '
        'MenuItemAddButton
        '
        Me.MenuItemAddButton.Enabled = CType(resources.GetObject("MenuItemAddButton.Enabled"), Boolean)
        Me.MenuItemAddButton.Index = 0
        Me.MenuItemAddButton.Shortcut = CType(resources.GetObject("MenuItemAddButton.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemAddButton.ShowShortcut = CType(resources.GetObject("MenuItemAddButton.ShowShortcut"), Boolean)
        Me.MenuItemAddButton.Text = resources.GetString("MenuItemAddButton.Text")
        Me.MenuItemAddButton.Visible = CType(resources.GetObject("MenuItemAddButton.Visible"), Boolean)
        '
        'MenuItemAddImage
        '
        Me.MenuItemAddImage.Enabled = CType(resources.GetObject("MenuItemAddImage.Enabled"), Boolean)
        Me.MenuItemAddImage.Index = 1
        Me.MenuItemAddImage.Shortcut = CType(resources.GetObject("MenuItemAddImage.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemAddImage.ShowShortcut = CType(resources.GetObject("MenuItemAddImage.ShowShortcut"), Boolean)
        Me.MenuItemAddImage.Text = resources.GetString("MenuItemAddImage.Text")
        Me.MenuItemAddImage.Visible = CType(resources.GetObject("MenuItemAddImage.Visible"), Boolean)
        '
        'MenuItemAddText
        '
        Me.MenuItemAddText.Enabled = CType(resources.GetObject("MenuItemAddText.Enabled"), Boolean)
        Me.MenuItemAddText.Index = 2
        Me.MenuItemAddText.Shortcut = CType(resources.GetObject("MenuItemAddText.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemAddText.ShowShortcut = CType(resources.GetObject("MenuItemAddText.ShowShortcut"), Boolean)
        Me.MenuItemAddText.Text = resources.GetString("MenuItemAddText.Text")
        Me.MenuItemAddText.Visible = CType(resources.GetObject("MenuItemAddText.Visible"), Boolean)
        '
        'MenuItemAddAnimation
        '
        Me.MenuItemAddAnimation.Enabled = CType(resources.GetObject("MenuItemAddAnimation.Enabled"), Boolean)
        Me.MenuItemAddAnimation.Index = 3
        Me.MenuItemAddAnimation.Shortcut = CType(resources.GetObject("MenuItemAddAnimation.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemAddAnimation.ShowShortcut = CType(resources.GetObject("MenuItemAddAnimation.ShowShortcut"), Boolean)
        Me.MenuItemAddAnimation.Text = resources.GetString("MenuItemAddAnimation.Text")
        Me.MenuItemAddAnimation.Visible = CType(resources.GetObject("MenuItemAddAnimation.Visible"), Boolean)
        '
        'MenuItemAddSound
        '
        Me.MenuItemAddSound.Enabled = CType(resources.GetObject("MenuItemAddSound.Enabled"), Boolean)
        Me.MenuItemAddSound.Index = 4
        Me.MenuItemAddSound.Shortcut = CType(resources.GetObject("MenuItemAddSound.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemAddSound.ShowShortcut = CType(resources.GetObject("MenuItemAddSound.ShowShortcut"), Boolean)
        Me.MenuItemAddSound.Text = resources.GetString("MenuItemAddSound.Text")
        Me.MenuItemAddSound.Visible = CType(resources.GetObject("MenuItemAddSound.Visible"), Boolean)
        '
        'MenuItem1
        '
        Me.MenuItem1.Enabled = CType(resources.GetObject("MenuItem1.Enabled"), Boolean)
        Me.MenuItem1.Index = 5
        Me.MenuItem1.Shortcut = CType(resources.GetObject("MenuItem1.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItem1.ShowShortcut = CType(resources.GetObject("MenuItem1.ShowShortcut"), Boolean)
        Me.MenuItem1.Text = resources.GetString("MenuItem1.Text")
        Me.MenuItem1.Visible = CType(resources.GetObject("MenuItem1.Visible"), Boolean)
        '
        'MenuItemAddCounter
        '
        Me.MenuItemAddCounter.Enabled = CType(resources.GetObject("MenuItemAddCounter.Enabled"), Boolean)
        Me.MenuItemAddCounter.Index = 6
        Me.MenuItemAddCounter.Shortcut = CType(resources.GetObject("MenuItemAddCounter.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemAddCounter.ShowShortcut = CType(resources.GetObject("MenuItemAddCounter.ShowShortcut"), Boolean)
        Me.MenuItemAddCounter.Text = resources.GetString("MenuItemAddCounter.Text")
        Me.MenuItemAddCounter.Visible = CType(resources.GetObject("MenuItemAddCounter.Visible"), Boolean)
        '
        'MenuItem25
        '
        Me.MenuItem25.Enabled = CType(resources.GetObject("MenuItem25.Enabled"), Boolean)
        Me.MenuItem25.Index = 6
        Me.MenuItem25.Shortcut = CType(resources.GetObject("MenuItem25.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItem25.ShowShortcut = CType(resources.GetObject("MenuItem25.ShowShortcut"), Boolean)
        Me.MenuItem25.Text = resources.GetString("MenuItem25.Text")
        Me.MenuItem25.Visible = CType(resources.GetObject("MenuItem25.Visible"), Boolean)
        '
        'MenuItemUndo
        '
        Me.MenuItemUndo.Enabled = CType(resources.GetObject("MenuItemUndo.Enabled"), Boolean)
        Me.MenuItemUndo.Index = 7
        Me.MenuItemUndo.Shortcut = CType(resources.GetObject("MenuItemUndo.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemUndo.ShowShortcut = CType(resources.GetObject("MenuItemUndo.ShowShortcut"), Boolean)
        Me.MenuItemUndo.Text = resources.GetString("MenuItemUndo.Text")
        Me.MenuItemUndo.Visible = CType(resources.GetObject("MenuItemUndo.Visible"), Boolean)
        '
        'MenuItemCut
        '
        Me.MenuItemCut.Enabled = CType(resources.GetObject("MenuItemCut.Enabled"), Boolean)
        Me.MenuItemCut.Index = 8
        Me.MenuItemCut.Shortcut = CType(resources.GetObject("MenuItemCut.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemCut.ShowShortcut = CType(resources.GetObject("MenuItemCut.ShowShortcut"), Boolean)
        Me.MenuItemCut.Text = resources.GetString("MenuItemCut.Text")
        Me.MenuItemCut.Visible = CType(resources.GetObject("MenuItemCut.Visible"), Boolean)
        '
        'MenuItemCopy
        '
        Me.MenuItemCopy.Enabled = CType(resources.GetObject("MenuItemCopy.Enabled"), Boolean)
        Me.MenuItemCopy.Index = 9
        Me.MenuItemCopy.Shortcut = CType(resources.GetObject("MenuItemCopy.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemCopy.ShowShortcut = CType(resources.GetObject("MenuItemCopy.ShowShortcut"), Boolean)
        Me.MenuItemCopy.Text = resources.GetString("MenuItemCopy.Text")
        Me.MenuItemCopy.Visible = CType(resources.GetObject("MenuItemCopy.Visible"), Boolean)
        '
        'MenuItemPaste
        '
        Me.MenuItemPaste.Enabled = CType(resources.GetObject("MenuItemPaste.Enabled"), Boolean)
        Me.MenuItemPaste.Index = 10
        Me.MenuItemPaste.Shortcut = CType(resources.GetObject("MenuItemPaste.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemPaste.ShowShortcut = CType(resources.GetObject("MenuItemPaste.ShowShortcut"), Boolean)
        Me.MenuItemPaste.Text = resources.GetString("MenuItemPaste.Text")
        Me.MenuItemPaste.Visible = CType(resources.GetObject("MenuItemPaste.Visible"), Boolean)
        '
        'MenuItemDelete
        '
        Me.MenuItemDelete.Enabled = CType(resources.GetObject("MenuItemDelete.Enabled"), Boolean)
        Me.MenuItemDelete.Index = 11
        Me.MenuItemDelete.Shortcut = CType(resources.GetObject("MenuItemDelete.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemDelete.ShowShortcut = CType(resources.GetObject("MenuItemDelete.ShowShortcut"), Boolean)
        Me.MenuItemDelete.Text = resources.GetString("MenuItemDelete.Text")
        Me.MenuItemDelete.Visible = CType(resources.GetObject("MenuItemDelete.Visible"), Boolean)
        '
        'MenuItem18
        '
        Me.MenuItem18.Enabled = CType(resources.GetObject("MenuItem18.Enabled"), Boolean)
        Me.MenuItem18.Index = 12
        Me.MenuItem18.Shortcut = CType(resources.GetObject("MenuItem18.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItem18.ShowShortcut = CType(resources.GetObject("MenuItem18.ShowShortcut"), Boolean)
        Me.MenuItem18.Text = resources.GetString("MenuItem18.Text")
        Me.MenuItem18.Visible = CType(resources.GetObject("MenuItem18.Visible"), Boolean)
        '
        'MenuItemSelectAll
        '
        Me.MenuItemSelectAll.Enabled = CType(resources.GetObject("MenuItemSelectAll.Enabled"), Boolean)
        Me.MenuItemSelectAll.Index = 13
        Me.MenuItemSelectAll.Shortcut = CType(resources.GetObject("MenuItemSelectAll.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemSelectAll.ShowShortcut = CType(resources.GetObject("MenuItemSelectAll.ShowShortcut"), Boolean)
        Me.MenuItemSelectAll.Text = resources.GetString("MenuItemSelectAll.Text")
        Me.MenuItemSelectAll.Visible = CType(resources.GetObject("MenuItemSelectAll.Visible"), Boolean)
        '
        'MenuItem31
        '
        Me.MenuItem31.Enabled = CType(resources.GetObject("MenuItem31.Enabled"), Boolean)
        Me.MenuItem31.Index = 14
        Me.MenuItem31.Shortcut = CType(resources.GetObject("MenuItem31.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItem31.ShowShortcut = CType(resources.GetObject("MenuItem31.ShowShortcut"), Boolean)
        Me.MenuItem31.Text = resources.GetString("MenuItem31.Text")
        Me.MenuItem31.Visible = CType(resources.GetObject("MenuItem31.Visible"), Boolean)
        '
        'MenuItemAlign
        '
        Me.MenuItemAlign.Enabled = CType(resources.GetObject("MenuItemAlign.Enabled"), Boolean)
        Me.MenuItemAlign.Index = 15
        Me.MenuItemAlign.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemAlignLeft, Me.MenuItemAlignRight, Me.MenuItemAlignTop, Me.MenuItemAlignBottom})
        Me.MenuItemAlign.Shortcut = CType(resources.GetObject("MenuItemAlign.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemAlign.ShowShortcut = CType(resources.GetObject("MenuItemAlign.ShowShortcut"), Boolean)
        Me.MenuItemAlign.Text = resources.GetString("MenuItemAlign.Text")
        Me.MenuItemAlign.Visible = CType(resources.GetObject("MenuItemAlign.Visible"), Boolean)
        '
        'MenuItemAlignLeft
        '
        Me.MenuItemAlignLeft.Enabled = CType(resources.GetObject("MenuItemAlignLeft.Enabled"), Boolean)
        Me.MenuItemAlignLeft.Index = 0
        Me.MenuItemAlignLeft.Shortcut = CType(resources.GetObject("MenuItemAlignLeft.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemAlignLeft.ShowShortcut = CType(resources.GetObject("MenuItemAlignLeft.ShowShortcut"), Boolean)
        Me.MenuItemAlignLeft.Text = resources.GetString("MenuItemAlignLeft.Text")
        Me.MenuItemAlignLeft.Visible = CType(resources.GetObject("MenuItemAlignLeft.Visible"), Boolean)
        '
        'MenuItemAlignRight
        '
        Me.MenuItemAlignRight.Enabled = CType(resources.GetObject("MenuItemAlignRight.Enabled"), Boolean)
        Me.MenuItemAlignRight.Index = 1
        Me.MenuItemAlignRight.Shortcut = CType(resources.GetObject("MenuItemAlignRight.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemAlignRight.ShowShortcut = CType(resources.GetObject("MenuItemAlignRight.ShowShortcut"), Boolean)
        Me.MenuItemAlignRight.Text = resources.GetString("MenuItemAlignRight.Text")
        Me.MenuItemAlignRight.Visible = CType(resources.GetObject("MenuItemAlignRight.Visible"), Boolean)
        '
        'MenuItemAlignTop
        '
        Me.MenuItemAlignTop.Enabled = CType(resources.GetObject("MenuItemAlignTop.Enabled"), Boolean)
        Me.MenuItemAlignTop.Index = 2
        Me.MenuItemAlignTop.Shortcut = CType(resources.GetObject("MenuItemAlignTop.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemAlignTop.ShowShortcut = CType(resources.GetObject("MenuItemAlignTop.ShowShortcut"), Boolean)
        Me.MenuItemAlignTop.Text = resources.GetString("MenuItemAlignTop.Text")
        Me.MenuItemAlignTop.Visible = CType(resources.GetObject("MenuItemAlignTop.Visible"), Boolean)
        '
        'MenuItemAlignBottom
        '
        Me.MenuItemAlignBottom.Enabled = CType(resources.GetObject("MenuItemAlignBottom.Enabled"), Boolean)
        Me.MenuItemAlignBottom.Index = 3
        Me.MenuItemAlignBottom.Shortcut = CType(resources.GetObject("MenuItemAlignBottom.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemAlignBottom.ShowShortcut = CType(resources.GetObject("MenuItemAlignBottom.ShowShortcut"), Boolean)
        Me.MenuItemAlignBottom.Text = resources.GetString("MenuItemAlignBottom.Text")
        Me.MenuItemAlignBottom.Visible = CType(resources.GetObject("MenuItemAlignBottom.Visible"), Boolean)
        '
        'MenuItemEnlarge
        '
        Me.MenuItemEnlarge.Enabled = CType(resources.GetObject("MenuItemEnlarge.Enabled"), Boolean)
        Me.MenuItemEnlarge.Index = 16
        Me.MenuItemEnlarge.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemEnlargeLeft, Me.MenuItemEnlargeRight, Me.MenuItemEnlargeTop, Me.MenuItemEnlargeBottom})
        Me.MenuItemEnlarge.Shortcut = CType(resources.GetObject("MenuItemEnlarge.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemEnlarge.ShowShortcut = CType(resources.GetObject("MenuItemEnlarge.ShowShortcut"), Boolean)
        Me.MenuItemEnlarge.Text = resources.GetString("MenuItemEnlarge.Text")
        Me.MenuItemEnlarge.Visible = CType(resources.GetObject("MenuItemEnlarge.Visible"), Boolean)
        '
        'MenuItemEnlargeLeft
        '
        Me.MenuItemEnlargeLeft.Enabled = CType(resources.GetObject("MenuItemEnlargeLeft.Enabled"), Boolean)
        Me.MenuItemEnlargeLeft.Index = 0
        Me.MenuItemEnlargeLeft.Shortcut = CType(resources.GetObject("MenuItemEnlargeLeft.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemEnlargeLeft.ShowShortcut = CType(resources.GetObject("MenuItemEnlargeLeft.ShowShortcut"), Boolean)
        Me.MenuItemEnlargeLeft.Text = resources.GetString("MenuItemEnlargeLeft.Text")
        Me.MenuItemEnlargeLeft.Visible = CType(resources.GetObject("MenuItemEnlargeLeft.Visible"), Boolean)
        '
        'MenuItemEnlargeRight
        '
        Me.MenuItemEnlargeRight.Enabled = CType(resources.GetObject("MenuItemEnlargeRight.Enabled"), Boolean)
        Me.MenuItemEnlargeRight.Index = 1
        Me.MenuItemEnlargeRight.Shortcut = CType(resources.GetObject("MenuItemEnlargeRight.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemEnlargeRight.ShowShortcut = CType(resources.GetObject("MenuItemEnlargeRight.ShowShortcut"), Boolean)
        Me.MenuItemEnlargeRight.Text = resources.GetString("MenuItemEnlargeRight.Text")
        Me.MenuItemEnlargeRight.Visible = CType(resources.GetObject("MenuItemEnlargeRight.Visible"), Boolean)
        '
        'MenuItemEnlargeTop
        '
        Me.MenuItemEnlargeTop.Enabled = CType(resources.GetObject("MenuItemEnlargeTop.Enabled"), Boolean)
        Me.MenuItemEnlargeTop.Index = 2
        Me.MenuItemEnlargeTop.Shortcut = CType(resources.GetObject("MenuItemEnlargeTop.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemEnlargeTop.ShowShortcut = CType(resources.GetObject("MenuItemEnlargeTop.ShowShortcut"), Boolean)
        Me.MenuItemEnlargeTop.Text = resources.GetString("MenuItemEnlargeTop.Text")
        Me.MenuItemEnlargeTop.Visible = CType(resources.GetObject("MenuItemEnlargeTop.Visible"), Boolean)
        '
        'MenuItemEnlargeBottom
        '
        Me.MenuItemEnlargeBottom.Enabled = CType(resources.GetObject("MenuItemEnlargeBottom.Enabled"), Boolean)
        Me.MenuItemEnlargeBottom.Index = 3
        Me.MenuItemEnlargeBottom.Shortcut = CType(resources.GetObject("MenuItemEnlargeBottom.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemEnlargeBottom.ShowShortcut = CType(resources.GetObject("MenuItemEnlargeBottom.ShowShortcut"), Boolean)
        Me.MenuItemEnlargeBottom.Text = resources.GetString("MenuItemEnlargeBottom.Text")
        Me.MenuItemEnlargeBottom.Visible = CType(resources.GetObject("MenuItemEnlargeBottom.Visible"), Boolean)
        '
        'MenuItem33
        '
        Me.MenuItem33.Enabled = CType(resources.GetObject("MenuItem33.Enabled"), Boolean)
        Me.MenuItem33.Index = 17
        Me.MenuItem33.Shortcut = CType(resources.GetObject("MenuItem33.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItem33.ShowShortcut = CType(resources.GetObject("MenuItem33.ShowShortcut"), Boolean)
        Me.MenuItem33.Text = resources.GetString("MenuItem33.Text")
        Me.MenuItem33.Visible = CType(resources.GetObject("MenuItem33.Visible"), Boolean)
        '
        'MenuItemPreferences
        '
        Me.MenuItemPreferences.Enabled = CType(resources.GetObject("MenuItemPreferences.Enabled"), Boolean)
        Me.MenuItemPreferences.Index = 18
        Me.MenuItemPreferences.Shortcut = CType(resources.GetObject("MenuItemPreferences.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemPreferences.ShowShortcut = CType(resources.GetObject("MenuItemPreferences.ShowShortcut"), Boolean)
        Me.MenuItemPreferences.Text = resources.GetString("MenuItemPreferences.Text")
        Me.MenuItemPreferences.Visible = CType(resources.GetObject("MenuItemPreferences.Visible"), Boolean)
        '
        'MenuItem4
        '
        Me.MenuItem4.Enabled = CType(resources.GetObject("MenuItem4.Enabled"), Boolean)
        Me.MenuItem4.Index = 19
        Me.MenuItem4.Shortcut = CType(resources.GetObject("MenuItem4.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItem4.ShowShortcut = CType(resources.GetObject("MenuItem4.ShowShortcut"), Boolean)
        Me.MenuItem4.Text = resources.GetString("MenuItem4.Text")
        Me.MenuItem4.Visible = CType(resources.GetObject("MenuItem4.Visible"), Boolean)
        '
        'MenuItemHome
        '
        Me.MenuItemHome.Enabled = CType(resources.GetObject("MenuItemHome.Enabled"), Boolean)
        Me.MenuItemHome.Index = 20
        Me.MenuItemHome.Shortcut = CType(resources.GetObject("MenuItemHome.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemHome.ShowShortcut = CType(resources.GetObject("MenuItemHome.ShowShortcut"), Boolean)
        Me.MenuItemHome.Text = resources.GetString("MenuItemHome.Text")
        Me.MenuItemHome.Visible = CType(resources.GetObject("MenuItemHome.Visible"), Boolean)
        '
        'MenuItemBack
        '
        Me.MenuItemBack.Enabled = CType(resources.GetObject("MenuItemBack.Enabled"), Boolean)
        Me.MenuItemBack.Index = 21
        Me.MenuItemBack.Shortcut = CType(resources.GetObject("MenuItemBack.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemBack.ShowShortcut = CType(resources.GetObject("MenuItemBack.ShowShortcut"), Boolean)
        Me.MenuItemBack.Text = resources.GetString("MenuItemBack.Text")
        Me.MenuItemBack.Visible = CType(resources.GetObject("MenuItemBack.Visible"), Boolean)
        '
        'MenuItemRefresh
        '
        Me.MenuItemRefresh.Enabled = CType(resources.GetObject("MenuItemRefresh.Enabled"), Boolean)
        Me.MenuItemRefresh.Index = 22
        Me.MenuItemRefresh.Shortcut = CType(resources.GetObject("MenuItemRefresh.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemRefresh.ShowShortcut = CType(resources.GetObject("MenuItemRefresh.ShowShortcut"), Boolean)
        Me.MenuItemRefresh.Text = resources.GetString("MenuItemRefresh.Text")
        Me.MenuItemRefresh.Visible = CType(resources.GetObject("MenuItemRefresh.Visible"), Boolean)
        '
        'MenuItem5
        '
        Me.MenuItem5.Enabled = CType(resources.GetObject("MenuItem5.Enabled"), Boolean)
        Me.MenuItem5.Index = 23
        Me.MenuItem5.Shortcut = CType(resources.GetObject("MenuItem5.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItem5.ShowShortcut = CType(resources.GetObject("MenuItem5.ShowShortcut"), Boolean)
        Me.MenuItem5.Text = resources.GetString("MenuItem5.Text")
        Me.MenuItem5.Visible = CType(resources.GetObject("MenuItem5.Visible"), Boolean)
        '
        'MenuItemProjectProperties
        '
        Me.MenuItemProjectProperties.Enabled = CType(resources.GetObject("MenuItemProjectProperties.Enabled"), Boolean)
        Me.MenuItemProjectProperties.Index = 24
        Me.MenuItemProjectProperties.Shortcut = CType(resources.GetObject("MenuItemProjectProperties.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemProjectProperties.ShowShortcut = CType(resources.GetObject("MenuItemProjectProperties.ShowShortcut"), Boolean)
        Me.MenuItemProjectProperties.Text = resources.GetString("MenuItemProjectProperties.Text")
        Me.MenuItemProjectProperties.Visible = CType(resources.GetObject("MenuItemProjectProperties.Visible"), Boolean)
        '
        'MenuItemPageProperties
        '
        Me.MenuItemPageProperties.Enabled = CType(resources.GetObject("MenuItemPageProperties.Enabled"), Boolean)
        Me.MenuItemPageProperties.Index = 25
        Me.MenuItemPageProperties.Shortcut = CType(resources.GetObject("MenuItemPageProperties.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemPageProperties.ShowShortcut = CType(resources.GetObject("MenuItemPageProperties.ShowShortcut"), Boolean)
        Me.MenuItemPageProperties.Text = resources.GetString("MenuItemPageProperties.Text")
        Me.MenuItemPageProperties.Visible = CType(resources.GetObject("MenuItemPageProperties.Visible"), Boolean)
        '
        'MenuItemProperties
        '
        Me.MenuItemProperties.Enabled = CType(resources.GetObject("MenuItemProperties.Enabled"), Boolean)
        Me.MenuItemProperties.Index = 26
        Me.MenuItemProperties.Shortcut = CType(resources.GetObject("MenuItemProperties.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemProperties.ShowShortcut = CType(resources.GetObject("MenuItemProperties.ShowShortcut"), Boolean)
        Me.MenuItemProperties.Text = resources.GetString("MenuItemProperties.Text")
        Me.MenuItemProperties.Visible = CType(resources.GetObject("MenuItemProperties.Visible"), Boolean)
        '
        'MenuItemLink
        '
        Me.MenuItemLink.Enabled = CType(resources.GetObject("MenuItemLink.Enabled"), Boolean)
        Me.MenuItemLink.Index = 0
        Me.MenuItemLink.Shortcut = CType(resources.GetObject("MenuItemLink.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItemLink.ShowShortcut = CType(resources.GetObject("MenuItemLink.ShowShortcut"), Boolean)
        Me.MenuItemLink.Text = resources.GetString("MenuItemLink.Text")
        Me.MenuItemLink.Visible = CType(resources.GetObject("MenuItemLink.Visible"), Boolean)
        '
        'ImageList
        '
        Me.ImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList.ImageSize = CType(resources.GetObject("ImageList.ImageSize"), System.Drawing.Size)
        Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'MenuItem2
        '
        Me.MenuItem2.Enabled = CType(resources.GetObject("MenuItem2.Enabled"), Boolean)
        Me.MenuItem2.Index = 1
        Me.MenuItem2.Shortcut = CType(resources.GetObject("MenuItem2.Shortcut"), System.Windows.Forms.Shortcut)
        Me.MenuItem2.ShowShortcut = CType(resources.GetObject("MenuItem2.ShowShortcut"), Boolean)
        Me.MenuItem2.Text = resources.GetString("MenuItem2.Text")
        Me.MenuItem2.Visible = CType(resources.GetObject("MenuItem2.Visible"), Boolean)
        '
        'FormDocument
        '
        Me.AccessibleDescription = CType(resources.GetObject("$this.AccessibleDescription"), String)
        Me.AccessibleName = CType(resources.GetObject("$this.AccessibleName"), String)
        Me.AllowDrop = True
        Me.Anchor = CType(resources.GetObject("$this.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.AutoScaleBaseSize = CType(resources.GetObject("$this.AutoScaleBaseSize"), System.Drawing.Size)
        Me.AutoScroll = CType(resources.GetObject("$this.AutoScroll"), Boolean)
        Me.AutoScrollMargin = CType(resources.GetObject("$this.AutoScrollMargin"), System.Drawing.Size)
        Me.AutoScrollMinSize = CType(resources.GetObject("$this.AutoScrollMinSize"), System.Drawing.Size)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = CType(resources.GetObject("$this.ClientSize"), System.Drawing.Size)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.tabControl1})
        Me.Dock = CType(resources.GetObject("$this.Dock"), System.Windows.Forms.DockStyle)
        Me.Enabled = CType(resources.GetObject("$this.Enabled"), Boolean)
        Me.Font = CType(resources.GetObject("$this.Font"), System.Drawing.Font)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ImeMode = CType(resources.GetObject("$this.ImeMode"), System.Windows.Forms.ImeMode)
        Me.KeyPreview = True
        Me.Location = CType(resources.GetObject("$this.Location"), System.Drawing.Point)
        Me.MaximumSize = CType(resources.GetObject("$this.MaximumSize"), System.Drawing.Size)
        Me.MinimumSize = CType(resources.GetObject("$this.MinimumSize"), System.Drawing.Size)
        Me.Name = "FormDocument"
        Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.StartPosition = CType(resources.GetObject("$this.StartPosition"), System.Windows.Forms.FormStartPosition)
        Me.Text = resources.GetString("$this.Text")
        Me.Visible = CType(resources.GetObject("$this.Visible"), Boolean)
        Me.tabControl1.ResumeLayout(False)
        Me.tabEdit.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
