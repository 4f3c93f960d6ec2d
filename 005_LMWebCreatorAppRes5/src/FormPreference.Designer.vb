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
End Class
