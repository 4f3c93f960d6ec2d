Partial Class FormToolObjects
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents PanelBack As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ButDown As System.Windows.Forms.Button
    Friend WithEvents ButUp As System.Windows.Forms.Button
    Friend WithEvents TabPages As System.Windows.Forms.TabPage
    Friend WithEvents ListBoxObjects As LMWebCreatorKernelRes5.LMCheckedListBox
    Friend WithEvents PanelListbox As System.Windows.Forms.Panel
    Friend WithEvents TabElements As System.Windows.Forms.TabPage
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents ListBoxPages As System.Windows.Forms.ListBox
    Friend WithEvents ImageUtilList As System.Windows.Forms.ImageList
    Friend WithEvents Panel1 As System.Windows.Forms.Panel

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PanelBack = New System.Windows.Forms.Panel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPages = New System.Windows.Forms.TabPage()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.ListBoxPages = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabElements = New System.Windows.Forms.TabPage()
        Me.PanelListbox = New System.Windows.Forms.Panel()
        Me.ListBoxObjects = New LMWebCreatorKernelRes5.LMCheckedListBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ButUp = New System.Windows.Forms.Button()
        Me.ButDown = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ImageUtilList = New System.Windows.Forms.ImageList(Me.components)
        '
        'PanelBack
        '
        Me.PanelBack.Controls.Add(Me.TabControl1)
        Me.PanelBack.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBack.Name = "PanelBack"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabPages, Me.TabElements})
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Name = "TabControl1"
        '
        'TabPages
        '
        Me.TabPages.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel3, Me.Label1})
        Me.TabPages.Name = "TabPages"
        Me.TabPages.Text = "Pages"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.ListBoxPages)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Name = "Panel3"
        '
        'ListBoxPages
        '
        Me.ListBoxPages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListBoxPages.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ListBoxPages.IntegralHeight = False
        Me.ListBoxPages.ItemHeight = 50
        Me.ListBoxPages.Name = "ListBoxPages"
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(200, 20)
        Me.Label1.Text = "Pages of the project:"
        '
        'TabElements
        '
        Me.TabElements.Controls.AddRange(New System.Windows.Forms.Control() {Me.PanelListbox, Me.Panel1, Me.Label2})
        Me.TabElements.Name = "TabElements"
        Me.TabElements.Text = "Elements"
        '
        'PanelListbox
        '
        Me.PanelListbox.Controls.Add(Me.ListBoxObjects)
        Me.PanelListbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelListbox.Name = "PanelListbox"
        '
        'ListBoxObjects
        '
        Me.ListBoxObjects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListBoxObjects.IntegralHeight = False
        Me.ListBoxObjects.ItemHeight = 18
        Me.ListBoxObjects.Name = "ListBoxObjects"
        '
        'Panel1
        '
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.ButUp, Me.ButDown})
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(200, 30)
        '
        'ButUp
        '
        Me.ButUp.Location = New System.Drawing.Point(4, 4)
        Me.ButUp.Name = "ButUp"
        Me.ButUp.Size = New System.Drawing.Size(60, 23)
        Me.ButUp.Text = "Up"
        '
        'ButDown
        '
        Me.ButDown.Location = New System.Drawing.Point(68, 4)
        Me.ButDown.Name = "ButDown"
        Me.ButDown.Size = New System.Drawing.Size(60, 23)
        Me.ButDown.Text = "Down"
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(200, 20)
        Me.Label2.Text = "Elements of the page:"
        '
        'ImageUtilList
        '
        Me.ImageUtilList.ImageSize = New System.Drawing.Size(16, 16)
        '
        'FormToolObjects
        '
        Me.ClientSize = New System.Drawing.Size(200, 400)
        Me.Controls.Add(Me.PanelBack)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "FormToolObjects"
        Me.ShowInTaskbar = False
    End Sub
End Class
