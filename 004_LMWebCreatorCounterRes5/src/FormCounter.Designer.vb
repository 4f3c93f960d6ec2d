Partial Class FormCounter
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
    Friend WithEvents TabGeneral As System.Windows.Forms.TabPage
    Friend WithEvents LmTabGeneral1 As LMWebCreatorKernelRes5.LMTabGeneral
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ButOk As System.Windows.Forms.Button
    Friend WithEvents ButCancel As System.Windows.Forms.Button
    Friend WithEvents ButHelp As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabGeneral = New System.Windows.Forms.TabPage()
        Me.LmTabGeneral1 = New LMWebCreatorKernelRes5.LMTabGeneral()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ButOk = New System.Windows.Forms.Button()
        Me.ButCancel = New System.Windows.Forms.Button()
        Me.ButHelp = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        'TabControl1
        Me.TabControl1.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabGeneral})
        Me.TabControl1.Location = New System.Drawing.Point(8, 8)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Size = New System.Drawing.Size(304, 230)
        'TabGeneral
        Me.TabGeneral.Controls.AddRange(New System.Windows.Forms.Control() {Me.LmTabGeneral1})
        Me.TabGeneral.Name = "TabGeneral"
        Me.TabGeneral.Text = "General"
        'LmTabGeneral1
        Me.LmTabGeneral1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LmTabGeneral1.Name = "LmTabGeneral1"
        'Panel1
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.ButOk, Me.ButCancel, Me.ButHelp})
        Me.Panel1.Location = New System.Drawing.Point(0, 242)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(320, 40)
        'ButOk
        Me.ButOk.Location = New System.Drawing.Point(58, 8)
        Me.ButOk.Name = "ButOk"
        Me.ButOk.Size = New System.Drawing.Size(80, 26)
        Me.ButOk.Text = "OK"
        Me.ButOk.DialogResult = System.Windows.Forms.DialogResult.OK
        'ButCancel
        Me.ButCancel.Location = New System.Drawing.Point(144, 8)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(80, 26)
        Me.ButCancel.Text = "Cancel"
        Me.ButCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        'ButHelp
        Me.ButHelp.Location = New System.Drawing.Point(230, 8)
        Me.ButHelp.Name = "ButHelp"
        Me.ButHelp.Size = New System.Drawing.Size(80, 26)
        Me.ButHelp.Text = "Help"
        'FormCounter
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabControl1, Me.Panel1})
        Me.AcceptButton = Me.ButOk
        Me.CancelButton = Me.ButCancel
        Me.ClientSize = New System.Drawing.Size(320, 282)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Counter properties"
        Me.Name = "FormCounter"
        Me.ResumeLayout(False)
    End Sub

End Class
