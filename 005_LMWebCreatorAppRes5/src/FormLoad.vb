Namespace Global.LMWebCreatorClass5
    ''' <summary>
    ''' Splash window that FormApp shows while it starts and closes at the end of its constructor.
    ''' </summary>
    Public Class FormLoad
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Docked to fill and centred, the label keeps its text in the middle of the fixed 300 by
        ''' 100 window.
        ''' </summary>
        Friend WithEvents LabelLoad As System.Windows.Forms.Label

        Public Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub

        Private Sub InitializeComponent()
            Me.LabelLoad = New System.Windows.Forms.Label()
            Me.LabelLoad.Dock = System.Windows.Forms.DockStyle.Fill
            Me.LabelLoad.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            Me.LabelLoad.Text = "Loading..."
            Me.ClientSize = New System.Drawing.Size(300, 100)
            Me.Controls.Add(Me.LabelLoad)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Me.ControlBox = False
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Name = "FormLoad"
        End Sub
    End Class
End Namespace
