''' <summary>
''' Action tab of an element's dialog: the action bound to each of the element's events, and its
''' tooltip. Edits are kept here until OK writes them to the element.
''' </summary>
Public Class LMTabAction
    Inherits UserControl

    Private Const HELP_TOPIC As Integer = 25
    Private m_kernel As CLMKernel
    Private m_obj As CLMObject
    Private m_tooltip As CLMToolTip
    Private m_actions() As String
    Private m_descs() As String
    Private WithEvents lstEvents As New ListBox
    Private lblDesc As New Label
    Private WithEvents txtAction As New TextBox
    Private grpToolTip As New GroupBox
    Private txtToolTip As New TextBox

    Public Sub New()
        MyBase.New()
        lstEvents.Name = "lstEvents"
        lstEvents.SetBounds(8, 8, 272, 80)
        lblDesc.SetBounds(8, 92, 272, 30)
        txtAction.Name = "txtAction"
        txtAction.Multiline = True
        txtAction.SetBounds(8, 124, 272, 50)
        grpToolTip.Text = "Tooltip"
        grpToolTip.SetBounds(8, 180, 272, 50)
        txtToolTip.Name = "txtToolTip"
        txtToolTip.SetBounds(8, 20, 256, 20)
        grpToolTip.Controls.Add(txtToolTip)
        Controls.AddRange(New Control() {lstEvents, lblDesc, txtAction, grpToolTip})
    End Sub

    ''' <summary>
    ''' Loads the element's events (names and descriptions) and their actions. bToolTip shows the
    ''' tooltip, bActions lets the actions be edited.
    ''' </summary>
    Public Sub SetTabActionData(ByVal lang As String, ByVal slang As String, ByVal kernel As CLMKernel, ByVal obj As CLMObject, ByVal param As String, ByVal bToolTip As Boolean, ByVal bMouse As Boolean, ByVal bActions As Boolean, ByVal tooltip As CLMToolTip, ByVal names() As String, ByVal descs() As String)
        Dim i As Integer
        m_kernel = kernel
        m_obj = obj
        m_tooltip = tooltip
        m_descs = descs
        lstEvents.Items.Clear()
        ReDim m_actions(UBound(names))
        For i = 0 To UBound(names)
            m_actions(i) = obj.GetEventAction(i)
            lstEvents.Items.Add(names(i))
        Next i
        lstEvents.Enabled = bActions
        txtAction.Enabled = bActions
        grpToolTip.Visible = bToolTip And Not tooltip Is Nothing
        If Not tooltip Is Nothing Then
            txtToolTip.Text = tooltip.Text
        End If
    End Sub

    ''' <summary>Writes the edited actions and tooltip to the element.</summary>
    Public Sub OK()
        Dim i As Integer
        For i = 0 To UBound(m_actions)
            m_obj.SetEventAction(i, m_actions(i))
        Next i
        If Not m_tooltip Is Nothing Then
            m_tooltip.Text = txtToolTip.Text
        End If
    End Sub

    ''' <summary>Called when the tab is shown: the first event is selected.</summary>
    Public Sub ActivateForm()
        If lstEvents.SelectedIndex < 0 And lstEvents.Items.Count > 0 Then
            lstEvents.SelectedIndex = 0
        End If
        lstEvents.Focus()
    End Sub

    Public Sub Help()
        m_kernel.Help(HELP_TOPIC)
    End Sub

    Private Sub lstEvents_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstEvents.SelectedIndexChanged
        If lstEvents.SelectedIndex < 0 Then Return
        lblDesc.Text = m_descs(lstEvents.SelectedIndex)
        txtAction.Text = m_actions(lstEvents.SelectedIndex)
    End Sub

    Private Sub txtAction_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtAction.TextChanged
        If lstEvents.SelectedIndex < 0 Then Return
        m_actions(lstEvents.SelectedIndex) = txtAction.Text
    End Sub
End Class
