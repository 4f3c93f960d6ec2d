' Shows a preferences dialog that copies values from a CLMPreference object into its controls the
' first time it is activated, lets the user edit them, and writes them back when OK is taken. The
' caller must set m_prefs and m_kernel before the form is shown, because OnActivated reads both
' and hands the kernel to the file picker and the color chooser. ButOk_Click, the Closing handler
' and ProcessDialogKey all check the same rule: a grid width or height that is not numeric keeps
' the dialog open and leaves the preferences unchanged.
Imports LMHypKernelWrp5
Imports LMHypAppWRP5
Imports LMUtilRes5
Imports LMWebCreatorKernelRes5

Public Class FormPreference
	Inherits System.Windows.Forms.Form

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

    Private OpenFile As New ClassOpenFile
    Private ResMan As System.Resources.ResourceManager = New System.Resources.ResourceManager("LMWebCreatorAppRes5.strings", Me.GetType().Assembly)
    ''' <summary>
    ''' Makes OnActivated load the controls only once, so that coming back from the color or file
    ''' dialog does not overwrite edits the user has not saved yet.
    ''' </summary>
    Private m_blnInitDone As Boolean = False
    Private KernelUtil As New LMWebCreatorKernelRes5.Util

    ''' <summary>
    ''' Both fields must be assigned before the first activation, since OnActivated and ButOk_Click
    ''' use them directly.
    ''' </summary>
    Public m_prefs As CLMPreference
    Public m_kernel As CLMKernel

    Protected Overrides Sub OnActivated(ByVal e As EventArgs)
        If m_blnInitDone Then Exit Sub
        OpenFile.m_kernel = m_kernel

        CheckRecentlyUsedFile.Checked = m_prefs.HistoryActive
        NumericUpDownUsedFile.Text = m_prefs.HistoryElement
        CheckAutomticSave.Checked = m_prefs.AutoSave
        CheckGridVisible.Checked = m_prefs.GridVisible
        CheckGridActive.Checked = m_prefs.GridActive
        TextGridW.Text = m_prefs.GridW
        TextGridH.Text = m_prefs.GridH

        Dim gridcolor As New Color
        ' Only red, green and blue are stored, so the panel color is always fully opaque.
        gridcolor = Color.FromArgb(m_prefs.GridColorR, m_prefs.GridColorG, m_prefs.GridColorB)
        PanelGridColor.BackColor = gridcolor

        TextIE.Text = m_prefs.InternetExplorer
        TextNetscape4.Text = m_prefs.Netscape
        TextNetscape6.Text = m_prefs.Netscape6andMore
        NumericUpDownCompression.Text = m_prefs.Compression

        m_blnInitDone = True

    End Sub
    Private Sub Button3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button3.Click
        Dim gridcolor As New Color
        ' Rebuilds an opaque color from the panel's channels and offers it to ChooseColor as the
        ' starting value. Whatever ChooseColor returns is shown and is only saved later by
        ' ButOk_Click.
        gridcolor = Color.FromArgb(PanelGridColor.BackColor.R, PanelGridColor.BackColor.G, PanelGridColor.BackColor.B)
        gridcolor = KernelUtil.ChooseColor(m_kernel, Me, gridcolor)
        PanelGridColor.BackColor = gridcolor
    End Sub

    Private Sub ButOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButOk.Click
        ' A grid size that is not a number is not written, and the dialog stays open.
        If Not (IsNumeric(TextGridW.Text) And IsNumeric(TextGridH.Text)) Then
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If

        m_prefs.HistoryActive = CheckRecentlyUsedFile.Checked
        m_prefs.HistoryElement = NumericUpDownUsedFile.Text
        m_prefs.AutoSave = CheckAutomticSave.Checked
        m_prefs.GridVisible = CheckGridVisible.Checked
        m_prefs.GridActive = CheckGridActive.Checked
        m_prefs.GridW = TextGridW.Text
        m_prefs.GridH = TextGridH.Text

        ' The limit is checked after the text has been assigned, so it applies to the stored
        ' value. For example, a width of 1 or -5 is saved as 2.
        If m_prefs.GridW < 2 Then
            m_prefs.GridW = 2
        End If
        If m_prefs.GridH < 2 Then
            m_prefs.GridH = 2
        End If

        ' The color is read back from the panel, so any choice made in Button3_Click is kept only
        ' through this step.
        m_prefs.GridColorR = PanelGridColor.BackColor.R
        m_prefs.GridColorG = PanelGridColor.BackColor.G
        m_prefs.GridColorB = PanelGridColor.BackColor.B

        m_prefs.InternetExplorer = TextIE.Text
        m_prefs.Netscape = TextNetscape4.Text
        m_prefs.Netscape6andMore = TextNetscape6.Text
        m_prefs.Compression = NumericUpDownCompression.Text
    End Sub

    Private Sub TabMiscellaneous_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TabMiscellaneous.Click

    End Sub

    Private Sub butFNSelUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butFNSelUp.Click
        TextIE.Text = OpenFile.GetExeFile(Me, TextIE.Text, False)
    End Sub


    Private Sub ButNetscape4_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButNetscape4.Click
        TextNetscape4.Text = OpenFile.GetExeFile(Me, TextNetscape4.Text, False)
    End Sub

    Private Sub ButNetscape6_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButNetscape6.Click
        TextNetscape6.Text = OpenFile.GetExeFile(Me, TextNetscape6.Text, False)
    End Sub

    Private Sub TabControlPreference_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TabControlPreference.SelectedIndexChanged
        If TabControlPreference.TabPages(TabControlPreference.SelectedIndex) Is TabBrowser Then
            Me.BringToFront()
        End If
    End Sub

    Private Sub HelpDlg()
        m_kernel.Help(15)
    End Sub

    ''' <summary>
    ''' The button and the F1 help request both go through HelpDlg, so the help topic is chosen in
    ''' one place.
    ''' </summary>
    Private Sub ButHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButHelp.Click
        HelpDlg()
    End Sub

    Private Sub FormPreference_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        HelpDlg()
    End Sub

    ' Where the OK result closes the dialog as soon as it is set, a grid size that is not a
    ' number cancels the close.
    Private Sub FormPreference_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        e.Cancel = Me.DialogResult = DialogResult.OK And Not (IsNumeric(TextGridW.Text) And IsNumeric(TextGridH.Text))
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        ' Escape closes the dialog with Cancel and never calls ButOk_Click, so m_prefs is not
        ' changed.
        If keyData = Keys.Escape Then
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
            Return True
        End If
        If keyData = Keys.Enter Then
            ' OK is set before ButOk_Click runs so that its validation can reset the result to
            ' None. For example, Enter with a width of "abc" ends with None, and the Close call
            ' below is skipped.
            Me.DialogResult = DialogResult.OK
            ButOk_Click(Nothing, Nothing)
            If Me.DialogResult = DialogResult.OK Then Me.Close()
            Return True
        End If
        ' Other keys, such as Tab for moving between controls, get the form's normal handling.
        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
