' Edits a sound object through a tabbed dialog: its file, its looping and loop count, its events
' and its branch, with play and stop buttons to hear it. Load gets the kernel from the sound and
' hands it to the file chooser and to each tab. It then fills the tabs, sets the title and only
' then marks setup as done. Most controls write into m_sound as soon as they change, and OK also
' commits the action tab. While the form is open, the SoundTerminate event resets the play and
' stop buttons; closing stops any playing sound and removes that handler.
Option Strict Off
Option Explicit On 

Imports LMHypSoundWRP5
Imports LMHypKernelWrp5
Imports LMUtilRes5
Imports System.Math
Imports LMWebCreatorKernelRes5

Public Class FormSound
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Must be assigned by the caller before the form loads, because Load uses it at once; m_kernel
    ''' is then filled from it.
    ''' </summary>
    Public m_sound As CLMSound
    Public m_kernel As CLMKernel
    Dim m_title As String
    Public lang As String
    Public slang As String
    ''' <summary>
    ''' Stays False while Load fills the tabs, so tab-change events raised during setup are ignored.
    ''' </summary>
    Dim m_blnInitDone As Boolean = False
    Dim OpenFile As New ClassOpenFile
    ''' <summary>
    ''' Looks up strings by the current UI culture, which the language constructor sets.
    ''' </summary>
    Private ResMan As System.Resources.ResourceManager = New System.Resources.ResourceManager("LMWebCreatorSoundRes5.strings", Me.GetType().Assembly)

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        AddHandler MyBase.Closing, AddressOf FormSound_Closing
    End Sub
    Public Sub New(ByVal lang As String)
        MyBase.New()

        ' Both cultures are set before InitializeComponent so that the designer's resources load
        ' in the requested language.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(lang)
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(lang)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        AddHandler LmTabGeneral1.ObjectNameChanged, AddressOf SetTitle
        AddHandler MyBase.Closing, AddressOf FormSound_Closing
    End Sub

    Private Sub ButOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButOk.Click
        LmTabAction.OK()
        Me.Close()
    End Sub

    Private Sub FormSound_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Fills m_kernel, which the following steps and the tab controls all need.
        m_sound.GetKernel(m_kernel)
        OpenFile.m_kernel = m_kernel
        AddHandler m_sound.SoundTerminate, AddressOf OnSoundTerminate
        m_title = Me.Text
        FillGeneralTab()
        FillSoundTab()
        FillActionTab()
        FillBranchTab()
        SetTitle()
        m_blnInitDone = True
    End Sub

    Private Sub FormSound_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' The Stop button is enabled only while a sound plays, so it serves as the is-playing
        ' flag.
        If butStop.Enabled Then m_sound.StopSound()
        RemoveHandler m_sound.SoundTerminate, AddressOf OnSoundTerminate
    End Sub

    Private Sub FillGeneralTab()
        Dim offx As Long
        Dim offy As Long
        Dim defWidth As Integer
        Dim defHeight As Integer

        m_sound.GetDefaultWH(defWidth, defHeight)
        ' The sound's default width and height are passed to the kernel to get a default position,
        ' and all four values then go to the general tab.
        m_kernel.GetDefaultPosition(offx, offy, defWidth, defHeight)

        LmTabGeneral1.SetDefaultSizeAndPos(offx, offy, defWidth, defHeight)
        LmTabGeneral1.SetKernel(m_kernel)
        LmTabGeneral1.SetObjet(m_sound, "Snd")
        LmTabGeneral1.ModifyAspectForSound()
        LmTabGeneral1.DisableCoordinates()
    End Sub

    Private Sub FillActionTab()
        Dim tbEventName() As String 'Array of event name
        Dim tbEventDesc() As String 'Array of event description

        m_sound.GetEventsName(tbEventName)
        m_sound.GetEventsDescription(tbEventDesc)

        LmTabAction.SetTabActionData(lang, slang, m_kernel, m_sound, "", False, False, True, Nothing, tbEventName, tbEventDesc)
    End Sub

    Private Sub FillBranchTab()
        Dim branch As CLMBranch

        LmTabBranch1.SetKernel(m_kernel)
        ' Only branch 0 of the sound is shown and edited.
        m_sound.GetBranch(0, branch)
        LmTabBranch1.SetBranch(branch)
    End Sub

    Private Sub FillSoundTab()
        ChangeFilenameInForm(m_sound.Filename)

        ' The loop-count box and its labels are enabled only while looping is on, the same rule
        ' chkLoop_CheckedChanged applies.
        chkLoop.Checked = CBool(m_sound.Loop)
        lblNloops1.Enabled = chkLoop.Checked
        lblNloops2.Enabled = chkLoop.Checked
        txtNLoop.Enabled = chkLoop.Checked
        txtNLoop.Text = CStr(m_sound.NLoop)
    End Sub

    ''' <summary>
    ''' Refreshes the file box, the button states, the duration and the size. The size is rounded to
    ''' whole kilobytes, so 1536 bytes gives 1.5 + 0.5 = 2 KB.
    ''' </summary>
    Private Sub ChangeFilenameInForm(ByVal name As String)
        Dim long_size As Integer
        Dim long_time As Integer

        ' Play is enabled only for a non-empty name, and Stop is always disabled here.
        txtFilename.Text = name

        'state of buttons
        If txtFilename.Text <> "" Then
            butPlay.Enabled = True
            butStop.Enabled = False
        Else
            butPlay.Enabled = False
            butStop.Enabled = False
        End If

        'durée du fichier wave
        m_sound.GetDownloadTime(long_time)

        ' Durations of a minute or more are split, so 125 seconds shows as "2 min 5 sec".
        If long_time >= 60 Then
            lblTime.Text = CStr(long_time \ 60) & " min " & CStr(long_time Mod 60) & " sec"
        Else
            lblTime.Text = CStr(long_time) & " sec"
        End If

        'size in bytes
        m_sound.GetFileSize(long_size)
        'in kilobytes
        lblSize.Text = CStr(Int(long_size / 1024 + 0.5)) & " " & ResMan.GetString("RES_SOUND_KBSTRING")

    End Sub

    Private Sub btnSelFromLib_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelFromLib.Click
        ' After this call, whatever txtFilename.Text holds becomes the sound's filename.
        m_kernel.ChooseSoundFromTemplate(Me.Handle, txtFilename.Text)
        m_sound.Filename = txtFilename.Text
        ChangeFilenameInForm(m_sound.Filename)
    End Sub

    Private Sub butFNSelUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butFNSelUp.Click
        ' The current name is passed in, and the returned name is stored.
        m_sound.Filename = OpenFile.GetSoundFile(Me, txtFilename.Text, True)
        ChangeFilenameInForm(m_sound.Filename)
    End Sub

    Private Sub chkLoop_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLoop.CheckedChanged
        ' Written straight into the sound rather than waiting for OK.
        m_sound.Loop = chkLoop.Checked

        txtNLoop.Enabled = chkLoop.Checked
        lblNloops1.Enabled = chkLoop.Checked
        lblNloops2.Enabled = chkLoop.Checked
    End Sub

    Private Sub butPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butPlay.Click
        m_sound.PlaySoundA()
        butPlay.Enabled = False
        butStop.Enabled = True
    End Sub

    Private Sub butStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butStop.Click
        m_sound.StopSound()
        butPlay.Enabled = True
        butStop.Enabled = False
    End Sub

    Private Sub txtNLoop_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtNLoop.Validating
        Dim ret As Integer

        ' Text that is not a number makes CInt fail and lands in the same handler as an
        ' out-of-range count. So "0", "10001" and "abc" all show the warning, while 1 to 10000 are
        ' accepted.
        On Error GoTo ErrorHandler

        If CInt(txtNLoop.Text) < 1 Or CInt(txtNLoop.Text) > 10000 Then GoTo ErrorHandler

        m_sound.NLoop = CInt(txtNLoop.Text)

        Exit Sub

ErrorHandler:
        ret = MsgBox(ResMan.GetString("RES_SOUND_BAD_NB_LOOPS"), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, ResMan.GetString("RES_ERROR"))
        ' Cancel puts back the last stored count; OK sets e.Cancel, which keeps the user in the
        ' box to fix the value.
        If ret = MsgBoxResult.Cancel Then
            txtNLoop.Text = m_sound.NLoop
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        If Not m_blnInitDone Then Exit Sub

        ' The action tab is activated each time it is selected after setup.
        If TabControl1.TabPages(TabControl1.SelectedIndex) Is TabAction Then
            LmTabAction.ActivateForm()
        End If
    End Sub

    ''' <summary>
    ''' Raised by the sound when playback ends; it puts the buttons back to their idle state.
    ''' </summary>
    Private Sub OnSoundTerminate()
        m_sound.StopSound()
        butPlay.Enabled = True
        butStop.Enabled = False
    End Sub

#Region "Titlebar and Help"

    'Set the default title of Forms
    Private Sub SetTitle()
        ' m_title holds the designer caption captured in Load, so "Sound" with object "Snd1"
        ' becomes "Sound (Snd1)".
        Me.Text = m_title & " (" & m_sound.ObjectName & ")"
    End Sub

    'Launch help dialog box
    Private Sub HelpDlg()
        Dim SelectedTab As TabPage
        SelectedTab = TabControl1.TabPages(TabControl1.SelectedIndex)
        If SelectedTab Is TabGeneral Then
            LmTabGeneral1.Help()
        ElseIf SelectedTab Is TabAction Then
            LmTabAction.Help()
        ElseIf SelectedTab Is TabLink Then
            LmTabBranch1.Help()
        Else
            ' Any other tab, including the sound tab, falls back to the kernel's help with a fixed
            ' topic number.
            m_kernel.Help(28)
        End If
    End Sub

    Private Sub ButHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButHelp.Click
        HelpDlg()
    End Sub

    Private Sub FormSound_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        HelpDlg()
    End Sub
#End Region

    'Help and escape key
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean

        ' Escape closes with Cancel without calling LmTabAction.OK. Edits already written to
        ' m_sound stay there.
        If keyData = Keys.Escape Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
            Return True
        End If

        'Return key validates the form
        If keyData = Keys.Enter Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            ' Enter goes through the same path as the OK button, so the action tab is committed.
            ' Returning True marks the key as handled.
            ButOk_Click(Nothing, Nothing)
            Me.Close()
            Return True
        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
