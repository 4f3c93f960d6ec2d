Partial Class FormAnim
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

    Private ToolTipManager As ToolTip

    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents TabLink1 As System.Windows.Forms.TabPage
    Friend WithEvents TabLink0 As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabLink As System.Windows.Forms.TabPage
    Friend WithEvents LmTabBranchTerminate As LMWebCreatorKernelRes5.LMTabBranch
    Friend WithEvents TabAction As System.Windows.Forms.TabPage
    Friend WithEvents LmTabBranchClick As LMWebCreatorKernelRes5.LMTabBranch
    Friend WithEvents ButHelp As System.Windows.Forms.Button
    Friend WithEvents TabGeneral As System.Windows.Forms.TabPage
    Friend WithEvents LmTabGeneral1 As LMWebCreatorKernelRes5.LMTabGeneral
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents GroupBox13 As System.Windows.Forms.GroupBox
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents LabelTechnologie As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents chkPreview As System.Windows.Forms.CheckBox
    Friend WithEvents RadioQuickTime As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioMicrosoft As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents chkLoop As System.Windows.Forms.CheckBox
    Friend WithEvents butStop As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents butPlay As System.Windows.Forms.Button
    Friend WithEvents lblSizeWithCompression As System.Windows.Forms.Label
    Friend WithEvents lblDownloadTime As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtNLoop As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ButCancel As System.Windows.Forms.Button
    Friend WithEvents lblNloops2 As System.Windows.Forms.Label
    Friend WithEvents lblSize As System.Windows.Forms.Label
    Friend WithEvents lblNloops1 As System.Windows.Forms.Label
    Friend WithEvents LabelRate As System.Windows.Forms.Label
    Friend WithEvents ButOk As System.Windows.Forms.Button
    Friend WithEvents txtImagesRate As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents butMoveDown As System.Windows.Forms.Button
    Friend WithEvents ImageUtilList As System.Windows.Forms.ImageList
    Friend WithEvents butMoveUp As System.Windows.Forms.Button
    Friend WithEvents btnSelFromLib As System.Windows.Forms.Button
    Friend WithEvents lbImages As System.Windows.Forms.ListBox
    Friend WithEvents butFNSelUp As System.Windows.Forms.Button
    Friend WithEvents butAddImage As System.Windows.Forms.Button
    Friend WithEvents LmTabAction As LMWebCreatorKernelRes5.LMTabAction
    Friend WithEvents TabAnim As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox12 As System.Windows.Forms.GroupBox
    Friend WithEvents panPreview As System.Windows.Forms.Panel
    Friend WithEvents chkAutoStart As System.Windows.Forms.CheckBox
    Friend WithEvents txtFilename As LMUtilRes5.LMPathBox
    Friend WithEvents chkControlBar As System.Windows.Forms.CheckBox
    Friend WithEvents radAnimSeries As System.Windows.Forms.RadioButton
    Friend WithEvents radAnimationVideo As System.Windows.Forms.RadioButton
    Friend WithEvents butDelImage As System.Windows.Forms.Button
    Friend WithEvents panAnimationVideo As System.Windows.Forms.Panel
    Friend WithEvents panAnimSeries As System.Windows.Forms.Panel

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabGeneral = New System.Windows.Forms.TabPage()
        Me.LmTabGeneral1 = New LMWebCreatorKernelRes5.LMTabGeneral()
        Me.TabAnim = New System.Windows.Forms.TabPage()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.radAnimationVideo = New System.Windows.Forms.RadioButton()
        Me.radAnimSeries = New System.Windows.Forms.RadioButton()
        Me.panAnimationVideo = New System.Windows.Forms.Panel()
        Me.GroupBox13 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtFilename = New LMUtilRes5.LMPathBox()
        Me.btnSelFromLib = New System.Windows.Forms.Button()
        Me.butFNSelUp = New System.Windows.Forms.Button()
        Me.panAnimSeries = New System.Windows.Forms.Panel()
        Me.GroupBox12 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lbImages = New System.Windows.Forms.ListBox()
        Me.butAddImage = New System.Windows.Forms.Button()
        Me.butDelImage = New System.Windows.Forms.Button()
        Me.butMoveUp = New System.Windows.Forms.Button()
        Me.butMoveDown = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.chkControlBar = New System.Windows.Forms.CheckBox()
        Me.chkAutoStart = New System.Windows.Forms.CheckBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.chkLoop = New System.Windows.Forms.CheckBox()
        Me.lblNloops1 = New System.Windows.Forms.Label()
        Me.txtNLoop = New System.Windows.Forms.TextBox()
        Me.lblNloops2 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.LabelRate = New System.Windows.Forms.Label()
        Me.txtImagesRate = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.panPreview = New System.Windows.Forms.Panel()
        Me.chkPreview = New System.Windows.Forms.CheckBox()
        Me.butPlay = New System.Windows.Forms.Button()
        Me.butStop = New System.Windows.Forms.Button()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.LabelTechnologie = New System.Windows.Forms.Label()
        Me.RadioMicrosoft = New System.Windows.Forms.RadioButton()
        Me.RadioQuickTime = New System.Windows.Forms.RadioButton()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblSize = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblSizeWithCompression = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lblDownloadTime = New System.Windows.Forms.Label()
        Me.TabAction = New System.Windows.Forms.TabPage()
        Me.LmTabAction = New LMWebCreatorKernelRes5.LMTabAction()
        Me.TabLink = New System.Windows.Forms.TabPage()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabLink0 = New System.Windows.Forms.TabPage()
        Me.LmTabBranchClick = New LMWebCreatorKernelRes5.LMTabBranch()
        Me.TabLink1 = New System.Windows.Forms.TabPage()
        Me.LmTabBranchTerminate = New LMWebCreatorKernelRes5.LMTabBranch()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ButOk = New System.Windows.Forms.Button()
        Me.ButCancel = New System.Windows.Forms.Button()
        Me.ButHelp = New System.Windows.Forms.Button()
        Me.ToolTipManager = New System.Windows.Forms.ToolTip(Me.components)
        Me.ImageUtilList = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        'TabControl1
        Me.TabControl1.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabGeneral, Me.TabAnim, Me.TabAction, Me.TabLink})
        Me.TabControl1.Location = New System.Drawing.Point(8, 8)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Size = New System.Drawing.Size(464, 476)
        'TabGeneral
        Me.TabGeneral.Controls.AddRange(New System.Windows.Forms.Control() {Me.LmTabGeneral1})
        Me.TabGeneral.Name = "TabGeneral"
        Me.TabGeneral.Text = "General"
        'LmTabGeneral1
        Me.LmTabGeneral1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LmTabGeneral1.Name = "LmTabGeneral1"
        'TabAnim
        Me.TabAnim.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label35, Me.GroupBox1, Me.panAnimationVideo, Me.panAnimSeries, Me.GroupBox3, Me.GroupBox4, Me.GroupBox5, Me.GroupBox7, Me.GroupBox6, Me.GroupBox8})
        Me.TabAnim.Name = "TabAnim"
        Me.TabAnim.Text = "Animation"
        'Label35
        Me.Label35.Location = New System.Drawing.Point(8, 6)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(436, 16)
        Me.Label35.Text = "Choose a video file or a series of images."
        'GroupBox1
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.radAnimationVideo, Me.radAnimSeries})
        Me.GroupBox1.Location = New System.Drawing.Point(6, 24)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(444, 44)
        Me.GroupBox1.Text = "Animation type"
        'radAnimationVideo
        Me.radAnimationVideo.Location = New System.Drawing.Point(12, 16)
        Me.radAnimationVideo.Name = "radAnimationVideo"
        Me.radAnimationVideo.Size = New System.Drawing.Size(140, 22)
        Me.radAnimationVideo.Text = "Video file"
        'radAnimSeries
        Me.radAnimSeries.Location = New System.Drawing.Point(160, 16)
        Me.radAnimSeries.Name = "radAnimSeries"
        Me.radAnimSeries.Size = New System.Drawing.Size(140, 22)
        Me.radAnimSeries.Text = "Series of images"
        'panAnimationVideo
        Me.panAnimationVideo.Controls.AddRange(New System.Windows.Forms.Control() {Me.GroupBox13})
        Me.panAnimationVideo.Location = New System.Drawing.Point(6, 72)
        Me.panAnimationVideo.Name = "panAnimationVideo"
        Me.panAnimationVideo.Size = New System.Drawing.Size(444, 130)
        'GroupBox13
        Me.GroupBox13.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.txtFilename, Me.btnSelFromLib, Me.butFNSelUp})
        Me.GroupBox13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Text = "Video file"
        'Label1
        Me.Label1.Location = New System.Drawing.Point(10, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 16)
        Me.Label1.Text = "File:"
        'txtFilename
        Me.txtFilename.Location = New System.Drawing.Point(50, 22)
        Me.txtFilename.Name = "txtFilename"
        Me.txtFilename.Size = New System.Drawing.Size(384, 20)
        'btnSelFromLib
        Me.btnSelFromLib.Location = New System.Drawing.Point(50, 50)
        Me.btnSelFromLib.Name = "btnSelFromLib"
        Me.btnSelFromLib.Size = New System.Drawing.Size(90, 24)
        Me.btnSelFromLib.Text = "Library..."
        'butFNSelUp
        Me.butFNSelUp.Location = New System.Drawing.Point(146, 50)
        Me.butFNSelUp.Name = "butFNSelUp"
        Me.butFNSelUp.Size = New System.Drawing.Size(90, 24)
        Me.butFNSelUp.Text = "Browse..."
        'panAnimSeries
        Me.panAnimSeries.Controls.AddRange(New System.Windows.Forms.Control() {Me.GroupBox12})
        Me.panAnimSeries.Location = New System.Drawing.Point(6, 72)
        Me.panAnimSeries.Name = "panAnimSeries"
        Me.panAnimSeries.Size = New System.Drawing.Size(444, 130)
        'GroupBox12
        Me.GroupBox12.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label2, Me.lbImages, Me.butAddImage, Me.butDelImage, Me.butMoveUp, Me.butMoveDown})
        Me.GroupBox12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.Text = "Images"
        'Label2
        Me.Label2.Location = New System.Drawing.Point(10, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(300, 16)
        Me.Label2.Text = "Images in display order:"
        'lbImages
        Me.lbImages.Location = New System.Drawing.Point(10, 34)
        Me.lbImages.Name = "lbImages"
        Me.lbImages.Size = New System.Drawing.Size(330, 88)
        'butAddImage
        Me.butAddImage.Location = New System.Drawing.Point(346, 16)
        Me.butAddImage.Name = "butAddImage"
        Me.butAddImage.Size = New System.Drawing.Size(90, 24)
        Me.butAddImage.Text = "Add..."
        'butDelImage
        Me.butDelImage.Location = New System.Drawing.Point(346, 42)
        Me.butDelImage.Name = "butDelImage"
        Me.butDelImage.Size = New System.Drawing.Size(90, 24)
        Me.butDelImage.Text = "Delete"
        'butMoveUp
        Me.butMoveUp.Location = New System.Drawing.Point(346, 68)
        Me.butMoveUp.Name = "butMoveUp"
        Me.butMoveUp.Size = New System.Drawing.Size(90, 24)
        Me.butMoveUp.Text = "Move up"
        'butMoveDown
        Me.butMoveDown.Location = New System.Drawing.Point(346, 94)
        Me.butMoveDown.Name = "butMoveDown"
        Me.butMoveDown.Size = New System.Drawing.Size(90, 24)
        Me.butMoveDown.Text = "Move down"
        'GroupBox3
        Me.GroupBox3.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkControlBar, Me.chkAutoStart})
        Me.GroupBox3.Location = New System.Drawing.Point(6, 206)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(218, 66)
        Me.GroupBox3.Text = "Options"
        'chkControlBar
        Me.chkControlBar.Location = New System.Drawing.Point(10, 16)
        Me.chkControlBar.Name = "chkControlBar"
        Me.chkControlBar.Size = New System.Drawing.Size(200, 22)
        Me.chkControlBar.Text = "Show the control bar"
        'chkAutoStart
        Me.chkAutoStart.Location = New System.Drawing.Point(10, 38)
        Me.chkAutoStart.Name = "chkAutoStart"
        Me.chkAutoStart.Size = New System.Drawing.Size(200, 22)
        Me.chkAutoStart.Text = "Start automatically"
        'GroupBox4
        Me.GroupBox4.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkLoop, Me.lblNloops1, Me.txtNLoop, Me.lblNloops2, Me.Label40})
        Me.GroupBox4.Location = New System.Drawing.Point(6, 276)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(218, 70)
        Me.GroupBox4.Text = "Loop"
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
        Me.Label40.Location = New System.Drawing.Point(148, 44)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(66, 16)
        Me.Label40.Text = "(1 - 10000)"
        'GroupBox5
        Me.GroupBox5.Controls.AddRange(New System.Windows.Forms.Control() {Me.LabelRate, Me.txtImagesRate, Me.Label10})
        Me.GroupBox5.Location = New System.Drawing.Point(6, 350)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(218, 46)
        Me.GroupBox5.Text = "Rate"
        'LabelRate
        Me.LabelRate.Location = New System.Drawing.Point(10, 20)
        Me.LabelRate.Name = "LabelRate"
        Me.LabelRate.Size = New System.Drawing.Size(70, 16)
        Me.LabelRate.Text = "Each image:"
        'txtImagesRate
        Me.txtImagesRate.Location = New System.Drawing.Point(82, 18)
        Me.txtImagesRate.Name = "txtImagesRate"
        Me.txtImagesRate.Size = New System.Drawing.Size(50, 20)
        Me.txtImagesRate.Text = "1"
        'Label10
        Me.Label10.Location = New System.Drawing.Point(136, 20)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(70, 16)
        Me.Label10.Text = "seconds"
        'GroupBox7
        Me.GroupBox7.Controls.AddRange(New System.Windows.Forms.Control() {Me.panPreview, Me.chkPreview, Me.butPlay, Me.butStop})
        Me.GroupBox7.Location = New System.Drawing.Point(232, 206)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(218, 146)
        Me.GroupBox7.Text = "Preview"
        'panPreview
        Me.panPreview.Location = New System.Drawing.Point(10, 18)
        Me.panPreview.Name = "panPreview"
        Me.panPreview.Size = New System.Drawing.Size(198, 90)
        Me.panPreview.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        'chkPreview
        Me.chkPreview.Location = New System.Drawing.Point(10, 114)
        Me.chkPreview.Name = "chkPreview"
        Me.chkPreview.Size = New System.Drawing.Size(72, 22)
        Me.chkPreview.Text = "Preview"
        'butPlay
        Me.butPlay.Location = New System.Drawing.Point(86, 112)
        Me.butPlay.Name = "butPlay"
        Me.butPlay.Size = New System.Drawing.Size(58, 24)
        Me.butPlay.Text = "Play"
        Me.butPlay.Enabled = False
        'butStop
        Me.butStop.Location = New System.Drawing.Point(150, 112)
        Me.butStop.Name = "butStop"
        Me.butStop.Size = New System.Drawing.Size(58, 24)
        Me.butStop.Text = "Stop"
        Me.butStop.Enabled = False
        'GroupBox6
        Me.GroupBox6.Controls.AddRange(New System.Windows.Forms.Control() {Me.LabelTechnologie, Me.RadioMicrosoft, Me.RadioQuickTime})
        Me.GroupBox6.Location = New System.Drawing.Point(232, 356)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(218, 40)
        Me.GroupBox6.Text = "Technology"
        'LabelTechnologie
        Me.LabelTechnologie.Location = New System.Drawing.Point(8, 18)
        Me.LabelTechnologie.Name = "LabelTechnologie"
        Me.LabelTechnologie.Size = New System.Drawing.Size(48, 16)
        Me.LabelTechnologie.Text = "Player:"
        'RadioMicrosoft
        Me.RadioMicrosoft.Location = New System.Drawing.Point(56, 14)
        Me.RadioMicrosoft.Name = "RadioMicrosoft"
        Me.RadioMicrosoft.Size = New System.Drawing.Size(78, 22)
        Me.RadioMicrosoft.Text = "Windows"
        'RadioQuickTime
        Me.RadioQuickTime.Location = New System.Drawing.Point(134, 14)
        Me.RadioQuickTime.Name = "RadioQuickTime"
        Me.RadioQuickTime.Size = New System.Drawing.Size(80, 22)
        Me.RadioQuickTime.Text = "QuickTime"
        'GroupBox8
        Me.GroupBox8.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label3, Me.lblSize, Me.Label4, Me.lblSizeWithCompression, Me.Label9, Me.lblDownloadTime})
        Me.GroupBox8.Location = New System.Drawing.Point(6, 400)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(444, 40)
        Me.GroupBox8.Text = "Information"
        'Label3
        Me.Label3.Location = New System.Drawing.Point(10, 18)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 16)
        Me.Label3.Text = "Size:"
        'lblSize
        Me.lblSize.Location = New System.Drawing.Point(44, 18)
        Me.lblSize.Name = "lblSize"
        Me.lblSize.Size = New System.Drawing.Size(56, 16)
        'Label4
        Me.Label4.Location = New System.Drawing.Point(102, 18)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 16)
        Me.Label4.Text = "Compressed:"
        'lblSizeWithCompression
        Me.lblSizeWithCompression.Location = New System.Drawing.Point(182, 18)
        Me.lblSizeWithCompression.Name = "lblSizeWithCompression"
        Me.lblSizeWithCompression.Size = New System.Drawing.Size(56, 16)
        'Label9
        Me.Label9.Location = New System.Drawing.Point(240, 18)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(92, 16)
        Me.Label9.Text = "Download time:"
        'lblDownloadTime
        Me.lblDownloadTime.Location = New System.Drawing.Point(334, 18)
        Me.lblDownloadTime.Name = "lblDownloadTime"
        Me.lblDownloadTime.Size = New System.Drawing.Size(100, 16)
        'TabAction
        Me.TabAction.Controls.AddRange(New System.Windows.Forms.Control() {Me.LmTabAction})
        Me.TabAction.Name = "TabAction"
        Me.TabAction.Text = "Action"
        'LmTabAction
        Me.LmTabAction.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LmTabAction.Name = "LmTabAction"
        'TabLink
        Me.TabLink.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label16, Me.TabControl2})
        Me.TabLink.Name = "TabLink"
        Me.TabLink.Text = "Link"
        'Label16
        Me.Label16.Location = New System.Drawing.Point(8, 8)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(440, 16)
        Me.Label16.Text = "Page or address opened when the animation is clicked or ends."
        'TabControl2
        Me.TabControl2.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabLink0, Me.TabLink1})
        Me.TabControl2.Location = New System.Drawing.Point(6, 28)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.Size = New System.Drawing.Size(444, 416)
        'TabLink0
        Me.TabLink0.Controls.AddRange(New System.Windows.Forms.Control() {Me.LmTabBranchClick})
        Me.TabLink0.Name = "TabLink0"
        Me.TabLink0.Text = "On click"
        'LmTabBranchClick
        Me.LmTabBranchClick.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LmTabBranchClick.Name = "LmTabBranchClick"
        'TabLink1
        Me.TabLink1.Controls.AddRange(New System.Windows.Forms.Control() {Me.LmTabBranchTerminate})
        Me.TabLink1.Name = "TabLink1"
        Me.TabLink1.Text = "At the end"
        'LmTabBranchTerminate
        Me.LmTabBranchTerminate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LmTabBranchTerminate.Name = "LmTabBranchTerminate"
        'Panel1
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.ButOk, Me.ButCancel, Me.ButHelp})
        Me.Panel1.Location = New System.Drawing.Point(0, 488)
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
        'FormAnim
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabControl1, Me.Panel1})
        Me.AcceptButton = Me.ButOk
        Me.CancelButton = Me.ButCancel
        Me.ClientSize = New System.Drawing.Size(480, 528)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Animation properties"
        Me.Name = "FormAnim"
        Me.ResumeLayout(False)
    End Sub

End Class
