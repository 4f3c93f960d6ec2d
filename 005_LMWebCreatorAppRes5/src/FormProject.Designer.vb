Partial Class FormProject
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

    Friend WithEvents ButHelp As System.Windows.Forms.Button
    Friend WithEvents chkLoop As System.Windows.Forms.CheckBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TabControlProject As System.Windows.Forms.TabControl
    Friend WithEvents TabFile As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabMetaTags As System.Windows.Forms.TabPage
    Friend WithEvents LmShadowLine8 As LMUtilRes5.LMShadowLine
    Friend WithEvents LmShadowLine9 As LMUtilRes5.LMShadowLine
    Friend WithEvents LmShadowLine10 As LMUtilRes5.LMShadowLine
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents TextH As System.Windows.Forms.TextBox
    Friend WithEvents TextW As System.Windows.Forms.TextBox
    Friend WithEvents TextSoundName As LMUtilRes5.LMPathBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TextFirstPage As LMUtilRes5.LMPathBox
    Friend WithEvents TextKeywords As System.Windows.Forms.TextBox
    Friend WithEvents TextDescription As System.Windows.Forms.TextBox
    Friend WithEvents ButSoundFile As System.Windows.Forms.Button
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents ButFirstPageFile As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ButLibSoundFile As System.Windows.Forms.Button
    Friend WithEvents ButDelSoundFile As System.Windows.Forms.Button
    Friend WithEvents LmShadowLine11 As LMUtilRes5.LMShadowLine
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents ButCancel As System.Windows.Forms.Button
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents ButOk As System.Windows.Forms.Button
    Friend WithEvents ImageUtilList As System.Windows.Forms.ImageList
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LmShadowLine2 As LMUtilRes5.LMShadowLine

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TabControlProject = New System.Windows.Forms.TabControl()
        Me.TabFile = New System.Windows.Forms.TabPage()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LmShadowLine2 = New LMUtilRes5.LMShadowLine()
        Me.TextFirstPage = New LMUtilRes5.LMPathBox()
        Me.ButFirstPageFile = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LmShadowLine8 = New LMUtilRes5.LMShadowLine()
        Me.TextSoundName = New LMUtilRes5.LMPathBox()
        Me.ButSoundFile = New System.Windows.Forms.Button()
        Me.ButLibSoundFile = New System.Windows.Forms.Button()
        Me.ButDelSoundFile = New System.Windows.Forms.Button()
        Me.chkLoop = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LmShadowLine9 = New LMUtilRes5.LMShadowLine()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextW = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TextH = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.TabMetaTags = New System.Windows.Forms.TabPage()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.LmShadowLine10 = New LMUtilRes5.LMShadowLine()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.TextDescription = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.TextKeywords = New System.Windows.Forms.TextBox()
        Me.LmShadowLine11 = New LMUtilRes5.LMShadowLine()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.ButOk = New System.Windows.Forms.Button()
        Me.ButCancel = New System.Windows.Forms.Button()
        Me.ButHelp = New System.Windows.Forms.Button()
        Me.ImageUtilList = New System.Windows.Forms.ImageList(Me.components)
        '
        'TabControlProject
        '
        Me.TabControlProject.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabFile, Me.TabMetaTags})
        Me.TabControlProject.Location = New System.Drawing.Point(8, 8)
        Me.TabControlProject.Size = New System.Drawing.Size(360, 280)
        Me.TabControlProject.Name = "TabControlProject"
        '
        'TabFile
        '
        Me.TabFile.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.LmShadowLine2, Me.TextFirstPage, Me.ButFirstPageFile, Me.Label2, Me.LmShadowLine8, Me.TextSoundName, Me.ButSoundFile, Me.ButLibSoundFile, Me.ButDelSoundFile, Me.chkLoop, Me.Label3, Me.LmShadowLine9, Me.Label4, Me.TextW, Me.Label6, Me.TextH, Me.Label20})
        Me.TabFile.Name = "TabFile"
        Me.TabFile.Text = "Project"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 10)
        Me.Label1.Size = New System.Drawing.Size(300, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "First page"
        '
        'LmShadowLine2
        '
        Me.LmShadowLine2.Location = New System.Drawing.Point(8, 30)
        Me.LmShadowLine2.Size = New System.Drawing.Size(340, 2)
        Me.LmShadowLine2.Name = "LmShadowLine2"
        '
        'TextFirstPage
        '
        Me.TextFirstPage.Location = New System.Drawing.Point(8, 40)
        Me.TextFirstPage.Size = New System.Drawing.Size(300, 20)
        Me.TextFirstPage.Name = "TextFirstPage"
        '
        'ButFirstPageFile
        '
        Me.ButFirstPageFile.Location = New System.Drawing.Point(312, 39)
        Me.ButFirstPageFile.Size = New System.Drawing.Size(30, 23)
        Me.ButFirstPageFile.Name = "ButFirstPageFile"
        Me.ButFirstPageFile.Text = "..."
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 72)
        Me.Label2.Size = New System.Drawing.Size(300, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Background sound"
        '
        'LmShadowLine8
        '
        Me.LmShadowLine8.Location = New System.Drawing.Point(8, 92)
        Me.LmShadowLine8.Size = New System.Drawing.Size(340, 2)
        Me.LmShadowLine8.Name = "LmShadowLine8"
        '
        'TextSoundName
        '
        Me.TextSoundName.Location = New System.Drawing.Point(8, 102)
        Me.TextSoundName.Size = New System.Drawing.Size(300, 20)
        Me.TextSoundName.Name = "TextSoundName"
        '
        'ButSoundFile
        '
        Me.ButSoundFile.Location = New System.Drawing.Point(312, 101)
        Me.ButSoundFile.Size = New System.Drawing.Size(30, 23)
        Me.ButSoundFile.Name = "ButSoundFile"
        Me.ButSoundFile.Text = "..."
        '
        'ButLibSoundFile
        '
        Me.ButLibSoundFile.Location = New System.Drawing.Point(8, 128)
        Me.ButLibSoundFile.Size = New System.Drawing.Size(90, 23)
        Me.ButLibSoundFile.Name = "ButLibSoundFile"
        Me.ButLibSoundFile.Text = "Library..."
        '
        'ButDelSoundFile
        '
        Me.ButDelSoundFile.Location = New System.Drawing.Point(104, 128)
        Me.ButDelSoundFile.Size = New System.Drawing.Size(75, 23)
        Me.ButDelSoundFile.Name = "ButDelSoundFile"
        Me.ButDelSoundFile.Text = "Clear"
        '
        'chkLoop
        '
        Me.chkLoop.Location = New System.Drawing.Point(190, 130)
        Me.chkLoop.Size = New System.Drawing.Size(150, 20)
        Me.chkLoop.Name = "chkLoop"
        Me.chkLoop.Text = "Loop"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 162)
        Me.Label3.Size = New System.Drawing.Size(300, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Player size"
        '
        'LmShadowLine9
        '
        Me.LmShadowLine9.Location = New System.Drawing.Point(8, 182)
        Me.LmShadowLine9.Size = New System.Drawing.Size(340, 2)
        Me.LmShadowLine9.Name = "LmShadowLine9"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 194)
        Me.Label4.Size = New System.Drawing.Size(50, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Width:"
        '
        'TextW
        '
        Me.TextW.Location = New System.Drawing.Point(60, 192)
        Me.TextW.Size = New System.Drawing.Size(60, 20)
        Me.TextW.Name = "TextW"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(140, 194)
        Me.Label6.Size = New System.Drawing.Size(50, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Height:"
        '
        'TextH
        '
        Me.TextH.Location = New System.Drawing.Point(192, 192)
        Me.TextH.Size = New System.Drawing.Size(60, 20)
        Me.TextH.Name = "TextH"
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(8, 222)
        Me.Label20.Size = New System.Drawing.Size(330, 16)
        Me.Label20.Name = "Label20"
        Me.Label20.Text = "The size is in pixels."
        '
        'TabMetaTags
        '
        Me.TabMetaTags.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label32, Me.LmShadowLine10, Me.Label23, Me.TextDescription, Me.Label24, Me.TextKeywords, Me.LmShadowLine11, Me.Label33, Me.Label34})
        Me.TabMetaTags.Name = "TabMetaTags"
        Me.TabMetaTags.Text = "Meta tags"
        '
        'Label32
        '
        Me.Label32.Location = New System.Drawing.Point(8, 10)
        Me.Label32.Size = New System.Drawing.Size(300, 16)
        Me.Label32.Name = "Label32"
        Me.Label32.Text = "Meta tags"
        '
        'LmShadowLine10
        '
        Me.LmShadowLine10.Location = New System.Drawing.Point(8, 30)
        Me.LmShadowLine10.Size = New System.Drawing.Size(340, 2)
        Me.LmShadowLine10.Name = "LmShadowLine10"
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(8, 40)
        Me.Label23.Size = New System.Drawing.Size(300, 16)
        Me.Label23.Name = "Label23"
        Me.Label23.Text = "Description:"
        '
        'TextDescription
        '
        Me.TextDescription.Location = New System.Drawing.Point(8, 58)
        Me.TextDescription.Size = New System.Drawing.Size(334, 60)
        Me.TextDescription.Name = "TextDescription"
        Me.TextDescription.Multiline = True
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(8, 126)
        Me.Label24.Size = New System.Drawing.Size(300, 16)
        Me.Label24.Name = "Label24"
        Me.Label24.Text = "Keywords:"
        '
        'TextKeywords
        '
        Me.TextKeywords.Location = New System.Drawing.Point(8, 144)
        Me.TextKeywords.Size = New System.Drawing.Size(334, 60)
        Me.TextKeywords.Name = "TextKeywords"
        Me.TextKeywords.Multiline = True
        '
        'LmShadowLine11
        '
        Me.LmShadowLine11.Location = New System.Drawing.Point(8, 214)
        Me.LmShadowLine11.Size = New System.Drawing.Size(340, 2)
        Me.LmShadowLine11.Name = "LmShadowLine11"
        '
        'Label33
        '
        Me.Label33.Location = New System.Drawing.Point(8, 222)
        Me.Label33.Size = New System.Drawing.Size(330, 16)
        Me.Label33.Name = "Label33"
        Me.Label33.Text = "Separate the keywords with commas."
        '
        'Label34
        '
        Me.Label34.Location = New System.Drawing.Point(8, 240)
        Me.Label34.Size = New System.Drawing.Size(330, 16)
        Me.Label34.Name = "Label34"
        Me.Label34.Text = "Search engines read these tags."
        '
        'ButOk
        '
        Me.ButOk.Location = New System.Drawing.Point(130, 294)
        Me.ButOk.Size = New System.Drawing.Size(75, 23)
        Me.ButOk.Name = "ButOk"
        Me.ButOk.Text = "OK"
        Me.ButOk.DialogResult = System.Windows.Forms.DialogResult.OK
        '
        'ButCancel
        '
        Me.ButCancel.Location = New System.Drawing.Point(210, 294)
        Me.ButCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Text = "Cancel"
        Me.ButCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'ButHelp
        '
        Me.ButHelp.Location = New System.Drawing.Point(290, 294)
        Me.ButHelp.Size = New System.Drawing.Size(75, 23)
        Me.ButHelp.Name = "ButHelp"
        Me.ButHelp.Text = "Help"
        '
        'FormProject
        '
        Me.AcceptButton = Me.ButOk
        Me.CancelButton = Me.ButCancel
        Me.ClientSize = New System.Drawing.Size(376, 325)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabControlProject, Me.ButOk, Me.ButCancel, Me.ButHelp})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormProject"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Project properties"
    End Sub
End Class
