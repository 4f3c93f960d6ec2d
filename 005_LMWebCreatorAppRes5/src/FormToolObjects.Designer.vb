Partial Class FormToolObjects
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

    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents PanelBack As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ButDown As System.Windows.Forms.Button
    Friend WithEvents ButUp As System.Windows.Forms.Button
    Friend WithEvents TabPages As System.Windows.Forms.TabPage
    Friend WithEvents ListBoxObjects As LMWebCreatorKernelRes5.LMCheckedListBox
    Friend WithEvents PanelListbox As System.Windows.Forms.Panel
    Friend WithEvents TabElements As System.Windows.Forms.TabPage
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents ListBoxPages As System.Windows.Forms.ListBox
    Friend WithEvents ImageUtilList As System.Windows.Forms.ImageList
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
End Class
