' Edits a project's first page, background sound with its loop flag, player width and height, and
' its description and keywords meta tags. On the first activation it gets the player and meta tag
' from the project, copies all values into the controls and remembers the first page. OK checks
' the size, then FillObject writes the controls back to the project, player and meta tag. Enter
' and Escape go through ProcessDialogKey, so Enter takes the same checks as the OK button.
Imports LMUtilRes5.LMShadowLine
Imports LMHypAppWRP5.ILMProject
Imports LMHypAppWRP5.ILMPlayer
Imports LMHypAppWRP5.ILMMetaTag
Imports LMHypKernelWrp5.ILMKernel
Imports LMWebCreatorKernelRes5.ClassOpenFile
Imports LMWebCreatorKernelRes5.Util
Imports LMUtilRes5.LMPathBox
Public Class FormProject
#Region " Windows Form Designer generated code "
	Dim ResMan As System.Resources.ResourceManager = New System.Resources.ResourceManager("LMWebCreatorAppRes5.strings", Me.GetType().Assembly)
	Dim OpenFile As LMWebCreatorKernelRes5.ClassOpenFile = New LMWebCreatorKernelRes5.ClassOpenFile()
	Dim KernelUtil As LMWebCreatorKernelRes5.Util = New LMWebCreatorKernelRes5.Util()
	''' <summary>
	''' Activated fires each time the form regains focus, so this flag limits loading to the first
	''' time and keeps later activations from overwriting the user's edits.
	''' </summary>
	Dim m_blnInitDone As Boolean = False
	Public lang As String, slang As String
    Public project As LMHypAppWRP5.CLMProject
	Dim player As LMHypAppWRP5.CLMPlayer
	Dim metatag As LMHypAppWRP5.CLMMetaTag
    Public m_kernel As LMHypKernelWrp5.CLMKernel
	''' <summary>
	''' The first page as loaded, compared on OK to decide whether to show the first-page warning.
	''' </summary>
	Dim m_firstPage As String
    Public Class AutoImagesStruct
        Public Text As String
        Public File As String
    End Class
    Dim arrayimages(6) As AutoImagesStruct
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		'Add any initialization after the InitializeComponent() call
	End Sub
#End Region
	Private Sub FillObject()
		project.FirstPageFilename = TextFirstPage.Text
		project.SoundFilename = TextSoundName.Text
		' CInt of a checked box gives -1 and of an unchecked one 0; on load, CBool turns any
		' nonzero value back into a checked box.
		project.LoopSound = CInt(chkLoop.Checked)
		' CInt would throw on text that is not a number, which is why ButOk_Click checks IsNumeric
		' before calling FillObject; a value such as "320.6" is rounded to 321.
		player.w = CInt(TextW.Text)
		player.h = CInt(TextH.Text)
		metatag.Description = TextDescription.Text
		metatag.Keywords = TextKeywords.Text
	End Sub
	Protected Overrides Sub OnActivated(ByVal e As EventArgs)
		If m_blnInitDone Then Exit Sub
        ' FillObject later writes to these same player and metatag fields, so they must be filled
        ' here first.
        project.GetPlayer(player)
        project.GetMetatag(metatag)
		OpenFile.m_kernel = m_kernel
		Dim arrayFileName() As String
		' Keep only the part after the last directory separator: "/web/site.prj" shows "site.prj".
		arrayFileName = Split(project.filename, IO.Path.DirectorySeparatorChar, -1, CompareMethod.Text)
		Dim FileName = arrayFileName(UBound(arrayFileName))
		Me.Text &= " (" & FileName & ")"
		m_firstPage = project.FirstPageFilename
		TextFirstPage.Text = project.FirstPageFilename
		TextSoundName.Text = project.SoundFilename
		chkLoop.Checked = CBool(project.LoopSound)
		TextW.Text = player.w
		TextH.Text = player.h
		TextDescription.Text = metatag.Description
		TextKeywords.Text = metatag.Keywords
		m_blnInitDone = True
	End Sub
	Private Sub ButFirstPageFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButFirstPageFile.Click
		TextFirstPage.Text = OpenFile.GetPageFile(Me, TextFirstPage.Text, True)
	End Sub
	Private Sub ButLibSoundFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButLibSoundFile.Click
		m_kernel.ChooseSoundFromTemplate(Me.Handle, TextSoundName.Text)
	End Sub
	Private Sub ButSoundFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButSoundFile.Click
		TextSoundName.Text = OpenFile.GetSoundFile(Me, TextSoundName.Text, True)
	End Sub
	Private Sub ButDelSoundFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButDelSoundFile.Click
		TextSoundName.Text = ""
	End Sub
	Private Sub ButOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButOk.Click
		' A width or height that is not a number is not stored, and the dialog stays open.
		If Not (IsNumeric(TextW.Text) And IsNumeric(TextH.Text)) Then
			Me.DialogResult = DialogResult.None
			Exit Sub
		End If
		' The warning shows only if the project already had a first page that now differs, for
		' example "index.htm" changed to "home.htm". Setting a first page for a project that had
		' none shows nothing.
		If m_firstPage <> "" And m_firstPage <> TextFirstPage.Text Then
			MsgBox(ResMan.GetString("RES_FIRST_PAGE_CHANGED"), MsgBoxStyle.Information, ResMan.GetString("RES_WARNING"))
		End If
		FillObject()
	End Sub
	Private Sub TextSoundName_TextChanged() Handles TextSoundName.TextChanged
		' With no sound chosen, there is nothing to remove or loop, so both controls are disabled.
		If TextSoundName.Text = "" Then
			ButDelSoundFile.Enabled = False
			chkLoop.Enabled = False
		Else
			ButDelSoundFile.Enabled = True
			chkLoop.Enabled = True
		End If
	End Sub
	Private Sub HelpDlg()
		m_kernel.Help(62)
	End Sub
	Private Sub ButHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButHelp.Click
		HelpDlg()
	End Sub
	Private Sub FormProject_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
		HelpDlg()
	End Sub
	' Where the OK result closes the dialog as soon as it is set, a size that is not a number
	' cancels the close.
	Private Sub FormProject_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		e.Cancel = Me.DialogResult = DialogResult.OK And Not (IsNumeric(TextW.Text) And IsNumeric(TextH.Text))
	End Sub
	Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
		Select Case keyData
			Case Keys.Escape
				Me.DialogResult = DialogResult.Cancel
				Me.Close()
				Return True
			' DialogResult is set to OK before ButOk_Click so that a size that is not a number can
			' reset it to None, and the form closes only if it is still OK.
			Case Keys.Enter
				Me.DialogResult = DialogResult.OK
				ButOk_Click(Nothing, Nothing)
				If Me.DialogResult = DialogResult.OK Then Me.Close()
				Return True
			Case Else
				Return MyBase.ProcessDialogKey(keyData)
		End Select
	End Function

End Class
