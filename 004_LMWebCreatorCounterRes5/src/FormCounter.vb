''' <summary>
''' Properties dialog for one counter element, with its general tab.
''' </summary>
Public Class FormCounter
    ''' <summary>
    ''' Both fields are read in Load, so the caller sets m_counter before showing the form; m_kernel
    ''' is then passed to m_counter.GetKernel before any other use.
    ''' </summary>
    Public m_counter As CLMObject
    Public m_kernel As CLMKernel
    Private m_title As String
    Public lang As String
    Public slang As String

    Public Sub New(ByVal lang As String)
        MyBase.New()
        ' The thread's cultures are set before InitializeComponent, so the resources it loads come
        ' in lang; the setting holds for the whole thread, not only this form.
        Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(lang)
        Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(lang)

        InitializeComponent()

        ' Each rename typed in the general tab retitles the form at once.
        AddHandler LmTabGeneral1.ObjectNameChanged, AddressOf Me.SetTitle
    End Sub

    Private Sub FormCounter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_counter.GetKernel(m_kernel)
        ' The title as loaded is kept, so each SetTitle appends to it and not to an earlier
        ' suffix: title T and name N give "T (N)".
        m_title = Me.Text
        FillGeneralTab()
        SetTitle()
    End Sub

    Private Sub FillGeneralTab()
        Dim w As Integer, h As Integer, x As Integer, y As Integer

        m_counter.GetDefaultWH(w, h)
        ' The counter's default width and height are handed to the kernel along with x and y for
        ' the default position.
        m_kernel.GetDefaultPosition(x, y, w, h)
        LmTabGeneral1.SetDefaultSizeAndPos(x, y, w, h)
        LmTabGeneral1.SetKernel(m_kernel)
        ' This comes last, after the defaults and the kernel, since from here on the tab writes
        ' each edit to m_counter.
        LmTabGeneral1.SetObjet(m_counter, "Cnt")
    End Sub

    Private Sub SetTitle()
        Me.Text = m_title & " (" & m_counter.ObjectName & ")"
    End Sub

    Private Sub ButHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButHelp.Click
        LmTabGeneral1.Help()
    End Sub

    Private Sub FormCounter_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        LmTabGeneral1.Help()
    End Sub

    ' Escape cancels and Enter acts as OK, as in the other element dialogs.
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Escape Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
            ' Returning True marks the key as handled, so the base class does not process it as
            ' well.
            Return True
        ElseIf keyData = Keys.Enter Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
            Return True
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
