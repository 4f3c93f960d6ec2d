Namespace Global.LMWebCreatorClass5
    ''' <summary>
    ''' About box: the version and service pack, and what the licence says (demo, limited, expired).
    ''' The caller sets the public fields before ShowDialog.
    ''' </summary>
    Public Class FormAbout
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' The caller sets all four fields before ShowDialog; Load reads every one of them and
        ''' calls m_licence, so m_licence must not be Nothing by then.
        ''' </summary>
        Public m_kernel As LMHypKernelWrp5.CLMKernel
        Public m_licence As LMHypAppWRP5.CLMLicence
        Public m_Version As String
        Public m_ServicePack As String

        Friend WithEvents LabelVersion As System.Windows.Forms.Label
        Friend WithEvents LabelLicence As System.Windows.Forms.Label
        Friend WithEvents ButOk As System.Windows.Forms.Button

        Public Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub

        Private Sub InitializeComponent()
            Me.LabelVersion = New System.Windows.Forms.Label()
            Me.LabelLicence = New System.Windows.Forms.Label()
            Me.ButOk = New System.Windows.Forms.Button()
            Me.LabelVersion.Location = New System.Drawing.Point(12, 12)
            Me.LabelVersion.Size = New System.Drawing.Size(276, 20)
            Me.LabelLicence.Location = New System.Drawing.Point(12, 40)
            Me.LabelLicence.Size = New System.Drawing.Size(276, 20)
            Me.ButOk.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.ButOk.Location = New System.Drawing.Point(213, 72)
            Me.ButOk.Text = "OK"
            Me.AcceptButton = Me.ButOk
            Me.CancelButton = Me.ButOk
            Me.ClientSize = New System.Drawing.Size(300, 107)
            Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.LabelVersion, Me.LabelLicence, Me.ButOk})
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Name = "FormAbout"
            Me.Text = "About"
        End Sub

        Private Sub FormAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            LabelVersion.Text = "Version " & m_Version & " SP" & m_ServicePack
            ' The state starts at "full", which demo replaces; limited and expired are appended,
            ' and only a value of 1 counts: a demo that is also expired shows "demo, expired".
            Dim state As String = "full"
            If m_licence.isdemo() = 1 Then state = "demo"
            If m_licence.IsLimited = 1 Then state &= ", limited"
            If m_licence.isExpired() = 1 Then state &= ", expired"
            LabelLicence.Text = "Licence: " & state
        End Sub
    End Class
End Namespace
