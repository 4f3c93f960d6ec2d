''' <summary>
''' Open-file dialogs by kind of file. Each starts in the folder the kernel keeps for its kind and
''' stores the folder of the chosen file back. Cancel gives back the current value.
''' </summary>
Public Class ClassOpenFile
    ''' <summary>
    ''' m_kernel may stay Nothing: the dialog then opens with no remembered folder, no files are
    ''' validated, and no folder is stored.
    ''' </summary>
    Public m_kernel As CLMKernel

    Public Function GetProjectFile(ByVal owner As Form, ByVal current As String, ByVal validate As Boolean) As String
        ' Each Get method pairs a kernel key, which names the folder remembered for that kind of
        ' file, with the filter for its extensions.
        Return GetFile(owner, current, validate, "Path_Projects", "Projects (*.xsc)|*.xsc")
    End Function

    Public Function GetPageFile(ByVal owner As Form, ByVal current As String, ByVal validate As Boolean) As String
        Return GetFile(owner, current, validate, "Path_Pages", "Pages (*.pag)|*.pag")
    End Function

    Public Function GetSoundFile(ByVal owner As Form, ByVal current As String, ByVal validate As Boolean) As String
        Return GetFile(owner, current, validate, "Path_Sounds", "Sounds (*.wav;*.mid;*.mp3)|*.wav;*.mid;*.mp3")
    End Function

    Public Function GetAnimFile(ByVal owner As Form, ByVal current As String, ByVal validate As Boolean) As String
        Return GetFile(owner, current, validate, "Path_Anims", "Animations (*.avi;*.mov;*.flc;*.fli;*.gif)|*.avi;*.mov;*.flc;*.fli;*.gif")
    End Function

    Public Function GetExeFile(ByVal owner As Form, ByVal current As String, ByVal validate As Boolean) As String
        Return GetFile(owner, current, validate, "Path_Programs", "Programs (*.exe)|*.exe")
    End Function

    ''' <summary>The chosen images, or Nothing on Cancel.</summary>
    Public Function GetImageFiles(ByVal owner As Form, ByVal current As String, ByVal validate As Boolean, ByVal multiselect As Boolean) As String()
        ' With multiselect set, the array may hold several paths; otherwise it holds one.
        Return GetFiles(owner, validate, multiselect, "Path_Images", "Images (*.bmp;*.jpg;*.gif;*.png)|*.bmp;*.jpg;*.jpeg;*.gif;*.png")
    End Function

    Private Function GetFile(ByVal owner As Form, ByVal current As String, ByVal validate As Boolean, ByVal key As String, ByVal filter As String) As String
        ' Multiselect is off here, so files(0) is the only file chosen; Cancel and a refused file
        ' both come back as Nothing, which returns current unchanged.
        Dim files() As String = GetFiles(owner, validate, False, key, filter)
        If files Is Nothing Then
            Return current
        End If
        Return files(0)
    End Function

    ''' <summary>
    ''' With validate set, files the kernel refuses (ValidateOFNScnDrive gives 0) count as Cancel.
    ''' </summary>
    Private Function GetFiles(ByVal owner As Form, ByVal validate As Boolean, ByVal multiselect As Boolean, ByVal key As String, ByVal filter As String) As String()
        Using dlg As New OpenFileDialog
            Dim folder As String = ""
            ' Every dialog also offers "All files" after its own filter.
            dlg.Filter = filter & "|All files (*.*)|*.*"
            dlg.Multiselect = multiselect
            ' The folder is used only when the kernel reports it has one for this key.
            If Not m_kernel Is Nothing AndAlso m_kernel.GetOpenFileInitialDirectory(key, folder) Then
                dlg.InitialDirectory = folder
            End If
            If dlg.ShowDialog(owner) <> DialogResult.OK Then
                Return Nothing
            End If
            If m_kernel Is Nothing Then
                ' Without a kernel the selection is returned as it is, unvalidated.
                Return dlg.FileNames
            End If
            ' When validate is off, any file is accepted.
            If validate AndAlso m_kernel.ValidateOFNScnDrive(dlg.FileNames, -1) = 0 Then
                Return Nothing
            End If
            ' The folder is stored only once the files have passed, and it is taken from FileName,
            ' the first file chosen, so the next dialog of this kind opens there:
            ' "/site/pages/a.pag" stores "/site/pages".
            m_kernel.SetOpenFileInitialDirectory(key, Path.GetDirectoryName(dlg.FileName))
            Return dlg.FileNames
        End Using
    End Function
End Class
