<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormPreference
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

	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents Label7 As System.Windows.Forms.Label
	Friend WithEvents TabMiscellaneous As System.Windows.Forms.TabPage
	Friend WithEvents CheckShowEffect As System.Windows.Forms.CheckBox
	Friend WithEvents LmShadowLine3 As LMUtilRes5.LMShadowLine
	Friend WithEvents CheckAutoLink As System.Windows.Forms.CheckBox
	Friend WithEvents CheckAutomticSave As System.Windows.Forms.CheckBox
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents LmShadowLine2 As LMUtilRes5.LMShadowLine
	Friend WithEvents NumericUpDownUsedFile As System.Windows.Forms.NumericUpDown
	Friend WithEvents CheckRecentlyUsedFile As System.Windows.Forms.CheckBox
	Friend WithEvents TabGrid As System.Windows.Forms.TabPage
	Friend WithEvents ButHelp As System.Windows.Forms.Button
	Friend WithEvents PanelGridColor As System.Windows.Forms.Panel
	Friend WithEvents butFNSelUp As System.Windows.Forms.Button
	Friend WithEvents Button3 As System.Windows.Forms.Button
	Friend WithEvents ButCancel As System.Windows.Forms.Button
	Friend WithEvents ButOk As System.Windows.Forms.Button
	Friend WithEvents TextGridH As System.Windows.Forms.TextBox
	Friend WithEvents ImageUtilList As System.Windows.Forms.ImageList
	Friend WithEvents TextGridW As System.Windows.Forms.TextBox
	Friend WithEvents Label23 As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents Label24 As System.Windows.Forms.Label
	Friend WithEvents Label8 As System.Windows.Forms.Label
	Friend WithEvents Label33 As System.Windows.Forms.Label
	Friend WithEvents ButNetscape6 As System.Windows.Forms.Button
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents ButNetscape4 As System.Windows.Forms.Button
	Friend WithEvents TextNetscape4 As LMUtilRes5.LMPathBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents TextNetscape6 As LMUtilRes5.LMPathBox
	Friend WithEvents TextIE As LMUtilRes5.LMPathBox
	Friend WithEvents LmShadowLine1 As LMUtilRes5.LMShadowLine
	Friend WithEvents TabControlPreference As System.Windows.Forms.TabControl
	Friend WithEvents NumericUpDownCompression As System.Windows.Forms.NumericUpDown
	Friend WithEvents Label11 As System.Windows.Forms.Label
	Friend WithEvents TabCompression As System.Windows.Forms.TabPage
	Friend WithEvents LmShadowLine5 As LMUtilRes5.LMShadowLine
	Friend WithEvents Label10 As System.Windows.Forms.Label
	Friend WithEvents TabBrowser As System.Windows.Forms.TabPage
	Friend WithEvents CheckGridActive As System.Windows.Forms.CheckBox
	Friend WithEvents LmShadowLine4 As LMUtilRes5.LMShadowLine
	Friend WithEvents Label9 As System.Windows.Forms.Label
	Friend WithEvents CheckGridVisible As System.Windows.Forms.CheckBox

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.TabControlPreference = New System.Windows.Forms.TabControl()
		Me.TabGrid = New System.Windows.Forms.TabPage()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.LmShadowLine1 = New LMUtilRes5.LMShadowLine()
		Me.CheckGridVisible = New System.Windows.Forms.CheckBox()
		Me.CheckGridActive = New System.Windows.Forms.CheckBox()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.TextGridW = New System.Windows.Forms.TextBox()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.TextGridH = New System.Windows.Forms.TextBox()
		Me.Label4 = New System.Windows.Forms.Label()
		Me.PanelGridColor = New System.Windows.Forms.Panel()
		Me.Button3 = New System.Windows.Forms.Button()
		Me.TabBrowser = New System.Windows.Forms.TabPage()
		Me.Label5 = New System.Windows.Forms.Label()
		Me.LmShadowLine2 = New LMUtilRes5.LMShadowLine()
		Me.Label6 = New System.Windows.Forms.Label()
		Me.TextIE = New LMUtilRes5.LMPathBox()
		Me.butFNSelUp = New System.Windows.Forms.Button()
		Me.Label7 = New System.Windows.Forms.Label()
		Me.TextNetscape4 = New LMUtilRes5.LMPathBox()
		Me.ButNetscape4 = New System.Windows.Forms.Button()
		Me.Label8 = New System.Windows.Forms.Label()
		Me.TextNetscape6 = New LMUtilRes5.LMPathBox()
		Me.ButNetscape6 = New System.Windows.Forms.Button()
		Me.TabMiscellaneous = New System.Windows.Forms.TabPage()
		Me.Label9 = New System.Windows.Forms.Label()
		Me.LmShadowLine3 = New LMUtilRes5.LMShadowLine()
		Me.CheckRecentlyUsedFile = New System.Windows.Forms.CheckBox()
		Me.NumericUpDownUsedFile = New System.Windows.Forms.NumericUpDown()
		Me.Label10 = New System.Windows.Forms.Label()
		Me.LmShadowLine4 = New LMUtilRes5.LMShadowLine()
		Me.CheckAutomticSave = New System.Windows.Forms.CheckBox()
		Me.CheckAutoLink = New System.Windows.Forms.CheckBox()
		Me.CheckShowEffect = New System.Windows.Forms.CheckBox()
		Me.TabCompression = New System.Windows.Forms.TabPage()
		Me.Label11 = New System.Windows.Forms.Label()
		Me.LmShadowLine5 = New LMUtilRes5.LMShadowLine()
		Me.Label23 = New System.Windows.Forms.Label()
		Me.NumericUpDownCompression = New System.Windows.Forms.NumericUpDown()
		Me.Label24 = New System.Windows.Forms.Label()
		Me.Label33 = New System.Windows.Forms.Label()
		Me.ButOk = New System.Windows.Forms.Button()
		Me.ButCancel = New System.Windows.Forms.Button()
		Me.ButHelp = New System.Windows.Forms.Button()
		Me.ImageUtilList = New System.Windows.Forms.ImageList(Me.components)
		'
		'TabControlPreference
		'
		Me.TabControlPreference.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabGrid, Me.TabBrowser, Me.TabMiscellaneous, Me.TabCompression})
		Me.TabControlPreference.Location = New System.Drawing.Point(8, 8)
		Me.TabControlPreference.Size = New System.Drawing.Size(360, 280)
		Me.TabControlPreference.Name = "TabControlPreference"
		'
		'TabGrid
		'
		Me.TabGrid.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.LmShadowLine1, Me.CheckGridVisible, Me.CheckGridActive, Me.Label2, Me.TextGridW, Me.Label3, Me.TextGridH, Me.Label4, Me.PanelGridColor, Me.Button3})
		Me.TabGrid.Name = "TabGrid"
		Me.TabGrid.Text = "Grid"
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(8, 10)
		Me.Label1.Size = New System.Drawing.Size(300, 16)
		Me.Label1.Name = "Label1"
		Me.Label1.Text = "Grid"
		'
		'LmShadowLine1
		'
		Me.LmShadowLine1.Location = New System.Drawing.Point(8, 30)
		Me.LmShadowLine1.Size = New System.Drawing.Size(340, 2)
		Me.LmShadowLine1.Name = "LmShadowLine1"
		'
		'CheckGridVisible
		'
		Me.CheckGridVisible.Location = New System.Drawing.Point(8, 40)
		Me.CheckGridVisible.Size = New System.Drawing.Size(200, 20)
		Me.CheckGridVisible.Name = "CheckGridVisible"
		Me.CheckGridVisible.Text = "Show the grid"
		'
		'CheckGridActive
		'
		Me.CheckGridActive.Location = New System.Drawing.Point(8, 64)
		Me.CheckGridActive.Size = New System.Drawing.Size(200, 20)
		Me.CheckGridActive.Name = "CheckGridActive"
		Me.CheckGridActive.Text = "Activate the grid"
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(8, 96)
		Me.Label2.Size = New System.Drawing.Size(60, 16)
		Me.Label2.Name = "Label2"
		Me.Label2.Text = "Width:"
		'
		'TextGridW
		'
		Me.TextGridW.Location = New System.Drawing.Point(80, 94)
		Me.TextGridW.Size = New System.Drawing.Size(60, 20)
		Me.TextGridW.Name = "TextGridW"
		'
		'Label3
		'
		Me.Label3.Location = New System.Drawing.Point(8, 124)
		Me.Label3.Size = New System.Drawing.Size(60, 16)
		Me.Label3.Name = "Label3"
		Me.Label3.Text = "Height:"
		'
		'TextGridH
		'
		Me.TextGridH.Location = New System.Drawing.Point(80, 122)
		Me.TextGridH.Size = New System.Drawing.Size(60, 20)
		Me.TextGridH.Name = "TextGridH"
		'
		'Label4
		'
		Me.Label4.Location = New System.Drawing.Point(8, 154)
		Me.Label4.Size = New System.Drawing.Size(60, 16)
		Me.Label4.Name = "Label4"
		Me.Label4.Text = "Colour:"
		'
		'PanelGridColor
		'
		Me.PanelGridColor.Location = New System.Drawing.Point(80, 150)
		Me.PanelGridColor.Size = New System.Drawing.Size(60, 22)
		Me.PanelGridColor.Name = "PanelGridColor"
		Me.PanelGridColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		'
		'Button3
		'
		Me.Button3.Location = New System.Drawing.Point(150, 150)
		Me.Button3.Size = New System.Drawing.Size(75, 23)
		Me.Button3.Name = "Button3"
		Me.Button3.Text = "Choose..."
		'
		'TabBrowser
		'
		Me.TabBrowser.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label5, Me.LmShadowLine2, Me.Label6, Me.TextIE, Me.butFNSelUp, Me.Label7, Me.TextNetscape4, Me.ButNetscape4, Me.Label8, Me.TextNetscape6, Me.ButNetscape6})
		Me.TabBrowser.Name = "TabBrowser"
		Me.TabBrowser.Text = "Browsers"
		'
		'Label5
		'
		Me.Label5.Location = New System.Drawing.Point(8, 10)
		Me.Label5.Size = New System.Drawing.Size(300, 16)
		Me.Label5.Name = "Label5"
		Me.Label5.Text = "Browsers"
		'
		'LmShadowLine2
		'
		Me.LmShadowLine2.Location = New System.Drawing.Point(8, 30)
		Me.LmShadowLine2.Size = New System.Drawing.Size(340, 2)
		Me.LmShadowLine2.Name = "LmShadowLine2"
		'
		'Label6
		'
		Me.Label6.Location = New System.Drawing.Point(8, 40)
		Me.Label6.Size = New System.Drawing.Size(300, 16)
		Me.Label6.Name = "Label6"
		Me.Label6.Text = "Internet Explorer:"
		'
		'TextIE
		'
		Me.TextIE.Location = New System.Drawing.Point(8, 58)
		Me.TextIE.Size = New System.Drawing.Size(300, 20)
		Me.TextIE.Name = "TextIE"
		'
		'butFNSelUp
		'
		Me.butFNSelUp.Location = New System.Drawing.Point(312, 57)
		Me.butFNSelUp.Size = New System.Drawing.Size(30, 23)
		Me.butFNSelUp.Name = "butFNSelUp"
		Me.butFNSelUp.Text = "..."
		'
		'Label7
		'
		Me.Label7.Location = New System.Drawing.Point(8, 88)
		Me.Label7.Size = New System.Drawing.Size(300, 16)
		Me.Label7.Name = "Label7"
		Me.Label7.Text = "Netscape 4:"
		'
		'TextNetscape4
		'
		Me.TextNetscape4.Location = New System.Drawing.Point(8, 106)
		Me.TextNetscape4.Size = New System.Drawing.Size(300, 20)
		Me.TextNetscape4.Name = "TextNetscape4"
		'
		'ButNetscape4
		'
		Me.ButNetscape4.Location = New System.Drawing.Point(312, 105)
		Me.ButNetscape4.Size = New System.Drawing.Size(30, 23)
		Me.ButNetscape4.Name = "ButNetscape4"
		Me.ButNetscape4.Text = "..."
		'
		'Label8
		'
		Me.Label8.Location = New System.Drawing.Point(8, 136)
		Me.Label8.Size = New System.Drawing.Size(300, 16)
		Me.Label8.Name = "Label8"
		Me.Label8.Text = "Netscape 6 and later:"
		'
		'TextNetscape6
		'
		Me.TextNetscape6.Location = New System.Drawing.Point(8, 154)
		Me.TextNetscape6.Size = New System.Drawing.Size(300, 20)
		Me.TextNetscape6.Name = "TextNetscape6"
		'
		'ButNetscape6
		'
		Me.ButNetscape6.Location = New System.Drawing.Point(312, 153)
		Me.ButNetscape6.Size = New System.Drawing.Size(30, 23)
		Me.ButNetscape6.Name = "ButNetscape6"
		Me.ButNetscape6.Text = "..."
		'
		'TabMiscellaneous
		'
		Me.TabMiscellaneous.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label9, Me.LmShadowLine3, Me.CheckRecentlyUsedFile, Me.NumericUpDownUsedFile, Me.Label10, Me.LmShadowLine4, Me.CheckAutomticSave, Me.CheckAutoLink, Me.CheckShowEffect})
		Me.TabMiscellaneous.Name = "TabMiscellaneous"
		Me.TabMiscellaneous.Text = "Miscellaneous"
		'
		'Label9
		'
		Me.Label9.Location = New System.Drawing.Point(8, 10)
		Me.Label9.Size = New System.Drawing.Size(300, 16)
		Me.Label9.Name = "Label9"
		Me.Label9.Text = "History"
		'
		'LmShadowLine3
		'
		Me.LmShadowLine3.Location = New System.Drawing.Point(8, 30)
		Me.LmShadowLine3.Size = New System.Drawing.Size(340, 2)
		Me.LmShadowLine3.Name = "LmShadowLine3"
		'
		'CheckRecentlyUsedFile
		'
		Me.CheckRecentlyUsedFile.Location = New System.Drawing.Point(8, 40)
		Me.CheckRecentlyUsedFile.Size = New System.Drawing.Size(200, 20)
		Me.CheckRecentlyUsedFile.Name = "CheckRecentlyUsedFile"
		Me.CheckRecentlyUsedFile.Text = "Recently used files:"
		'
		'NumericUpDownUsedFile
		'
		Me.NumericUpDownUsedFile.Location = New System.Drawing.Point(220, 40)
		Me.NumericUpDownUsedFile.Size = New System.Drawing.Size(50, 20)
		Me.NumericUpDownUsedFile.Name = "NumericUpDownUsedFile"
		Me.NumericUpDownUsedFile.Maximum = New Decimal(New Integer() {16, 0, 0, 0})
		'
		'Label10
		'
		Me.Label10.Location = New System.Drawing.Point(8, 76)
		Me.Label10.Size = New System.Drawing.Size(300, 16)
		Me.Label10.Name = "Label10"
		Me.Label10.Text = "Editing"
		'
		'LmShadowLine4
		'
		Me.LmShadowLine4.Location = New System.Drawing.Point(8, 96)
		Me.LmShadowLine4.Size = New System.Drawing.Size(340, 2)
		Me.LmShadowLine4.Name = "LmShadowLine4"
		'
		'CheckAutomticSave
		'
		Me.CheckAutomticSave.Location = New System.Drawing.Point(8, 106)
		Me.CheckAutomticSave.Size = New System.Drawing.Size(300, 20)
		Me.CheckAutomticSave.Name = "CheckAutomticSave"
		Me.CheckAutomticSave.Text = "Save automatically"
		'
		'CheckAutoLink
		'
		Me.CheckAutoLink.Location = New System.Drawing.Point(8, 130)
		Me.CheckAutoLink.Size = New System.Drawing.Size(300, 20)
		Me.CheckAutoLink.Name = "CheckAutoLink"
		Me.CheckAutoLink.Text = "Link automatically"
		'
		'CheckShowEffect
		'
		Me.CheckShowEffect.Location = New System.Drawing.Point(8, 154)
		Me.CheckShowEffect.Size = New System.Drawing.Size(300, 20)
		Me.CheckShowEffect.Name = "CheckShowEffect"
		Me.CheckShowEffect.Text = "Show effects"
		'
		'TabCompression
		'
		Me.TabCompression.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label11, Me.LmShadowLine5, Me.Label23, Me.NumericUpDownCompression, Me.Label24, Me.Label33})
		Me.TabCompression.Name = "TabCompression"
		Me.TabCompression.Text = "Compression"
		'
		'Label11
		'
		Me.Label11.Location = New System.Drawing.Point(8, 10)
		Me.Label11.Size = New System.Drawing.Size(300, 16)
		Me.Label11.Name = "Label11"
		Me.Label11.Text = "Compression"
		'
		'LmShadowLine5
		'
		Me.LmShadowLine5.Location = New System.Drawing.Point(8, 30)
		Me.LmShadowLine5.Size = New System.Drawing.Size(340, 2)
		Me.LmShadowLine5.Name = "LmShadowLine5"
		'
		'Label23
		'
		Me.Label23.Location = New System.Drawing.Point(8, 42)
		Me.Label23.Size = New System.Drawing.Size(120, 16)
		Me.Label23.Name = "Label23"
		Me.Label23.Text = "Level (0 to 100):"
		'
		'NumericUpDownCompression
		'
		Me.NumericUpDownCompression.Location = New System.Drawing.Point(140, 40)
		Me.NumericUpDownCompression.Size = New System.Drawing.Size(50, 20)
		Me.NumericUpDownCompression.Name = "NumericUpDownCompression"
		Me.NumericUpDownCompression.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
		'
		'Label24
		'
		Me.Label24.Location = New System.Drawing.Point(8, 70)
		Me.Label24.Size = New System.Drawing.Size(330, 16)
		Me.Label24.Name = "Label24"
		Me.Label24.Text = "A higher level gives smaller files."
		'
		'Label33
		'
		Me.Label33.Location = New System.Drawing.Point(8, 90)
		Me.Label33.Size = New System.Drawing.Size(330, 16)
		Me.Label33.Name = "Label33"
		Me.Label33.Text = "A lower level publishes faster."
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
		'FormPreference
		'
		Me.AcceptButton = Me.ButOk
		Me.CancelButton = Me.ButCancel
		Me.ClientSize = New System.Drawing.Size(376, 325)
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabControlPreference, Me.ButOk, Me.ButCancel, Me.ButHelp})
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FormPreference"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Preferences"
	End Sub
End Class
