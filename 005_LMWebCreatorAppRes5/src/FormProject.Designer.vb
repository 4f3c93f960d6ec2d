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
End Class
