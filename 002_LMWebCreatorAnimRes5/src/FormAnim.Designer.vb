Partial Class FormAnim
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

    Private ToolTipManager As ToolTip

    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents TabLink1 As System.Windows.Forms.TabPage
    Friend WithEvents TabLink0 As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabLink As System.Windows.Forms.TabPage
    Friend WithEvents LmTabBranchTerminate As LMWebCreatorKernelRes5.LMTabBranch
    Friend WithEvents TabAction As System.Windows.Forms.TabPage
    Friend WithEvents LmTabBranchClick As LMWebCreatorKernelRes5.LMTabBranch
    Friend WithEvents ButHelp As System.Windows.Forms.Button
    Friend WithEvents TabGeneral As System.Windows.Forms.TabPage
    Friend WithEvents LmTabGeneral1 As LMWebCreatorKernelRes5.LMTabGeneral
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents GroupBox13 As System.Windows.Forms.GroupBox
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents LabelTechnologie As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents chkPreview As System.Windows.Forms.CheckBox
    Friend WithEvents RadioQuickTime As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioMicrosoft As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents chkLoop As System.Windows.Forms.CheckBox
    Friend WithEvents butStop As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents butPlay As System.Windows.Forms.Button
    Friend WithEvents lblSizeWithCompression As System.Windows.Forms.Label
    Friend WithEvents lblDownloadTime As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtNLoop As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ButCancel As System.Windows.Forms.Button
    Friend WithEvents lblNloops2 As System.Windows.Forms.Label
    Friend WithEvents lblSize As System.Windows.Forms.Label
    Friend WithEvents lblNloops1 As System.Windows.Forms.Label
    Friend WithEvents LabelRate As System.Windows.Forms.Label
    Friend WithEvents ButOk As System.Windows.Forms.Button
    Friend WithEvents txtImagesRate As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents butMoveDown As System.Windows.Forms.Button
    Friend WithEvents ImageUtilList As System.Windows.Forms.ImageList
    Friend WithEvents butMoveUp As System.Windows.Forms.Button
    Friend WithEvents btnSelFromLib As System.Windows.Forms.Button
    Friend WithEvents lbImages As System.Windows.Forms.ListBox
    Friend WithEvents butFNSelUp As System.Windows.Forms.Button
    Friend WithEvents butAddImage As System.Windows.Forms.Button
    Friend WithEvents LmTabAction As LMWebCreatorKernelRes5.LMTabAction
    Friend WithEvents TabAnim As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox12 As System.Windows.Forms.GroupBox
    Friend WithEvents panPreview As System.Windows.Forms.Panel
    Friend WithEvents chkAutoStart As System.Windows.Forms.CheckBox
    Friend WithEvents txtFilename As LMUtilRes5.LMPathBox
    Friend WithEvents chkControlBar As System.Windows.Forms.CheckBox
    Friend WithEvents radAnimSeries As System.Windows.Forms.RadioButton
    Friend WithEvents radAnimationVideo As System.Windows.Forms.RadioButton
    Friend WithEvents butDelImage As System.Windows.Forms.Button
    Friend WithEvents panAnimationVideo As System.Windows.Forms.Panel
    Friend WithEvents panAnimSeries As System.Windows.Forms.Panel

End Class
