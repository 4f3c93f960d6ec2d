' Shows two lists for the active MDI document and keeps them in step with that document's kernel.
' The first list holds the page files (*.pag) found under the project's directory, each drawn with
' a thumbnail. The second lists the current page's objects with their visibility state, and its
' selection is synced with the kernel in both directions. The shared InProcess flag stops a
' selection event raised by this form's own updates from being pushed straight back to the kernel.
' Enabling PanelBack fills both lists, disabling it empties them, and clicking a page can load
' that page into the document.
Option Strict Off
Option Explicit On 
Imports LMHypAppWRP5
Imports VB = Microsoft.VisualBasic
Imports System.IO

Public Class FormToolObjects
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Makes OnActivated do its work only on the first activation; later activations return at
    ''' once.
    ''' </summary>
    Dim m_blnInitDone As Boolean = False
    Public m_app As FormApp
    ''' <summary>
    ''' When False, RefreshList and RefreshSelection return without touching the object list.
    ''' </summary>
    Public ShowList As Boolean = True
    ''' <summary>
    ''' True while this form is pulling from or pushing to the kernel. RefreshList, RefreshSelection
    ''' and SelectedIndexChanged return early while it is set, so the SetSelected calls made during
    ''' a sync do not send the selection back to the kernel. ButUp and ButDown set it without
    ''' checking it first.
    ''' </summary>
    Dim InProcess As Boolean = False

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Every handler reads m_app.ActiveMdiChild, so the app passed here must not be Nothing.
    ''' </summary>
    Public Sub New(ByRef app As FormApp)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.m_app = app
    End Sub

#End Region

    Protected Overrides Sub OnActivated(ByVal e As System.EventArgs)
        If m_blnInitDone Then
            Return
        End If

        ' Clears any InProcess left over from before the form was first shown.
        InProcess = False

        m_blnInitDone = True
    End Sub

    ''' <summary>
    ''' Compares the kernel's current page filename with each full path in ListBoxPages and selects
    ''' the first equal entry. When nothing matches, the existing selection is left as it was.
    ''' </summary>
    Private Sub SelectCurrentPage()
        If m_app.ActiveMdiChild Is Nothing Then
            Return
        End If
        Dim Doc As FormDocument = CType(m_app.ActiveMdiChild, FormDocument)

        If Doc.m_project Is Nothing Then
            Return
        End If

        Dim CurrentFile As String
        Dim i As Object


        With Doc.m_kernel
            CurrentFile = .GetCurrentPageFilename
        End With

        For i = 0 To ListBoxPages.Items.Count - 1
            If CurrentFile = ListBoxPages.Items.Item(i) Then
                ListBoxPages.SelectedIndex = i
                ' Pushing i past the last index ends the For loop, so only the first match is
                ' selected.
                i = ListBoxPages.Items.Count + 1
            End If
        Next
    End Sub

    'Process all files in the directory passed in, recurse on any directories
    'that are found, and process the files they contain.
    Sub ProcessFiles(ByRef path As String, ByRef ListBoxPages As ListBox)
        Dim files() As String
        Dim fileName As String

        ' Process the list of files found in the directory.
        Try
            ' GetFiles returns full paths for this directory only, and ProcessDirectory does the
            ' recursion. A directory that cannot be listed adds no entries.
            files = Directory.GetFiles(path, "*.pag")
        Catch
            Return
        End Try

        For Each fileName In files
            ListBoxPages.Items.Add(fileName)
        Next fileName
        Return
    End Sub

    ''' <summary>
    ''' Walks depth first, adding a directory's own pages before those of its subdirectories. For
    ''' C:\site holding a.pag and sub\b.pag, the list gets C:\site\a.pag and then C:\site\sub\b.pag.
    ''' </summary>
    Sub ProcessDirectory(ByVal targetDirectory As String, ByRef ListBoxPages As ListBox)
        ProcessFiles(targetDirectory, ListBoxPages)

        ' Recurse into subdirectories of this directory.
        Dim subdirectory As String
        Dim subdirectories() As String
        Try
            subdirectories = Directory.GetDirectories(targetDirectory)
        Catch
            ' A directory that cannot be listed has no subdirectories to walk.
            Return
        End Try
        For Each subdirectory In subdirectories
            ProcessDirectory(subdirectory, ListBoxPages)
        Next subdirectory
    End Sub

    ''' <summary>
    ''' The list is always cleared first, so having no active document, no project or an unnamed
    ''' project leaves it empty. After the walk, the kernel's current page is selected.
    ''' </summary>
    Public Sub LoadPagesList()
        ClearPagesList()
        If m_app.ActiveMdiChild Is Nothing Then
            Return
        End If
        Dim Doc As FormDocument = CType(m_app.ActiveMdiChild, FormDocument)

        If Doc.m_project Is Nothing Then
            Return
        End If
        If Doc.m_project.filename = "" Then
            Return
        End If
        Dim i As Integer
        ' The pages are searched from the project file's directory. For "C:\site\p.prj", i is 8
        ' and projectDirectory is "C:\site". The filename needs at least one separator, since
        ' with none Mid gets a length of -1.
        i = InStrRev(Doc.m_project.filename, Path.DirectorySeparatorChar)
        Dim projectDirectory As String
        projectDirectory = Mid(Doc.m_project.filename, 1, i - 1)
        ProcessDirectory(projectDirectory, ListBoxPages)
        SelectCurrentPage()
    End Sub

    Public Sub ClearPagesList()
        ListBoxPages.Items.Clear()
    End Sub

    ''' <summary>
    ''' Asks GeneratePageThumbnail for the current page and deletes the file it names when the name
    ''' is not empty. The Refresh then makes DrawItem call GeneratePageThumbnail again for each
    ''' visible row.
    ''' </summary>
    Public Sub RefreshCurrentThumbnail()
        If m_app.ActiveMdiChild Is Nothing Then
            Return
        End If
        Dim Doc As FormDocument = CType(m_app.ActiveMdiChild, FormDocument)

        With Doc.m_kernel


            Dim strthumbnail As String
            strthumbnail = m_app.m_apputil.GeneratePageThumbnail(Me.Handle, .GetCurrentPageFilename)
            If Not strthumbnail = "" Then
                VB.FileSystem.Kill(strthumbnail)
            End If
            ListBoxPages.Refresh()

        End With



    End Sub

#Region "List Objects"

    Public Sub ClearList()
        ListBoxObjects.ItemsClear()
    End Sub

    ''' <summary>
    ''' Rebuilds the object list from the kernel. It changes nothing when the panel is disabled,
    ''' ShowList is False, no child is active or a sync is already running. If the kernel call
    ''' throws or returns no names, the old rows stay, because ClearList runs only after names
    ''' arrive.
    ''' </summary>
    Public Sub RefreshList()
        If Not PanelBack.Enabled Then
            Return
        End If
        If Not ShowList Then
            Return
        End If

        If m_app.ActiveMdiChild Is Nothing Then
            Return
        End If
        Dim Doc As FormDocument = CType(m_app.ActiveMdiChild, FormDocument)

        With Doc.m_kernel

            Dim iconSize As Integer
            Dim objectIndex As Integer
            Dim images() As Integer
            Dim states() As Integer
            Dim names() As String

            If InProcess Then
                Return
            End If
            InProcess = True

            Try
                ' Icons are sized to fit the row with a 1 px margin on each side, so an ItemHeight
                ' of 18 asks the kernel for 16x16 images.
                iconSize = ListBoxObjects.ItemHeight - 2
                .GetListObjectNameFull(names, states, images, iconSize, iconSize)
            Catch e As Exception
                InProcess = False
                Exit Sub
            End Try

            If names Is Nothing Then
                InProcess = False
                Exit Sub
            End If

            ClearList()

            If Not names Is Nothing Then
                For objectIndex = 0 To UBound(names)
                    ' names, states and images are parallel and read with the same index.
                    ' Inserting at 0 reverses the kernel's order, so A, B, C from the kernel shows
                    ' as C, B, A.
                    ListBoxObjects.Insert(0, names(objectIndex), states(objectIndex), images(objectIndex))
                Next objectIndex
            End If

            ' Every path out of the method after InProcess was set resets it, otherwise all later
            ' syncs would be skipped.
            InProcess = False
        End With
    End Sub

    ''' <summary>
    ''' Pulls the kernel's selection into the object list. Each row's name is looked up by a linear
    ''' scan of selectedNames, and SetSelected is called only where the row's state differs, so rows
    ''' that are already right raise no events. When the kernel returns Nothing, the row selections
    ''' are left unchanged.
    ''' </summary>
    Public Sub RefreshSelection()
        If Not PanelBack.Enabled Then
            Return
        End If
        If Not ShowList Then
            Return
        End If

        If m_app.ActiveMdiChild Is Nothing Then
            Return
        End If
        Dim Doc As FormDocument = CType(m_app.ActiveMdiChild, FormDocument)
        ' A document already closed (its kernel released) can still be activated while the program exits.
        If Doc.m_kernel Is Nothing Then
            Return
        End If

        With Doc.m_kernel

            Dim selectedNames() As String

            Dim itemIndex As Integer = 0
            Dim i As Integer = 0
            Dim Selected As Object

            If InProcess Then
                Return
            End If
            InProcess = True

            'Get names array of selected items
            .GetListNameSelect(selectedNames)

            If Not selectedNames Is Nothing Then
                For itemIndex = 0 To ListBoxObjects.Items.Count - 1
                    Selected = False
                    For i = 0 To UBound(selectedNames)
                        If ListBoxObjects.GetNameItem(itemIndex) = selectedNames(i) Then
                            Selected = True
                            ' Stops scanning the names once a match is found.
                            i = UBound(selectedNames) + 1
                        End If
                    Next i
                    If Selected = False And ListBoxObjects.GetSelected(itemIndex) = True Then
                        ListBoxObjects.SetSelected(itemIndex, False)
                    ElseIf Selected = True And ListBoxObjects.GetSelected(itemIndex) = False Then
                        ListBoxObjects.SetSelected(itemIndex, True)
                    End If
                Next itemIndex
            End If

            InProcess = False

        End With
    End Sub

    ''' <summary>
    ''' Pushes the list's selection to the kernel as the names of the selected rows, in display
    ''' order. It is skipped while InProcess is set, so the kernel is not updated again while
    ''' RefreshSelection is changing the rows.
    ''' </summary>
    Private Sub ListBoxObjects_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBoxObjects.SelectedIndexChanged
        If m_app.ActiveMdiChild Is Nothing Then
            Return
        End If
        Dim Doc As FormDocument = CType(m_app.ActiveMdiChild, FormDocument)

        With Doc.m_kernel
            If Doc.m_kernel Is Nothing Then
                Exit Sub
            End If
            If InProcess Then
                Exit Sub
            End If
            InProcess = True

            Dim itemIndex As Integer = 0
            Dim i As Integer = 0
            Dim selectedNames() As String

            ' When no row is selected, selectedNames stays Nothing and that is what
            ' SetListNameSelect receives.
            For itemIndex = 0 To ListBoxObjects.Items.Count - 1
                If ListBoxObjects.GetSelected(itemIndex) Then
                    ' The array grows by one for each selected row. If rows 1 and 3 are selected,
                    ' it ends as two names: row 1's and then row 3's.
                    ReDim Preserve selectedNames(i)
                    selectedNames(i) = ListBoxObjects.GetNameItem(itemIndex)
                    i += 1
                End If
            Next itemIndex
            .SetListNameSelect(selectedNames)

            InProcess = False
        End With
    End Sub

    ''' <summary>
    ''' Moves each selected row up one place, scanning from the top down. A row moved from k to k-1
    ''' lands where the loop has already been, so it moves only once per click. Row 0 is never moved
    ''' because it has no row above it.
    ''' </summary>
    Private Sub ButUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButUp.Click
        If m_app.ActiveMdiChild Is Nothing Then
            Return
        End If
        Dim Doc As FormDocument = CType(m_app.ActiveMdiChild, FormDocument)

        With Doc.m_kernel

            Dim itemIndex As Integer = 0
            Dim movedItem, i As Integer
            Dim orderedNames() As String

            ' Set without checking so that the Insert and SetSelected calls below do not push the
            ' selection to the kernel partway through the move.
            InProcess = True

            Dim itemCount As Object
            itemCount = ListBoxObjects.Items.Count
            For itemIndex = 1 To itemCount - 2
                If ListBoxObjects.GetSelected(itemIndex) Then
                    movedItem = ListBoxObjects.Items.Item(itemIndex)
                    ListBoxObjects.Items.RemoveAt(itemIndex)
                    ListBoxObjects.Items.Insert(itemIndex - 1, movedItem)
                    ListBoxObjects.SetSelected(itemIndex - 1, True)
                End If
            Next itemIndex


            'Modification of the order of objects
            i = 0
            ' Sends the whole list, top to bottom, to OrderObjects rather than only the moved
            ' rows. This display order is the reverse of the order in which GetListObjectNameFull
            ' delivered the names to RefreshList.
            itemCount = ListBoxObjects.Items.Count
            For itemIndex = 0 To itemCount - 1
                ReDim Preserve orderedNames(i)
                orderedNames(i) = ListBoxObjects.GetNameItem(itemIndex)
                i = i + 1
            Next itemIndex
            .OrderObjects(orderedNames)

            InProcess = False

        End With
    End Sub

    ''' <summary>
    ''' Moves each selected row down one place, scanning from the bottom up. A row moved from k to
    ''' k+1 lands where the loop has already been, so it is not moved twice.
    ''' </summary>
    Private Sub ButDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButDown.Click
        If m_app.ActiveMdiChild Is Nothing Then
            Return
        End If
        Dim Doc As FormDocument = CType(m_app.ActiveMdiChild, FormDocument)

        With Doc.m_kernel

            Dim itemIndex As Integer = 0
            Dim movedItem, i As Integer
            Dim orderedNames() As String

            InProcess = True

            Dim itemCount As Object
            itemCount = ListBoxObjects.Items.Count
            For itemIndex = itemCount - 3 To 0 Step -1
                If ListBoxObjects.GetSelected(itemIndex) Then
                    movedItem = ListBoxObjects.Items.Item(itemIndex)
                    ListBoxObjects.Items.RemoveAt(itemIndex)
                    ListBoxObjects.Items.Insert(itemIndex + 1, movedItem)
                    ListBoxObjects.SetSelected(itemIndex + 1, True)
                End If
            Next itemIndex

            'Modification of the order of objects
            i = 0
            ' As in ButUp, the full display order goes to OrderObjects.
            itemCount = ListBoxObjects.Items.Count
            For itemIndex = 0 To itemCount - 1
                ReDim Preserve orderedNames(i)
                orderedNames(i) = ListBoxObjects.GetNameItem(itemIndex)
                i = i + 1
            Next itemIndex
            .OrderObjects(orderedNames)

            InProcess = False

        End With

    End Sub

    ''' <summary>
    ''' Sets the visibility of the object named by the changed row to the row's new check value.
    ''' This does not look at InProcess.
    ''' </summary>
    Private Sub ListBoxObjects_CheckedItemsChanged(ByVal index As Integer, ByVal newval As Integer) Handles ListBoxObjects.CheckedItemsChanged
        If m_app.ActiveMdiChild Is Nothing Then
            Return
        End If
        Dim Doc As FormDocument = CType(m_app.ActiveMdiChild, FormDocument)

        With Doc.m_kernel
            Doc.m_kernel.SetVisibleStateToObject(ListBoxObjects.GetNameItem(index), newval)
        End With
    End Sub


#End Region

    ''' <summary>
    ''' Keeps the app's menu check mark matching whether this window is shown.
    ''' </summary>
    Private Sub FormToolObjects_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            m_app.ShowToolbarElementsItem.Checked = True
        Else
            m_app.ShowToolbarElementsItem.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Enabling reloads the pages and then the objects, and disabling empties both lists.
    ''' </summary>
    Private Sub PanelBack_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PanelBack.EnabledChanged
        If PanelBack.Enabled Then
            LoadPagesList()
            RefreshList()
        Else
            ClearPagesList()
            ClearList()
        End If

    End Sub

    ''' <summary>
    ''' A double-click on an object opens the same handler as the app's element properties menu
    ''' item.
    ''' </summary>
    Private Sub ListBoxObjects_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBoxObjects.DoubleClick
        m_app.ElementsPropertiesItem_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Owner-draws one page row: a highlighted or normal background, a square thumbnail of side
    ''' Bounds.Height - 2 inset 1 px, and the file name to its right. For bounds at Y=40 with height
    ''' 34, the thumbnail is 32x32 at (X+1, 41) and the text starts at X+38. GeneratePageThumbnail
    ''' is called on every paint of every row.
    ''' </summary>
    Private Sub ListBoxPages_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ListBoxPages.DrawItem
        If ListBoxPages.Items.Count <= 0 Then
            Return
        End If

        If e.Index < 0 Then
            Return
        End If
        ' An index past the end gets only a cleared background.
        If e.Index >= ListBoxPages.Items.Count Then
            e.DrawBackground()
            Return
        End If
        If m_app Is Nothing Then
            Return
        End If
        If m_app.ActiveMdiChild Is Nothing Then
            Return
        End If
        Dim Doc As FormDocument = CType(m_app.ActiveMdiChild, FormDocument)
        If Doc Is Nothing Then
            Return
        End If
        If Doc.m_project Is Nothing Then
            Return
        End If
        Dim SizeY As Integer

        Dim CurrentImage As Image = Nothing
        Dim SelectedBrush As System.Drawing.SolidBrush
        Dim strtext As String
        Dim pos As Object
        Dim ColorItem As System.Drawing.Color
        Dim drawX As Integer
        Dim drawY As Integer

        Dim font As System.Drawing.Font
        ' See if the item is selected. If it is, highlight it.
        Dim ret As Object = e.State And DrawItemState.Selected
        If ret Then
            SelectedBrush = New SolidBrush(SystemColors.Highlight)
            e.Graphics.FillRectangle( _
                SelectedBrush, e.Bounds.X, e.Bounds.Y, _
                e.Bounds.Width, e.Bounds.Height)
            SelectedBrush.Dispose()
            ' Match up the colors used for selected items
            ' (valid for default scheme only.)
            ColorItem = SystemColors.HighlightText

        Else
            ' Item is not selected - draw normally.
            e.DrawBackground()
            ColorItem = SystemColors.WindowText
        End If

        'Calculation of the size of the rectangle containing the miniature
        SizeY = e.Bounds.Height - 2

        Dim thumbnail As String
        thumbnail = m_app.m_apputil.GeneratePageThumbnail(Me.Handle, ListBoxPages.Items(e.Index))

        drawX = e.Bounds.X + 1
        drawY = e.Bounds.Y + 1

        'Display of the miniature
        Dim mimage As Image
        Try
            ' If the thumbnail cannot be read, FromFile throws and only the text is drawn.
            ' Image.FromFile keeps the file open until the image is disposed, which is done right
            ' after drawing.
            mimage = Image.FromFile(thumbnail)
        Catch
            mimage = Nothing
        End Try
        If Not mimage Is Nothing Then
            e.Graphics.DrawImage(mimage, New Rectangle(drawX, drawY, SizeY, SizeY), 0, 0, mimage.Width, mimage.Height, GraphicsUnit.Pixel)
            mimage.Dispose()
        End If
        font = New System.Drawing.Font("Arial", 8)

        'Shift to display of the name
        drawX = drawX + SizeY + 5
        ' Centres the text on the form font's height. For a row height of 34 and a font height of
        ' 13, the offset is 10.5, and it is rounded when stored in the Integer.
        drawY = e.Bounds.Y + (e.Bounds.Height - Me.Font.Height) / 2
        strtext = ""
        'Display of the file name of the miniature
        pos = InStrRev(Doc.m_project.filename, Path.DirectorySeparatorChar)
        If pos > 0 Then
            strtext = "..." + Mid(ListBoxPages.Items(e.Index), pos + 1, Len(ListBoxPages.Items(e.Index)) - pos)
        End If
        'Show text
        SelectedBrush = New SolidBrush(ColorItem)
        e.Graphics.DrawString( _
            strtext, Me.Font, SelectedBrush, _
            New PointF(drawX, drawY))
        SelectedBrush.Dispose()
        font.Dispose()

        ' See if the item has the focus. If it does, draw the focus cues.
        ' The focus cues allow the user to tell which item has the focus
        ' when multiple controls exist on the form.
        ret = e.State And DrawItemState.Focus
        If ret Then
            e.DrawFocusRectangle()
        End If
    End Sub

    ''' <summary>
    ''' Clicking a page asks the kernel's IsSave first. A result of 0 puts the selection back on the
    ''' current page and loads nothing. Any other result unselects all kernel objects, loads the
    ''' chosen file into the document and rebuilds the object list.
    ''' </summary>
    Private Sub ListBoxPages_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBoxPages.MouseUp
        If m_app Is Nothing Then
            Return
        End If
        If m_app.ActiveMdiChild Is Nothing Then
            Return
        End If
        If ListBoxPages.SelectedIndex < 0 Then
            Return
        End If
        If m_app.ActiveMdiChild Is Nothing Then
            Return
        End If
        Dim Doc As FormDocument = CType(m_app.ActiveMdiChild, FormDocument)
        With Doc.m_kernel

            Dim ret As Object
            ret = .IsSave()
            If ret = 0 Then
                SelectCurrentPage()
                Return
            End If

            .UnSelectAll()
            Doc.m_document.LoadFile(CType(ListBoxPages.SelectedItem, String))
            RefreshList()
            Return

        End With
    End Sub

    Private Sub FormToolObjects_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
