''' <summary>
''' Link tab of an element's dialog: the page file or address the element's branch goes to,
''' written to the branch as it is edited.
''' </summary>
Public Class LMTabBranch
    Inherits UserControl

    Private Const HELP_TOPIC As Integer = 26
    Private m_kernel As CLMKernel
    Private m_branch As CLMBranch
    ''' <summary>
    ''' The browser shares the tab's kernel only after SetKernel; before that it opens with no
    ''' remembered folder.
    ''' </summary>
    Private OpenFile As New ClassOpenFile
    Private WithEvents txtTarget As New TextBox
    Private WithEvents butBrowse As New Button

    Public Sub New()
        MyBase.New()
        Controls.Add(New Label With {.Text = "Link to (page or address):", .Location = New Point(8, 8), .AutoSize = True})
        txtTarget.Name = "txtTarget"
        txtTarget.SetBounds(8, 28, 240, 20)
        butBrowse.Text = "..."
        butBrowse.SetBounds(252, 27, 28, 22)
        Controls.AddRange(New Control() {txtTarget, butBrowse})
    End Sub

    Public Sub SetKernel(ByVal kernel As CLMKernel)
        m_kernel = kernel
        OpenFile.m_kernel = kernel
    End Sub

    Public Sub SetBranch(ByVal branch As CLMBranch)
        ' Setting Text raises TextChanged; with m_branch cleared the handler returns, so loading
        ' the target writes nothing to this branch or to an earlier one.
        m_branch = Nothing
        txtTarget.Text = branch.Target
        m_branch = branch
    End Sub

    Public Sub Help()
        m_kernel.Help(HELP_TOPIC)
    End Sub

    Private Sub txtTarget_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtTarget.TextChanged
        If m_branch Is Nothing Then Return
        ' Each keystroke goes straight to the branch, so there is no OK step to undo it.
        m_branch.Target = txtTarget.Text
    End Sub

    Private Sub butBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butBrowse.Click
        ' On Cancel or a refused file the current text comes back, leaving the target as it was.
        txtTarget.Text = OpenFile.GetPageFile(ParentForm, txtTarget.Text, True)
    End Sub
End Class
