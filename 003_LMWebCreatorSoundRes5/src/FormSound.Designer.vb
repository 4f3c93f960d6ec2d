Partial Class FormSound
#Region "Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblSize As System.Windows.Forms.Label
    Friend WithEvents LmTabAction As LMWebCreatorKernelRes5.LMTabAction
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ImageUtilList As System.Windows.Forms.ImageList
    Friend WithEvents txtFilename As LMUtilRes5.LMPathBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ButOk As System.Windows.Forms.Button
    Friend WithEvents ButCancel As System.Windows.Forms.Button
    Friend WithEvents TabGeneral As System.Windows.Forms.TabPage
    Friend WithEvents TabAction As System.Windows.Forms.TabPage
    Friend WithEvents ButHelp As System.Windows.Forms.Button
    Friend WithEvents TabLink As System.Windows.Forms.TabPage
    Friend WithEvents butFNSelUp As System.Windows.Forms.Button
    Friend WithEvents LmTabBranch1 As LMWebCreatorKernelRes5.LMTabBranch
    Friend WithEvents LmTabGeneral1 As LMWebCreatorKernelRes5.LMTabGeneral
    Friend WithEvents lblNloops1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents lblNloops2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents txtNLoop As System.Windows.Forms.TextBox
    Friend WithEvents LmShadowLine1 As LMUtilRes5.LMShadowLine
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents butPlay As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents butStop As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSelFromLib As System.Windows.Forms.Button
    Friend WithEvents chkLoop As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox13 As System.Windows.Forms.GroupBox
    Friend WithEvents TabSound As System.Windows.Forms.TabPage
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabGeneral = New System.Windows.Forms.TabPage()
        Me.LmTabGeneral1 = New LMWebCreatorKernelRes5.LMTabGeneral()
        Me.TabSound = New System.Windows.Forms.TabPage()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.LmShadowLine1 = New LMUtilRes5.LMShadowLine()
        Me.GroupBox13 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtFilename = New LMUtilRes5.LMPathBox()
        Me.butFNSelUp = New System.Windows.Forms.Button()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.btnSelFromLib = New System.Windows.Forms.Button()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkLoop = New System.Windows.Forms.CheckBox()
        Me.lblNloops1 = New System.Windows.Forms.Label()
        Me.txtNLoop = New System.Windows.Forms.TextBox()
        Me.lblNloops2 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.butPlay = New System.Windows.Forms.Button()
        Me.butStop = New System.Windows.Forms.Button()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblTime = New System.Windows.Forms.Label()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblSize = New System.Windows.Forms.Label()
        Me.TabAction = New System.Windows.Forms.TabPage()
        Me.LmTabAction = New LMWebCreatorKernelRes5.LMTabAction()
        Me.TabLink = New System.Windows.Forms.TabPage()
        Me.LmTabBranch1 = New LMWebCreatorKernelRes5.LMTabBranch()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ButOk = New System.Windows.Forms.Button()
        Me.ButCancel = New System.Windows.Forms.Button()
        Me.ButHelp = New System.Windows.Forms.Button()
        Me.ImageUtilList = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        'TabControl1
        Me.TabControl1.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabGeneral, Me.TabSound, Me.TabAction, Me.TabLink})
        Me.TabControl1.Location = New System.Drawing.Point(8, 8)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Size = New System.Drawing.Size(464, 370)
        'TabGeneral
        Me.TabGeneral.Controls.AddRange(New System.Windows.Forms.Control() {Me.LmTabGeneral1})
        Me.TabGeneral.Name = "TabGeneral"
        Me.TabGeneral.Text = "General"
        'LmTabGeneral1
        Me.LmTabGeneral1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LmTabGeneral1.Name = "LmTabGeneral1"
        'TabSound
        Me.TabSound.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label35, Me.LmShadowLine1, Me.GroupBox13, Me.GroupBox8, Me.GroupBox4, Me.GroupBox7})
        Me.TabSound.Name = "TabSound"
        Me.TabSound.Text = "Sound"
        'Label35
        Me.Label35.Location = New System.Drawing.Point(8, 6)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(436, 16)
        Me.Label35.Text = "Choose the sound played with the page."
        'LmShadowLine1
        Me.LmShadowLine1.Location = New System.Drawing.Point(8, 24)
        Me.LmShadowLine1.Name = "LmShadowLine1"
        Me.LmShadowLine1.Size = New System.Drawing.Size(436, 4)
        'GroupBox13
        Me.GroupBox13.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.txtFilename, Me.butFNSelUp})
        Me.GroupBox13.Location = New System.Drawing.Point(6, 32)
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Size = New System.Drawing.Size(444, 56)
        Me.GroupBox13.Text = "Sound file"
        'Label1
        Me.Label1.Location = New System.Drawing.Point(10, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 16)
        Me.Label1.Text = "File:"
        'txtFilename
        Me.txtFilename.Location = New System.Drawing.Point(50, 22)
        Me.txtFilename.Name = "txtFilename"
        Me.txtFilename.Size = New System.Drawing.Size(290, 20)
        'butFNSelUp
        Me.butFNSelUp.Location = New System.Drawing.Point(346, 20)
        Me.butFNSelUp.Name = "butFNSelUp"
        Me.butFNSelUp.Size = New System.Drawing.Size(90, 24)
        Me.butFNSelUp.Text = "Browse..."
        'GroupBox8
        Me.GroupBox8.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label10, Me.btnSelFromLib})
        Me.GroupBox8.Location = New System.Drawing.Point(6, 92)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(444, 48)
        Me.GroupBox8.Text = "Library"
        'Label10
        Me.Label10.Location = New System.Drawing.Point(10, 22)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(300, 16)
        Me.Label10.Text = "Or choose a sound from the library:"
        'btnSelFromLib
        Me.btnSelFromLib.Location = New System.Drawing.Point(346, 16)
        Me.btnSelFromLib.Name = "btnSelFromLib"
        Me.btnSelFromLib.Size = New System.Drawing.Size(90, 24)
        Me.btnSelFromLib.Text = "Library..."
        'GroupBox4
        Me.GroupBox4.Controls.AddRange(New System.Windows.Forms.Control() {Me.GroupBox1, Me.GroupBox3})
        Me.GroupBox4.Location = New System.Drawing.Point(6, 144)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(444, 96)
        Me.GroupBox4.Text = "Options"
        'GroupBox1
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkLoop, Me.lblNloops1, Me.txtNLoop, Me.lblNloops2, Me.Label40})
        Me.GroupBox1.Location = New System.Drawing.Point(8, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(250, 72)
        Me.GroupBox1.Text = "Loop"
        'chkLoop
        Me.chkLoop.Location = New System.Drawing.Point(10, 16)
        Me.chkLoop.Name = "chkLoop"
        Me.chkLoop.Size = New System.Drawing.Size(80, 22)
        Me.chkLoop.Text = "Loop"
        'lblNloops1
        Me.lblNloops1.Location = New System.Drawing.Point(10, 44)
        Me.lblNloops1.Name = "lblNloops1"
        Me.lblNloops1.Size = New System.Drawing.Size(36, 16)
        Me.lblNloops1.Text = "Play"
        'txtNLoop
        Me.txtNLoop.Location = New System.Drawing.Point(48, 42)
        Me.txtNLoop.Name = "txtNLoop"
        Me.txtNLoop.Size = New System.Drawing.Size(56, 20)
        Me.txtNLoop.Text = "1"
        'lblNloops2
        Me.lblNloops2.Location = New System.Drawing.Point(108, 44)
        Me.lblNloops2.Name = "lblNloops2"
        Me.lblNloops2.Size = New System.Drawing.Size(40, 16)
        Me.lblNloops2.Text = "times"
        'Label40
        Me.Label40.Location = New System.Drawing.Point(150, 44)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(90, 16)
        Me.Label40.Text = "(1 - 10000)"
        'GroupBox3
        Me.GroupBox3.Controls.AddRange(New System.Windows.Forms.Control() {Me.butPlay, Me.butStop})
        Me.GroupBox3.Location = New System.Drawing.Point(266, 16)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(170, 72)
        Me.GroupBox3.Text = "Listen"
        'butPlay
        Me.butPlay.Location = New System.Drawing.Point(8, 24)
        Me.butPlay.Name = "butPlay"
        Me.butPlay.Size = New System.Drawing.Size(74, 26)
        Me.butPlay.Text = "Play"
        'butStop
        Me.butStop.Location = New System.Drawing.Point(88, 24)
        Me.butStop.Name = "butStop"
        Me.butStop.Size = New System.Drawing.Size(74, 26)
        Me.butStop.Text = "Stop"
        'GroupBox7
        Me.GroupBox7.Controls.AddRange(New System.Windows.Forms.Control() {Me.GroupBox5, Me.GroupBox6})
        Me.GroupBox7.Location = New System.Drawing.Point(6, 244)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(444, 70)
        Me.GroupBox7.Text = "Information"
        'GroupBox5
        Me.GroupBox5.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label4, Me.lblTime})
        Me.GroupBox5.Location = New System.Drawing.Point(8, 16)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(210, 46)
        Me.GroupBox5.Text = "Download time"
        'Label4
        Me.Label4.Location = New System.Drawing.Point(10, 20)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(50, 16)
        Me.Label4.Text = "Time:"
        'lblTime
        Me.lblTime.Location = New System.Drawing.Point(60, 20)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(140, 16)
        'GroupBox6
        Me.GroupBox6.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label6, Me.lblSize})
        Me.GroupBox6.Location = New System.Drawing.Point(226, 16)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(210, 46)
        Me.GroupBox6.Text = "File size"
        'Label6
        Me.Label6.Location = New System.Drawing.Point(10, 20)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(50, 16)
        Me.Label6.Text = "Size:"
        'lblSize
        Me.lblSize.Location = New System.Drawing.Point(60, 20)
        Me.lblSize.Name = "lblSize"
        Me.lblSize.Size = New System.Drawing.Size(140, 16)
        'TabAction
        Me.TabAction.Controls.AddRange(New System.Windows.Forms.Control() {Me.LmTabAction})
        Me.TabAction.Name = "TabAction"
        Me.TabAction.Text = "Action"
        'LmTabAction
        Me.LmTabAction.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LmTabAction.Name = "LmTabAction"
        'TabLink
        Me.TabLink.Controls.AddRange(New System.Windows.Forms.Control() {Me.LmTabBranch1})
        Me.TabLink.Name = "TabLink"
        Me.TabLink.Text = "Link"
        'LmTabBranch1
        Me.LmTabBranch1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LmTabBranch1.Name = "LmTabBranch1"
        'Panel1
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.ButOk, Me.ButCancel, Me.ButHelp})
        Me.Panel1.Location = New System.Drawing.Point(0, 382)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(480, 40)
        'ButOk
        Me.ButOk.Location = New System.Drawing.Point(218, 8)
        Me.ButOk.Name = "ButOk"
        Me.ButOk.Size = New System.Drawing.Size(80, 26)
        Me.ButOk.Text = "OK"
        Me.ButOk.DialogResult = System.Windows.Forms.DialogResult.OK
        'ButCancel
        Me.ButCancel.Location = New System.Drawing.Point(304, 8)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(80, 26)
        Me.ButCancel.Text = "Cancel"
        Me.ButCancel.CausesValidation = False
        Me.ButCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        'ButHelp
        Me.ButHelp.Location = New System.Drawing.Point(390, 8)
        Me.ButHelp.Name = "ButHelp"
        Me.ButHelp.Size = New System.Drawing.Size(80, 26)
        Me.ButHelp.Text = "Help"
        'FormSound
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabControl1, Me.Panel1})
        Me.AcceptButton = Me.ButOk
        Me.CancelButton = Me.ButCancel
        Me.ClientSize = New System.Drawing.Size(480, 422)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Sound properties"
        Me.Name = "FormSound"
        Me.ResumeLayout(False)
    End Sub
#End Region
End Class
