' Edits one animation object held in m_anim, which is either a single video file or an ordered
' list of still images played at a set rate, across general, animation, action and branch tabs.
' Load gets the kernel from the animation, fills every tab, and only then sets m_blnInitDone, so
' the change handlers ignore the control updates made while filling. After that, most
' animation-tab controls write straight into m_anim, and changes that affect playback call
' UpdatePreview, which stops any running playback and reloads the preview shown in panPreview. The
' image list box holds Node items, and after every list edit the whole ordered list of full paths
' is pushed back to m_anim. Closing stops playback, destroys the preview window and removes the
' VideoTerminate handler that Load added.
Imports LMHypAnimWRP5.CLMAnim
Imports LMWebCreatorKernelRes5.LMTabBranch
Imports LMWebCreatorKernelRes5.LMTabAction
Imports LMHypKernelWrp5
Imports LMWebCreatorKernelRes5
Imports LMUtilRes5.LMPathBox
Imports LMWebCreatorKernelRes5.LMTabGeneral
Imports LMWebCreatorKernelRes5.ClassOpenFile
Imports System.Drawing.Drawing2D
Imports System.Resources

Public Class FormAnim

    ''' <summary>
    ''' List box item that shows only the file name but keeps the full path; the ListBox displays
    ''' whatever ToString returns, and every edit rebuilds the animation's file list from LongName.
    ''' </summary>
    Private Class Node
        Public ShortName As String
        Public LongName As String

        ''' <summary>
        ''' ShortName is the text after the last directory separator: "/img/a.png" gives "a.png". A
        ''' name with no separator is used whole.
        ''' </summary>
        Public Sub New(ByVal filename As String)
            Dim Parts() As String = Split(filename, IO.Path.DirectorySeparatorChar, -1, CompareMethod.Text)

            ShortName = Parts(UBound(Parts))
            LongName = filename
        End Sub
        Public Overrides Function ToString() As String
            Return (ShortName)
        End Function
    End Class
    ''' <summary>
    ''' Must be set by the caller before the form loads, because Load calls into it with no null
    ''' check.
    ''' </summary>
    Public m_anim As LMHypAnimWRP5.CLMAnim
    ''' <summary>
    ''' Filled in Load from m_anim.GetKernel, so any value assigned before Load is replaced.
    ''' </summary>
    Public m_kernel As LMHypKernelWrp5.CLMKernel
    ''' <summary>
    ''' Caption captured once in Load, before SetTitle appends the object name, so repeated SetTitle
    ''' calls do not stack names.
    ''' </summary>
    Private m_title As String
    ''' <summary>
    ''' lang and slang are passed unchanged to the action tab in FillActionTab.
    ''' </summary>
    Public lang As String
    Public slang As String


    ''' <summary>
    ''' Stays False while the tabs are filled, so CheckedChanged and Validating handlers triggered
    ''' by that filling return without writing back to m_anim or refreshing the preview.
    ''' </summary>
    Private m_blnInitDone As Boolean = False
    ''' <summary>
    ''' Its kernel is assigned in Load, before any file picker can be opened.
    ''' </summary>
    Private OpenFile As New ClassOpenFile

    ''' <summary>
    ''' Messages and the unit labels "sec" and "KB" come from the "strings" resources of this form's
    ''' own assembly.
    ''' </summary>
    Private ResMan As New ResourceManager("LMWebCreatorAnimRes5.strings", _
                                      Me.GetType().Assembly)

    ''' <summary>
    ''' This constructor keeps the thread culture and does not subscribe to ObjectNameChanged, so
    ''' the title is set only once, at load.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        AddHandler Me.Closing, AddressOf FormAnim_Closing

    End Sub

    ''' <summary>
    ''' Both thread cultures are set before InitializeComponent so the designer code loads resources
    ''' in the requested language; the change stays in effect on the calling thread after the form
    ''' closes.
    ''' </summary>
    Public Sub New(ByVal lang As String)
        MyBase.New()
        Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(lang)
        Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(lang)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        AddHandler LmTabGeneral1.ObjectNameChanged, AddressOf Me.SetTitle
        ' The parameter lang shadows the public field, so the field is not set by this
        ' constructor.
        AddHandler Me.Closing, AddressOf FormAnim_Closing

    End Sub

    ''' <summary>
    ''' Only the action tab gets an explicit OK call; the animation-tab controls have already
    ''' written their values to m_anim as they changed.
    ''' </summary>
    Private Sub ButOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButOk.Click
        LmTabAction.OK()
        Me.Close()
    End Sub

    Private Sub FormAnim_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Fills m_kernel through its argument; OpenFile and every tab depend on this, so it must
        ' run first.
        m_anim.GetKernel(m_kernel)
        OpenFile.m_kernel = m_kernel
        ' Playback ending raises VideoTerminate, which resets the Play and Stop buttons; the
        ' handler is removed again in FormAnim_Closing.
        AddHandler m_anim.VideoTerminate, AddressOf OnVideoTerminate
        m_title = Me.Text
        ' FillBranchTab reads chkLoop, so the animation tab is filled before it.
        FillGeneralTab()
        FillAnimationTab()
        FillActionTab()
        FillBranchTab()
        SetTitle()
        ' Set last, so everything above runs with the change handlers disabled.
        m_blnInitDone = True
    End Sub

    Private Sub FormAnim_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' butStop is enabled only while playback runs, so it serves as the "playing" flag.
        If butStop.Enabled Then m_anim.StopAnim()
        If chkPreview.Checked Then m_anim.DestroyPreviewWindow()
        RemoveHandler m_anim.VideoTerminate, AddressOf OnVideoTerminate
    End Sub


    Private Sub FillActionTab()
        Dim Event_list() As String, Event_desc() As String
        Dim obj_tooltip As CLMToolTip

        ' The tooltip, the event names and the event descriptions are all read from the animation
        ' and handed to the action tab together with the empty string and three True flags.
        m_anim.GetToolTip(obj_tooltip)
        m_anim.GetEventsName(Event_list)
        m_anim.GetEventsDescription(Event_desc)
        LmTabAction.SetTabActionData(lang, slang, m_kernel, m_anim, "", True, True, True, obj_tooltip, Event_list, Event_desc)
    End Sub

    Private Sub FillGeneralTab()
        Dim w As Long, h As Long, x As Long, y As Long

        ' GetDefaultWH gives the animation's own size, and the kernel then places an object of
        ' that size, filling x and y through its arguments.
        m_anim.GetDefaultWH(w, h)
        m_kernel.GetDefaultPosition(x, y, w, h)
        LmTabGeneral1.SetDefaultSizeAndPos(x, y, w, h)
        LmTabGeneral1.SetKernel(m_kernel)
        LmTabGeneral1.SetObjet(m_anim, "Ani")
    End Sub

    Private Sub FillBranchTab()
        Dim obj_branch As CLMBranch

        LmTabBranchClick.SetKernel(m_kernel)
        LmTabBranchTerminate.SetKernel(m_kernel)
        ' Branch 0 feeds the click tab and branch 1 the terminate tab; the same variable is reused
        ' for both reads.
        m_anim.GetBranch(0, obj_branch)
        LmTabBranchClick.SetBranch(obj_branch)
        m_anim.GetBranch(1, obj_branch)
        LmTabBranchTerminate.SetBranch(obj_branch)
        txtNLoop.Text = m_anim.nLoop
        txtNLoop.Enabled = chkLoop.Checked
        lblNloops1.Enabled = chkLoop.Checked
        lblNloops2.Enabled = chkLoop.Checked
    End Sub

    Private Sub FillAnimationTab()
        Dim filenames() As String

        'Image-File group
        If m_kernel.IsApplicationOptionSet("HideAnimLib") = 1 Then
            btnSelFromLib.Visible = False
            butFNSelUp.Left = btnSelFromLib.Left
        End If
        ' isIAnim selects image-series mode, which shows the image list and rate box and hides the
        ' control-bar option; otherwise the video panel and file name are shown.
        If m_anim.isIAnim Then
            panAnimSeries.Visible = True
            panAnimationVideo.Visible = False
            radAnimSeries.Checked = True
            chkControlBar.Visible = False
            m_anim.GetListAnimFilenames(filenames)
            Dim i As Integer
            For i = 0 To UBound(filenames)
                Dim myNode As New Node(filenames(i))
                lbImages.Items.Add(myNode)
            Next
            txtImagesRate.Enabled = True
            LabelRate.Enabled = True
        Else
            chkControlBar.Visible = True
            panAnimationVideo.Visible = True
            panAnimSeries.Visible = False
            radAnimationVideo.Checked = True
            txtFilename.Text = m_anim.Filename
            txtImagesRate.Enabled = False
            LabelRate.Enabled = False
        End If

        ' When QuickTime is unavailable, the technology controls are hidden and the Microsoft
        ' radio is forced on; the file pickers then use LabelTechnologie.Visible to decide whether
        ' to set the technology from the file extension.
        If m_anim.isQuicktimeAvailable = True Then
            'Image Technology
            If (m_anim.isUsingQuicktime = True) Then
                RadioQuickTime.Checked = True
            Else
                RadioMicrosoft.Checked = True
            End If
        Else
            LabelTechnologie.Visible = False
            RadioMicrosoft.Visible = False
            RadioQuickTime.Visible = False
            RadioMicrosoft.Checked = True
        End If

        'Option Group
        chkControlBar.Checked = m_anim.ControlBar
        chkAutoStart.Checked = m_anim.AutoStart
        chkLoop.Checked = m_anim.Loop
        'Image Rate
        If (m_anim.FramesBySec = 0) Then
            txtImagesRate.Text = 1
        Else
            txtImagesRate.Text = 1 / m_anim.FramesBySec
        End If

        'files info
        ShowInfoTimeAndSize()

        'Validate states of buttons related to images
        CheckImageButtonStates()
    End Sub

    ''' <summary>
    ''' Any running playback is stopped first, Play is enabled only while preview is on, and preview
    ''' files are reloaded so they match the current settings.
    ''' </summary>
    Private Sub UpdatePreview()
        If butStop.Enabled Then
            m_anim.StopAnim()
        End If
        butPlay.Enabled = chkPreview.Checked
        butStop.Enabled = False
        If (chkPreview.Checked) Then
            m_anim.LoadPreviewFiles()
        End If
        ' Invalidate followed by Update repaints the panel immediately instead of waiting for the
        ' next paint message.
        panPreview.Invalidate()
        panPreview.Update()
    End Sub

    ''' <summary>
    ''' Used after a first file choice, so a new object takes the animation's default size and a
    ''' kernel-chosen position; both the general tab and m_anim receive the values.
    ''' </summary>
    Private Sub UpdateSizeTabGeneral()
        Dim w As Long, h As Long, x As Long, y As Long

        m_anim.GetDefaultWH(w, h)
        m_kernel.GetDefaultPosition(x, y, w, h)
        LmTabGeneral1.ModifyObjectSizeAndPos(x, y, w, h)
        'Call also update in case the same as before
        m_anim.x = x
        m_anim.y = y
        m_anim.w = w
        m_anim.h = h
    End Sub

    Private Sub btnSelFromLib_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelFromLib.Click
        Dim b_update_size As Boolean
        Dim status As Byte
        Dim strExt As String
        Dim indexExt As Integer

        ' The size is reset only when no file was chosen before, so a size the user already set on
        ' a later change of file is kept.
        If txtFilename.Text = "" Then b_update_size = True
        ' A nonzero status means a template was picked; otherwise nothing on the form changes.
        m_anim.ChooseFromTemplate(status)
        If (status <> 0) Then
            If LabelTechnologie.Visible Then
                'Set the technology
                indexExt = InStrRev(m_anim.Filename, ".")
                strExt = Mid(m_anim.Filename, indexExt + 1, Len(m_anim.Filename) - indexExt)
                If Not strExt Is Nothing Then
                    strExt = UCase(strExt)
                    If strExt = "MOV" Or strExt = "FLC" Then
                        m_anim.isUsingQuicktime = True
                    Else
                        m_anim.isUsingQuicktime = False
                    End If
                End If
            End If
            ' The tab is refilled after the technology is set, so the radios reflect the new
            ' choice.
            FillAnimationTab()
            If b_update_size Then UpdateSizeTabGeneral()
            UpdatePreview()
        End If

    End Sub

    ''' <summary>
    ''' Same sequence as the library pick, except the text box and m_anim.Filename are always
    ''' overwritten with what GetAnimFile returns, and the tab is always refilled.
    ''' </summary>
    Private Sub butFNSelUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butFNSelUp.Click
        Dim strExt As String
        Dim indexExt As Integer
        Dim b_update_size As Boolean

        If txtFilename.Text = "" Then b_update_size = True

        ' GetAnimFile receives the current file name as its starting value.
        txtFilename.Text = OpenFile.GetAnimFile(Me, txtFilename.Text, True)
        m_anim.Filename = txtFilename.Text
        If LabelTechnologie.Visible Then
            'Set the technology
            indexExt = InStrRev(m_anim.Filename, ".")
            ' Same extension rule as in btnSelFromLib_Click: MOV or FLC selects QuickTime,
            ' anything else selects Microsoft.
            strExt = Mid(m_anim.Filename, indexExt + 1, Len(m_anim.Filename) - indexExt)
            If Not strExt Is Nothing Then
                strExt = UCase(strExt)
                If strExt = "MOV" Or strExt = "FLC" Then
                    m_anim.isUsingQuicktime = True
                Else
                    m_anim.isUsingQuicktime = False
                End If
            End If
        End If

        FillAnimationTab()
        If b_update_size Then UpdateSizeTabGeneral()
        UpdatePreview()
    End Sub

    Private Sub radAnimationVideo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radAnimationVideo.CheckedChanged
        If m_blnInitDone = False Then Exit Sub
        If radAnimationVideo.Checked Then
            m_anim.isIAnim = False
            panAnimationVideo.Visible = True
            panAnimSeries.Visible = False
            txtImagesRate.Enabled = False
            LabelRate.Enabled = False
            chkControlBar.Visible = True
        End If

        ' Switching modes fires CheckedChanged on both radios, so UpdatePreview runs once for each
        ' of them.
        UpdatePreview()
    End Sub

    Private Sub radAnimSeries_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radAnimSeries.CheckedChanged
        If m_blnInitDone = False Then Exit Sub
        If radAnimSeries.Checked Then
            m_anim.isIAnim = True
            panAnimationVideo.Visible = False
            panAnimSeries.Visible = True
            txtImagesRate.Enabled = True
            LabelRate.Enabled = True
            chkControlBar.Visible = False
        End If

        ' The radio being unchecked runs only this refresh; the mode change itself happens in the
        ' handler of the radio that becomes checked.
        UpdatePreview()
    End Sub

    Private Sub chkControlBar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkControlBar.CheckedChanged
        If m_blnInitDone = False Then Exit Sub
        m_anim.ControlBar = chkControlBar.Checked
    End Sub

    Private Sub chkAutoStart_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoStart.CheckedChanged
        If m_blnInitDone = False Then Exit Sub
        m_anim.AutoStart = chkAutoStart.Checked
    End Sub

    Private Sub chkLoop_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLoop.CheckedChanged
        If m_blnInitDone = False Then Exit Sub
        ' The loop-count controls follow the Loop box, the same way FillBranchTab sets them at
        ' load.
        m_anim.Loop = chkLoop.Checked

        txtNLoop.Enabled = chkLoop.Checked
        lblNloops1.Enabled = chkLoop.Checked
        lblNloops2.Enabled = chkLoop.Checked
    End Sub

    ''' <summary>
    ''' The box holds seconds per image: 0.5 stores FramesBySec 2, and 0 stores 1. Text that CDbl
    ''' cannot read jumps to err_handle. Cancel there restores the stored value, and OK keeps focus
    ''' in the box through e.Cancel.
    ''' </summary>
    Private Sub txtImagesRate_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtImagesRate.Validating
        Dim secondsPerImage As Double, ans As Integer

        If m_blnInitDone = False Then Exit Sub
        On Error GoTo err_handle

        secondsPerImage = CDbl(txtImagesRate.Text)
        If secondsPerImage = 0 Then
            m_anim.FramesBySec = 1
        Else
            m_anim.FramesBySec = 1 / secondsPerImage
        End If
        Exit Sub

err_handle:
        ans = MsgBox(ResMan.GetString("RES_ANIM_BAD_IMG_PER_SEC"), MsgBoxStyle.OKCancel, ResMan.GetString("RES_ERROR"))
        If ans = vbCancel Then
            ' The restored text follows the same reciprocal rule as FillAnimationTab.
            txtImagesRate.Text = If(m_anim.FramesBySec = 0, 1, 1 / m_anim.FramesBySec)
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub chkPreview_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPreview.CheckedChanged
        If m_blnInitDone = False Then Exit Sub
        If chkPreview.Checked Then
            ' The preview is drawn into panPreview through its window handle; the window is
            ' created before UpdatePreview loads the preview files into it.
            m_anim.CreatePreviewWindow(panPreview.Handle)
        Else
            m_anim.DestroyPreviewWindow()
        End If
        UpdatePreview()
    End Sub

    ''' <summary>
    ''' Selected files are appended in reverse order of the returned array, so a result {a, b, c}
    ''' lands as c, b, a at the end of the list, and the last added item is then selected.
    ''' </summary>
    Private Sub butAddImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butAddImage.Click
        Dim filenames() As String
        Dim i As Integer

        filenames = OpenFile.GetImageFiles(Me, "", True, True)

        ' Nothing is the result that leaves the list untouched.
        If filenames Is Nothing Then Exit Sub

        For i = UBound(filenames) To 0 Step -1
            Dim myNode As New Node(filenames(i))
            lbImages.Items.Add(myNode)
        Next
        lbImages.SelectedIndex = lbImages.Items.Count - 1

        ' The array is sized from the list count, so the full list, not just the new files, is
        ' pushed to m_anim in display order.
        Dim filesname(lbImages.Items.Count - 1) As String
        For i = 0 To lbImages.Items.Count - 1
            Dim mynode As Node = lbImages.Items(i)
            filesname(i) = mynode.LongName
        Next
        m_anim.SetListAnimFilenames(filesname)

        'check image button buttons states
        CheckImageButtonStates()

        'Display size and time
        ShowInfoTimeAndSize()

        'Update Preview
        UpdatePreview()
    End Sub

    ''' <summary>
    ''' Selection stays at the removed position, or moves back one when the last item was removed:
    ''' with three items, deleting index 2 selects index 1, and deleting the only item leaves no
    ''' selection.
    ''' </summary>
    Private Sub butDelImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butDelImage.Click
        Dim i As Integer
        If lbImages.SelectedIndex < 0 Then Exit Sub
        Dim removedIndex As Integer = lbImages.SelectedIndex
        lbImages.Items.RemoveAt(lbImages.SelectedIndex)
        If (removedIndex) < lbImages.Items.Count Then
            lbImages.SelectedIndex = removedIndex
        ElseIf lbImages.Items.Count > 0 Then
            lbImages.SelectedIndex = removedIndex - 1
        End If
        ' For an empty list the bound is -1, which gives a zero-length array, so m_anim is told
        ' the list is now empty.
        Dim filesname(lbImages.Items.Count - 1) As String
        For i = 0 To lbImages.Items.Count - 1
            Dim mynode As Node = lbImages.Items(i)
            filesname(i) = mynode.LongName
        Next
        m_anim.SetListAnimFilenames(filesname)

        'check image button buttons states
        CheckImageButtonStates()

        'Display size and time
        ShowInfoTimeAndSize()

        'Update Preview
        UpdatePreview()
    End Sub

    ''' <summary>
    ''' Enabling Stop marks playback as running for UpdatePreview and FormAnim_Closing.
    ''' </summary>
    Private Sub butPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butPlay.Click
        m_anim.PlayAnim()
        butPlay.Enabled = False
        butStop.Enabled = True
    End Sub

    Private Sub butStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butStop.Click
        m_anim.StopAnim()
        butPlay.Enabled = True
        butStop.Enabled = False
    End Sub

    ''' <summary>
    ''' Play is enabled again only while preview is still on, the same rule UpdatePreview uses.
    ''' </summary>
    Public Sub OnVideoTerminate()
        m_anim.StopAnim()
        butPlay.Enabled = chkPreview.Checked
        butStop.Enabled = False
    End Sub

    ''' <summary>
    ''' The moved item is replaced by a new Node built from its full path: the node at index 2 is
    ''' removed and a copy is inserted at index 1, which then becomes selected.
    ''' CheckImageButtonStates disables this button when nothing is selected.
    ''' </summary>
    Private Sub butMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butMoveUp.Click
        Dim i As Integer
        If lbImages.SelectedIndex = 0 Then Exit Sub

        Dim myNode As Node = lbImages.Items(lbImages.SelectedIndex)
        Dim strTmp As String = myNode.LongName
        Dim indexTmp As Integer = lbImages.SelectedIndex

        lbImages.Items.RemoveAt(lbImages.SelectedIndex)
        myNode = New Node(strTmp)
        lbImages.Items.Insert(indexTmp - 1, myNode)
        lbImages.SelectedIndex = indexTmp - 1

        Dim filesname(lbImages.Items.Count - 1) As String
        For i = 0 To lbImages.Items.Count - 1
            myNode = lbImages.Items(i)
            filesname(i) = myNode.LongName
        Next
        m_anim.SetListAnimFilenames(filesname)

        'check image button buttons states
        CheckImageButtonStates()

        'Update Preview
        UpdatePreview()
    End Sub

    Private Sub butMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butMoveDown.Click
        Dim i As Integer
        ' Mirror of butMoveUp_Click: the item moves to the next index, and the button is disabled
        ' on the last item.
        If lbImages.SelectedIndex = (lbImages.Items.Count - 1) Then Exit Sub

        Dim myNode As Node = lbImages.Items(lbImages.SelectedIndex)
        Dim strTmp As String = myNode.LongName
        Dim indexTmp As Integer = lbImages.SelectedIndex

        lbImages.Items.RemoveAt(lbImages.SelectedIndex)
        myNode = New Node(strTmp)
        lbImages.Items.Insert(indexTmp + 1, myNode)
        lbImages.SelectedIndex = indexTmp + 1

        Dim filesname(lbImages.Items.Count - 1) As String
        For i = 0 To lbImages.Items.Count - 1
            myNode = lbImages.Items(i)
            filesname(i) = myNode.LongName
        Next
        m_anim.SetListAnimFilenames(filesname)

        'check image button buttons states
        CheckImageButtonStates()

        'Update Preview
        UpdatePreview()
    End Sub

    ''' <summary>
    ''' Delete needs a selection, Up needs a selection that is not first, and Down needs one that is
    ''' not last; with a single selected item only Delete is enabled.
    ''' </summary>
    Private Sub CheckImageButtonStates()
        If lbImages.SelectedIndex = -1 Then
            butDelImage.Enabled = False
        Else
            butDelImage.Enabled = True
        End If
        If lbImages.SelectedIndex = 0 Or lbImages.SelectedIndex = -1 Then
            butMoveUp.Enabled = False
        Else
            butMoveUp.Enabled = True
        End If
        If lbImages.SelectedIndex = (lbImages.Items.Count - 1) Or lbImages.SelectedIndex = -1 Then
            butMoveDown.Enabled = False
        Else
            butMoveDown.Enabled = True
        End If
    End Sub

    Private Sub lbImages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbImages.SelectedIndexChanged
        'check image button buttons states
        CheckImageButtonStates()
    End Sub

    ''' <summary>
    ''' The action tab is activated each time it becomes the selected page, but not during filling.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        If m_blnInitDone = False Then Exit Sub
        If Me.TabControl1.TabPages.Item(Me.TabControl1.SelectedIndex) Is TabAction Then
            LmTabAction.ActivateForm()
        End If
    End Sub


    ''' <summary>
    ''' Declared with no parameters; VB accepts this as a TextChanged handler, and it refreshes the
    ''' size and time info whenever the file name text changes, including at fill time.
    ''' </summary>
    Private Sub txtFilename_TextChanged() Handles txtFilename.TextChanged
        ShowInfoTimeAndSize()
    End Sub

    ''' <summary>
    ''' The two sizes are divided by 1024 and rounded by adding 0.5 before CInt: 1536 gives 2.0,
    ''' shown as "2 KB", and 1000 gives about 1.48, shown as "1 KB". The download time is shown as
    ''' returned.
    ''' </summary>
    Private Sub ShowInfoTimeAndSize()
        Dim dtime As Integer, Size As Integer, SizeComp As Integer
        ' Guards calls that arrive while m_anim is not yet set, such as a TextChanged raised
        ' during control setup.
        If m_anim Is Nothing Then Exit Sub
        m_anim.GetTimeAndSizeInfo(Size, SizeComp, dtime)
        Me.lblDownloadTime.Text = dtime & " " & ResMan.GetString("RES_ANIM_SEC")
        Me.lblSizeWithCompression.Text = CStr(CInt(SizeComp / 1024 + 0.5)) & " " & ResMan.GetString("KB_string")
        Me.lblSize.Text = CStr(CInt(Size / 1024 + 0.5)) & " " & ResMan.GetString("KB_string")
    End Sub

    ''' <summary>
    ''' Both technology radios store RadioQuickTime.Checked, so it does not matter which of the two
    ''' handlers runs; each switch fires both and refreshes the preview twice.
    ''' </summary>
    Private Sub RadioMicrosoft_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioMicrosoft.CheckedChanged
        If m_blnInitDone = False Then Exit Sub
        m_anim.isUsingQuicktime = RadioQuickTime.Checked
        UpdatePreview()
    End Sub

    Private Sub RadioQuickTime_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioQuickTime.CheckedChanged
        If m_blnInitDone = False Then Exit Sub
        m_anim.isUsingQuicktime = RadioQuickTime.Checked
        UpdatePreview()
    End Sub

    ''' <summary>
    ''' Also serves as the ObjectNameChanged handler, so a rename in the general tab shows at once
    ''' as "caption (name)".
    ''' </summary>
    Private Sub SetTitle()
        Me.Text = m_title & " (" + m_anim.ObjectName + ")"
    End Sub

    ''' <summary>
    ''' Valid counts are 1 to 10000. Text that CInt cannot convert raises an error, and an
    ''' out-of-range value jumps to the same handler, so "0" and "abc" show the same message. Unlike
    ''' the rate box, this runs even before m_blnInitDone is set.
    ''' </summary>
    Private Sub txtNLoop_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtNLoop.Validating
        Dim ans As Integer

        On Error GoTo err_handle

        If CInt(txtNLoop.Text) < 1 Or CInt(txtNLoop.Text) > 10000 Then GoTo err_handle
        m_anim.nLoop = CInt(txtNLoop.Text)
        Exit Sub

err_handle:
        ans = MsgBox(ResMan.GetString("RES_ANIM_BAD_NB_LOOPS"), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, ResMan.GetString("RES_ERROR"))
        If ans = vbCancel Then
            txtNLoop.Text = m_anim.nLoop
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub lbImages_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbImages.MouseMove
        Dim itemIndex As Integer
        Dim mynode As Node

        ' IndexFromPoint returns a negative value when the pointer is not over an item, and the
        ' tooltip is then cleared.
        itemIndex = lbImages.IndexFromPoint(e.X, e.Y)

        If itemIndex >= 0 Then
            mynode = lbImages.Items.Item(itemIndex)
            ToolTipManager.SetToolTip(Me.lbImages, mynode.LongName)
        Else
            ToolTipManager.SetToolTip(Me.lbImages, "")
        End If
    End Sub

    ''' <summary>
    ''' The general, action and link tabs show their own help, with the link tab using the
    ''' click-branch help; any other page, such as the animation tab, opens kernel help topic 27.
    ''' </summary>
    Private Sub HelpDlg()
        Dim obj_tab As System.Windows.Forms.TabPage

        obj_tab = Me.TabControl1.TabPages.Item(Me.TabControl1.SelectedIndex)
        If obj_tab Is TabGeneral Then
            LmTabGeneral1.Help()
            Exit Sub
        ElseIf obj_tab Is TabAction Then
            LmTabAction.Help()
            Exit Sub
        ElseIf obj_tab Is TabLink Then
            Me.LmTabBranchClick.Help()
            Exit Sub
        End If
        m_kernel.Help(27)
    End Sub

    Private Sub ButHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButHelp.Click
        Me.HelpDlg()
    End Sub

    Private Sub FormAnim_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        Me.HelpDlg()
    End Sub

    ''' <summary>
    ''' Escape closes with Cancel and skips LmTabAction.OK, but values the animation-tab controls
    ''' already wrote to m_anim stay in place. Enter runs the OK path and reports OK. Returning True
    ''' stops the key from being handled further.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Escape Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
            Return True
        ElseIf keyData = Keys.Enter Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.ButOk_Click(Nothing, Nothing)
            Me.Close()
            Return True
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
    End Function

End Class
