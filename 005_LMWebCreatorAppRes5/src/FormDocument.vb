' Hosts one project document in a window with an edit tab and a play tab, and routes menus, keys,
' drag-and-drop and kernel events to the engine objects made in the constructor. A single panel,
' panelPlay, is the engine's drawing surface and is moved between the two tabs; the tab it sits in
' decides whether the engine runs in CREATE or PLAY mode. Most edit commands first switch to the
' edit tab, call the kernel, and then reload the element toolbar owned by the parent FormApp so
' its page and element lists match. The constructor must run before Load, and Load must run before
' any tab change is honoured. On close the engine objects are freed and the fields set to Nothing,
' which the guarded handlers check.
Imports LMHypKernelWrp5
Imports LMHypAppWRP5
Imports System.ComponentModel

Partial Public Class FormDocument
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Mode values passed to m_document.SetMode: PLAY when the panel sits in the play tab, CREATE
    ''' when it sits in the edit tab.
    ''' </summary>
    Public Const PLAY As Integer = 0
    Public Const CREATE As Integer = 2
    ''' <summary>
    ''' Standard Windows virtual-key codes for the four arrow keys, passed to AlignClick and
    ''' EnlargeClick to give the direction.
    ''' </summary>
    Private Const VK_LEFT As Integer = &H25
    Private Const VK_UP As Integer = &H26
    Private Const VK_RIGHT As Integer = &H27
    Private Const VK_DOWN As Integer = &H28
    ''' <summary>
    ''' Localised strings from the "strings" resource of this assembly, looked up for the current UI
    ''' culture; used for engine setup and menu texts.
    ''' </summary>
    Private m_ResMan As System.Resources.ResourceManager
    '
    Private m_initialise As Boolean

    ''' <summary>
    ''' Engine objects: m_document draws into panelPlay, m_kernel is obtained from it and raises the
    ''' events handled below, and m_project holds the loaded project and its player settings.
    ''' </summary>
    Public m_document As CLMDocument
    Public m_project As CLMProject
    Public m_kernel As CLMKernel
    ''' <summary>
    ''' Given by the caller through SetLibrairies and SetPreference; both must be set before
    ''' InitLibrairies, UpdateLibrairies or closing use them.
    ''' </summary>
    Private m_librairies As CLMLibrairies
    Private m_preference As CLMPreference
    '
    Private m_formapp As FormApp

    Public m_isdemo As Integer
    '
    Public m_lastTab As TabPage

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The engine objects are created as FormApp creates its own, the document on the play panel.
        m_ResMan = New System.Resources.ResourceManager("LMWebCreatorAppRes5.strings", Me.GetType().Assembly)
        ' Passing panelPlay.Handle makes the engine render into that panel, which is why the
        ' panel, not the tab, is moved on tab changes.
        m_document = New CLMDocument
        m_document.Initialise(panelPlay.Handle, m_ResMan.GetString("RES_APPREGBASEKEY"), m_ResMan.GetString("RES_ENVIRONMENT"), m_ResMan.GetString("RES_CDROM"), Application.ExecutablePath, m_ResMan.GetString("RES_APPNAME"), m_ResMan.GetString("RES_COMNAME"), m_ResMan.GetString("RES_WRPNAME"), m_ResMan.GetString("RES_HELPFILE"), 0)
        ' GetKernel fills m_kernel from the document, so the kernel exists only after Initialise
        ' and must be fetched before the handlers are attached.
        m_document.GetKernel(m_kernel)
        m_project = New CLMProject
        ' These handlers dereference m_formapp, which is assigned in Load and Enter.
        AddHandler m_kernel.ElementSelectionChange, AddressOf OnElementSelectionChange
        AddHandler m_kernel.PageChange, AddressOf OnPageChange
        AddHandler m_kernel.PageSave, AddressOf OnPageSave
        AddHandler m_kernel.ElementModified, AddressOf OnElementModified
    End Sub 'New

#Region " SET TEXTE MENU EN/FR "

    ''' <summary>
    ''' Fills menu captions from the resources; the Left/Right/Top/Bottom keys are shared by the
    ''' Align and Enlarge submenus.
    ''' </summary>
    Private Sub SetTextMenu()

        ' menu view 
        MenuItemRefresh.Text = m_ResMan.GetString("RES_MENU_VIEW_REFRESH")
        MenuItemBack.Text = m_ResMan.GetString("RES_MENU_VIEW_BACK")
        MenuItemHome.Text = m_ResMan.GetString("RES_MENU_VIEW_HOME")

        ' menu insertion 
        MenuItemInsert.Text = m_ResMan.GetString("RES_MENU_INSERT")
        MenuItemBringtoFront.Text = m_ResMan.GetString("RES_MENU_FORMAT_TOFRONT")
        MenuItemSendtoBack.Text = m_ResMan.GetString("RES_MENU_FORMAT_TOBACK")
        MenuItemAddButton.Text = m_ResMan.GetString("RES_MENU_INSERT_BUTTON")
        MenuItemAddImage.Text = m_ResMan.GetString("RES_MENU_INSERT_IMAGE")
        MenuItemAddText.Text = m_ResMan.GetString("RES_MENU_INSERT_TEXT")
        MenuItemAddAnimation.Text = m_ResMan.GetString("RES_MENU_INSERT_ANIM")
        MenuItemAddSound.Text = m_ResMan.GetString("RES_MENU_INSERT_SOUND")
        MenuItemAddCounter.Text = m_ResMan.GetString("RES_MENU_INSERT_COUNTER")

        ' menu edition
        MenuItemUndo.Text = m_ResMan.GetString("RES_MENU_EDIT_UNDO")
        MenuItemCut.Text = m_ResMan.GetString("RES_MENU_EDIT_CUT")
        MenuItemCopy.Text = m_ResMan.GetString("RES_MENU_EDIT_COPY")
        MenuItemPaste.Text = m_ResMan.GetString("RES_MENU_EDIT_PASTE")
        MenuItemDelete.Text = m_ResMan.GetString("RES_MENU_EDIT_DELETE")

        ' menu Format
        MenuItemAlign.Text = m_ResMan.GetString("RES_MENU_FORMAT_ALIGN")
        MenuItemAlignLeft.Text = m_ResMan.GetString("RES_MENU_FORMAT_LEFT")
        MenuItemAlignRight.Text = m_ResMan.GetString("RES_MENU_FORMAT_RIGHT")
        MenuItemAlignTop.Text = m_ResMan.GetString("RES_MENU_FORMAT_TOP")
        MenuItemAlignBottom.Text = m_ResMan.GetString("RES_MENU_FORMAT_BOTTOM")

        MenuItemEnlarge.Text = m_ResMan.GetString("RES_MENU_FORMAT_ENLARGE")
        MenuItemEnlargeLeft.Text = m_ResMan.GetString("RES_MENU_FORMAT_LEFT")
        MenuItemEnlargeRight.Text = m_ResMan.GetString("RES_MENU_FORMAT_RIGHT")
        MenuItemEnlargeTop.Text = m_ResMan.GetString("RES_MENU_FORMAT_TOP")
        MenuItemEnlargeBottom.Text = m_ResMan.GetString("RES_MENU_FORMAT_BOTTOM")

        MenuItemSelectAll.Text = m_ResMan.GetString("RES_MENU_EDIT_SELECTALL")

        ' menu Preferences
        MenuItemPreferences.Text = m_ResMan.GetString("RES_MENU_FILE_PREFERENCES")

        MenuItemProjectProperties.Text = m_ResMan.GetString("RES_MENU_FILE_PROJECTPROP")
        MenuItemPageProperties.Text = m_ResMan.GetString("RES_MENU_EDIT_PAGEPROPERTIES")
        MenuItemProperties.Text = m_ResMan.GetString("RES_MENU_EDIT_ELEMPROPERTIES")
        MenuItemLink.Text = m_ResMan.GetString("RES_MENU_EDIT_LINK")
    End Sub
#End Region
    ' Handles a tab click

    Private Sub tabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tabControl1.SelectedIndexChanged


        ' Before Load has run, any tab change is undone and the edit tab forced, so m_lastTab is
        ' not set by a premature selection.
        If m_initialise = False Then
            tabControl1.SelectedTab = tabEdit
            Return
        End If


        ' The edit-only context menu is dropped first and restored only if the edit tab ends up
        ' selected.
        panelPlay.ContextMenu = Nothing

        ' m_lastTab is the tab that currently holds panelPlay; leaving edit clears the selection,
        ' leaving play stops the background sound, and in both cases the panel is detached.
        If Not m_lastTab Is Nothing Then
            ' unselect the selected element
            If tabEdit Is m_lastTab Then
                m_kernel.UnSelectAll()

                ' remove the view
                tabEdit.Controls.Remove(panelPlay)
            ElseIf tabPlay Is m_lastTab Then
                m_project.StopBackgroundSound()
                tabPlay.Controls.Remove(panelPlay)
            End If
        End If
        ' add the view
        Dim newTab As Object = tabControl1.TabPages(tabControl1.SelectedIndex)
        ' Leaving the edit tab asks the kernel whether the page may be left; a result of 0
        ' reselects the edit tab, which re-enters this handler with edit as the new tab so the
        ' panel is attached again in CREATE mode.
        If (Not m_lastTab Is Nothing) AndAlso tabEdit Is m_lastTab AndAlso Not tabEdit Is newTab Then
            Dim rep As Object
            rep = m_kernel.IsSave()
            If rep = 0 Then
                tabControl1.SelectedTab = m_lastTab
                Return
            End If
        End If
        ' PanelBack of the toolbar is usable only in edit mode; the panel is reset to the top-left
        ' corner before being added, and play mode starts the project's background sound after
        ' SetMode.
        If tabControl1.TabPages(tabControl1.SelectedIndex) Is tabEdit Then
            m_formapp.m_FormToolbarElements.PanelBack.Enabled = True
            panelPlay.Left = 0
            panelPlay.Top = 0
            tabEdit.Controls.Add(panelPlay)
            panelPlay.ContextMenu = ContextMenuCreate
            m_document.SetMode(CREATE)
        ElseIf tabControl1.TabPages(tabControl1.SelectedIndex) Is tabPlay Then
            m_formapp.m_FormToolbarElements.PanelBack.Enabled = False
            panelPlay.Left = 0
            panelPlay.Top = 0
            tabPlay.Controls.Add(panelPlay)
            m_document.SetMode(PLAY)
            m_project.PlayBackgroundSound()
        End If
        ' Recorded last, so every branch above still sees the previous tab in m_lastTab.
        m_lastTab = tabControl1.TabPages(tabControl1.SelectedIndex)
    End Sub


    Private Sub FormDocument_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' Load can be raised more than once; the flag keeps the setup below to a single run and
        ' also unlocks the tab handler.
        If m_initialise = True Then
            Return
        End If
        m_initialise = True

        ' The document is shown inside FormApp, whose toolbar and helpers the handlers use.
        m_formapp = ParentForm

        SetTextMenu()
        ' A document opens in the edit tab; the switch sets m_lastTab and the engine's mode.
        tabControl1.SelectedTab = tabEdit
    End Sub

    ' Loads a project by name
    Public Function LoadFile(ByVal ProjetName As String)
        ' Loads the project, sizes the panel to the player extent and opens the first page in
        ' CREATE mode; returns False when the project names no first page or there is no document,
        ' True otherwise.
        Dim player As CLMPlayer

        m_project.LoadFile(ProjetName)
        If m_project.FirstPageFilename = "" Then
            Return False
        End If
        ' load the XSC file in the player
        If m_document Is Nothing Then
            Return False
        End If
        ' get player infomation
        m_project.GetPlayer(player)
        ' The panel gets 2 pixels on each side and the window 6 on each side and 15 above and
        ' below; a 640 x 480 player gives a 644 x 484 panel and a 652 x 510 client area.
        panelPlay.Width = player.w + 2 * 2
        panelPlay.Height = player.h + 2 * 2


        m_document.SetExtent(0, 0, player.w, player.h)
        m_kernel.SetInactiveDelayTime(player.InactiveDelayTime)
        ' The mode is set before the first page is loaded, so the page opens ready for editing.
        m_document.SetMode(CREATE)
        m_document.LoadFile(m_project.FirstPageFilename)
        ClientSize = New System.Drawing.Size(player.w + 6 * 2, player.h + 15 * 2)
        Return True
    End Function

    Public Sub SetLibrairies(ByRef librairies As CLMLibrairies)
        m_librairies = librairies
    End Sub


    Public Sub SetPreference(ByRef prefs As CLMPreference)
        m_preference = prefs
    End Sub


    ''' <summary>
    ''' Pushes the libraries into this document's kernel using the preferences; SetLibrairies and
    ''' SetPreference must have been called first.
    ''' </summary>
    Public Sub InitLibrairies()
        m_librairies.InitLibrairiesToKernel(m_preference, m_kernel)
    End Sub


    Public Sub UpdateLibrairies()
        m_librairies.UpdateLibrairiesToKernel(m_preference, m_kernel)
    End Sub
    ' Handle local accelerator keys



    Private Sub FormDocument_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyUp
        ' Each modifier becomes 1 when held and 0 otherwise, and the key value is passed with them
        ' to the kernel only on key release.
        Dim shift As Long
        Dim alt As Long
        Dim ctrl As Long

        shift = 0
        alt = 0
        ctrl = 0
        If e.Shift Then
            shift = 1
        End If
        If e.Alt Then
            alt = 1
        End If
        If e.Control Then
            ctrl = 1
        End If
        m_kernel.KeyPress(e.KeyValue, CInt(shift), CInt(alt), CInt(ctrl))
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Key presses are marked handled here; the keys reach the kernel through the KeyUp handler
    ''' above.
    ''' </summary>
    Private Sub FormDocument_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Sends the kernel the fixed key code 27 with no modifiers when focus leaves the form, the
    ''' same call made on deactivation and closing; the guard covers calls after closing has cleared
    ''' m_kernel.
    ''' </summary>
    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        If m_kernel Is Nothing Then
            Return
        End If
        m_kernel.KeyPress(27, 0, 0, 0)
    End Sub

    Protected Overrides Sub OnDeactivate(ByVal e As EventArgs)
        If m_kernel Is Nothing Then
            Return
        End If
        m_kernel.KeyPress(27, 0, 0, 0)
    End Sub

    Private Sub ContextMenuCreate_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles ContextMenuCreate.Popup
        ' Each time the context menu opens, its items are enabled from the current state: paste
        ' from the clipboard check, undo from the kernel, and the selection commands only when at
        ' least one element is selected.
        MenuItemPaste.Enabled = GetClipboardPasteInfo()

        If m_kernel.IsUndoEnable() = 1 Then
            MenuItemUndo.Enabled = True
        Else
            MenuItemUndo.Enabled = False
        End If

        If m_kernel.GetNSelect() = 0 Then
            MenuItemCut.Enabled = False
            MenuItemCopy.Enabled = False
            MenuItemDelete.Enabled = False
            MenuItemProperties.Enabled = False
            MenuItemLink.Enabled = False
            MenuItemAlignLeft.Enabled = False
            MenuItemAlignRight.Enabled = False
            MenuItemAlignTop.Enabled = False
            MenuItemAlignBottom.Enabled = False
            MenuItemEnlargeLeft.Enabled = False
            MenuItemEnlargeRight.Enabled = False
            MenuItemEnlargeTop.Enabled = False
            MenuItemEnlargeBottom.Enabled = False
        Else
            MenuItemCut.Enabled = True
            MenuItemCopy.Enabled = True
            MenuItemDelete.Enabled = True
            MenuItemProperties.Enabled = True
            MenuItemLink.Enabled = True
            MenuItemAlignLeft.Enabled = True
            MenuItemAlignRight.Enabled = True
            MenuItemAlignTop.Enabled = True
            MenuItemAlignBottom.Enabled = True
            MenuItemEnlargeLeft.Enabled = True
            MenuItemEnlargeRight.Enabled = True
            MenuItemEnlargeTop.Enabled = True
            MenuItemEnlargeBottom.Enabled = True
        End If
    End Sub
    ' Handles home click

    Public Sub MenuItemHome_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemHome.Click

        ' Navigation runs in play mode, so an edit-tab document is switched to play first, which
        ' also goes through the leave-edit check in the tab handler.
        If tabEdit Is m_lastTab Then
            tabControl1.SelectedTab = tabPlay
        End If

        m_kernel.HomeClick()

    End Sub
    ' Handles back click

    Public Sub MenuItemBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemBack.Click


        If tabEdit Is m_lastTab Then
            tabControl1.SelectedTab = tabPlay
        End If

        m_kernel.BackClick()

    End Sub
    ' Handles refresh clic

    Public Sub MenuItemRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemRefresh.Click

        ' Kernel commands that change the page content are followed by a refresh of the toolbar's
        ' element list; z-order changes also refresh its selection.
        m_kernel.RefreshClick()
        m_formapp.m_FormToolbarElements.RefreshList()
    End Sub
    ' Handles the bring to front

    Public Sub MenuItemBringtoFront_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemBringtoFront.Click

        m_kernel.BringToFrontClick()
        m_formapp.m_FormToolbarElements.RefreshList()
        m_formapp.m_FormToolbarElements.RefreshSelection()
    End Sub
    ' Handles the Send to back

    Public Sub MenuItemSendtoBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemSendtoBack.Click

        m_kernel.SendToBackClick()
        m_formapp.m_FormToolbarElements.RefreshList()
        m_formapp.m_FormToolbarElements.RefreshSelection()
    End Sub
    ' Handles the addition of a standard LM_BUT

    Public Sub MenuItemAddButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemAddButton.Click


        ' Inserting an element needs CREATE mode, so a play-tab document is switched to edit
        ' first; the type string picks the element kind and the toolbar's page list, element list
        ' and selection are then reloaded.
        If (tabPlay Is m_lastTab) Then
            tabControl1.SelectedTab = tabEdit
        End If


        m_kernel.AddObject("LMBUT")
        m_formapp.m_FormToolbarElements.LoadPagesList()
        m_formapp.m_FormToolbarElements.RefreshList()
        m_formapp.m_FormToolbarElements.RefreshSelection()
    End Sub
    ' Handles the addition of a standard LM_IMG

    Public Sub MenuItemAddImage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemAddImage.Click

        If tabPlay Is m_lastTab Then
            tabControl1.SelectedTab = tabEdit
        End If

        m_kernel.AddObject("LMIMG")
        m_formapp.m_FormToolbarElements.LoadPagesList()
        m_formapp.m_FormToolbarElements.RefreshList()
        m_formapp.m_FormToolbarElements.RefreshSelection()
    End Sub
    ' Handles the addition of a standard LM_TXT

    Public Sub MenuItemAddText_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemAddText.Click

        If tabPlay Is m_lastTab Then
            tabControl1.SelectedTab = tabEdit
        End If


        m_kernel.AddObject("LMTXT")
        m_formapp.m_FormToolbarElements.LoadPagesList()
        m_formapp.m_FormToolbarElements.RefreshList()
        m_formapp.m_FormToolbarElements.RefreshSelection()
    End Sub
    ' Handles the addition of a LM_FLC

    Public Sub MenuItemAddAnimation_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemAddAnimation.Click

        If tabPlay Is m_lastTab Then
            tabControl1.SelectedTab = tabEdit
        End If

        m_kernel.AddObject("LMFLC")
        m_formapp.m_FormToolbarElements.LoadPagesList()
        m_formapp.m_FormToolbarElements.RefreshList()
        m_formapp.m_FormToolbarElements.RefreshSelection()
    End Sub
    ' Handles the addition of a standard LM_SND

    Public Sub MenuItemAddSound_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemAddSound.Click

        If tabPlay Is m_lastTab Then
            tabControl1.SelectedTab = tabEdit
        End If

        m_kernel.AddObject("LMSND")
        m_formapp.m_FormToolbarElements.LoadPagesList()
        m_formapp.m_FormToolbarElements.RefreshList()
        m_formapp.m_FormToolbarElements.RefreshSelection()
    End Sub
    ' Handles the addition of a standard LM_COUNTER

    Public Sub MenuItemAddCounter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemAddCounter.Click

        If tabPlay Is m_lastTab Then
            tabControl1.SelectedTab = tabEdit
        End If

        m_kernel.AddObject("LMCOUN")
        m_formapp.m_FormToolbarElements.LoadPagesList()
        m_formapp.m_FormToolbarElements.RefreshList()
        m_formapp.m_FormToolbarElements.RefreshSelection()
    End Sub

    Public Sub MenuItemUndo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemUndo.Click

        m_kernel.UndoClick()
        m_formapp.m_FormToolbarElements.RefreshList()
        m_formapp.m_FormToolbarElements.RefreshSelection()
    End Sub

    Public Sub MenuItemCut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemCut.Click

        ' Cut and delete change the element list and refresh it; copy leaves the page unchanged,
        ' so nothing is refreshed.
        m_kernel.CutClick()
        m_formapp.m_FormToolbarElements.RefreshList()
    End Sub

    Public Sub MenuItemCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemCopy.Click

        m_kernel.CopyClick()
    End Sub

    Public Sub MenuItemPaste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemPaste.Click

        ' The switch to edit is needed because FDrop ignores files unless the edit tab is active.
        If tabPlay Is m_lastTab Then
            tabControl1.SelectedTab = tabEdit
        End If


        ' get the clipboard information
        Dim DataObj As System.Windows.Forms.IDataObject
        DataObj = Clipboard.GetDataObject()

        ' Files on the clipboard are inserted as if dropped; otherwise PasteFromWinFormat is tried
        ' first and the kernel's own paste is used only when it returns 0.
        If DataObj.GetDataPresent(DataFormats.FileDrop) Then
            Me.FDrop(DataObj.GetData(DataFormats.FileDrop))

            ' Copy from the BACK
        ElseIf m_document.PasteFromWinFormat() = 0 Then
            m_kernel.PasteClick()
        End If

        m_formapp.m_FormToolbarElements.RefreshList()
        m_formapp.m_FormToolbarElements.RefreshSelection()
    End Sub

    ' Handles the deleting of the current element

    Public Sub MenuItemDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemDelete.Click


        m_kernel.DeleteClick()
        m_formapp.m_FormToolbarElements.RefreshList()
    End Sub

    Public Sub MenuItemSelectAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemSelectAll.Click

        m_kernel.SelectAllClick()
        m_formapp.m_FormToolbarElements.RefreshSelection()
    End Sub
    ' Align left

    Public Sub MenuItemAlignLeft_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemAlignLeft.Click


        ' Aligns the selected elements in the arrow-key direction; the enlarge handlers below pass
        ' the same codes to EnlargeClick.
        m_kernel.AlignClick(VK_LEFT)
    End Sub
    ' Align right

    Public Sub MenuItemAlignRight_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemAlignRight.Click


        m_kernel.AlignClick(VK_RIGHT)
    End Sub
    ' align up

    Public Sub MenuItemAlignTop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemAlignTop.Click


        m_kernel.AlignClick(VK_UP)
    End Sub
    ' Align down

    Public Sub MenuItemAlignBottom_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemAlignBottom.Click


        m_kernel.AlignClick(VK_DOWN)
    End Sub


    Public Sub MenuItemEnlargeLeft_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemEnlargeLeft.Click


        m_kernel.EnlargeClick(VK_LEFT)
    End Sub

    Public Sub MenuItemEnlargeRight_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemEnlargeRight.Click


        m_kernel.EnlargeClick(VK_RIGHT)
    End Sub

    Public Sub MenuItemEnlargeTop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemEnlargeTop.Click


        m_kernel.EnlargeClick(VK_UP)
    End Sub

    Public Sub MenuItemEnlargeBottom_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemEnlargeBottom.Click
        m_kernel.EnlargeClick(VK_DOWN)
    End Sub
    ' Preferences items

    Private Sub MenuItemPreferences_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemPreferences.Click

        ' Delegates to the parent window's preferences command so both menus share one dialog
        ' path.
        m_formapp.PreferencesItem_Click(Nothing, Nothing)
    End Sub


    Public Sub MenuItemProjectProperties_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemProjectProperties.Click

        If tabPlay Is m_lastTab Then
            tabControl1.SelectedTab = tabEdit
        End If


        ' Opens the project dialog with the language split from m_formapp.m_lang (characters 1-2
        ' and 4-5) and the shared kernel and project.
        Dim dlgprojet As FormProject
        dlgprojet = New FormProject
        dlgprojet.lang = Mid(m_formapp.m_lang, 1, 2)
        dlgprojet.slang = Mid(m_formapp.m_lang, 4, 2)
        dlgprojet.m_kernel = m_kernel
        dlgprojet.project = m_project
        Dim player As CLMPlayer
        If dlgprojet.ShowDialog(Me) = DialogResult.OK Then

            ' On OK the project is saved and the caption, panel size, engine extent and inactive
            ' delay are reapplied as in LoadFile, without resizing the window.
            m_project.Save()
            UpdateCaptionTitle()
            m_project.GetPlayer(player)
            panelPlay.Width = player.w + 2 * 2
            panelPlay.Height = player.h + 2 * 2
            m_document.SetExtent(0, 0, player.w, player.h)
            m_kernel.SetInactiveDelayTime(player.InactiveDelayTime)
        End If
        ' The shared engine references are detached from the dialog before it is disposed.
        dlgprojet.m_kernel = Nothing
        dlgprojet.project = Nothing
        dlgprojet.Dispose()

    End Sub
    ' Modify page information


    Public Sub MenuItemPageProperties_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemPageProperties.Click

        If tabPlay Is m_lastTab Then
            tabControl1.SelectedTab = tabEdit
        End If

        ' A page edit can change the page list and the page title, so lists and caption are
        ' refreshed afterwards.
        m_kernel.PageModifyClick()
        m_formapp.m_FormToolbarElements.LoadPagesList()
        m_formapp.m_FormToolbarElements.RefreshList()
        m_formapp.m_FormToolbarElements.RefreshSelection()

        UpdateCaptionTitle()
    End Sub
    ' Modify the element

    Public Sub MenuItemProperties_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemProperties.Click

        If tabPlay Is m_lastTab Then
            tabControl1.SelectedTab = tabEdit
        End If

        ' Element edits can change the page title shown in the caption, so it is refreshed after
        ' the dialog.
        m_kernel.ElementsModifyClick()
        UpdateCaptionTitle()
    End Sub
    ' Change link

    Public Sub MenuItemLink_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItemLink.Click

        If tabPlay Is m_lastTab Then
            tabControl1.SelectedTab = tabEdit
        End If

        ' Links can create or change pages, so the page list is reloaded.
        m_kernel.LinkClick()
        m_formapp.m_FormToolbarElements.LoadPagesList()

    End Sub

    ''' <summary>
    ''' Drags over the form and over the panel share FDragOver, and drops share FDrop.
    ''' </summary>
    Private Sub FormDocument_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles MyBase.DragOver
        FDragOver(e)
    End Sub
    ' Handles DRAGOVER

    Private Sub panelPlay_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles panelPlay.DragOver

        FDragOver(e)
    End Sub
    ' Handles DROP

    Private Sub panelPlay_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles panelPlay.DragDrop
        Me.FDrop(e.Data.GetData(DataFormats.FileDrop))
    End Sub

    Private Sub FormDocument_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles MyBase.DragDrop
        Me.FDrop(e.Data.GetData(DataFormats.FileDrop))
    End Sub
    ' Handles drag & drop completion msgs

    Private Sub FDragOver(ByVal e As System.Windows.Forms.DragEventArgs)


        ' Copy is offered only in the edit tab; elsewhere the effect stays at none and the drop is
        ' refused.
        If tabEdit Is m_lastTab Then

            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    ''' <summary>
    ''' Inserts dropped or pasted files into the current page; each .XSC file is opened as a
    ''' separate document, any other file is handed to the app helper for this kernel.
    ''' </summary>
    Private Sub FDrop(ByRef filenames As String())


        If tabEdit IsNot m_lastTab Then
            Return
        End If


        ' The kernel checks the whole list first; a result of 0 rejects every file.
        If m_kernel.ValidateOFNScnDrive(filenames, -1) = 0 Then
            Return
        End If

        Dim ext As String
        Dim dot As Integer


        Dim i As Integer
        For i = 0 To filenames.Length - 1
            ' The extension is the text after the last dot, upper-cased: for c:\a\page.xsc the dot
            ' is at 10 of 13 characters, Mid takes 3 characters from 11, giving XSC; a name
            ' without a dot gives the whole name.
            dot = InStrRev(filenames(i), ".")
            ext = Mid$(filenames(i), dot + 1, Len(filenames(i)) - dot)
            If Not ext Is Nothing Then
                ext = UCase(ext)
                If ext = "XSC" Then
                    m_formapp.OpenDocument(filenames(i))
                Else
                    ' After each non-XSC file the toolbar lists are reloaded so the new element
                    ' appears.
                    m_formapp.m_apputil.DropFile(m_kernel, filenames(i))
                    m_formapp.m_FormToolbarElements.LoadPagesList()
                    m_formapp.m_FormToolbarElements.RefreshList()
                    m_formapp.m_FormToolbarElements.RefreshSelection()
                End If
            End If
        Next i
    End Sub

    Private Sub FormDocument_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Enter

        ' The toolbar is shared between documents, so on activation m_formapp is refreshed and
        ' PanelBack set by the same rule as in the tab handler.
        m_formapp = ParentForm

        If tabControl1.TabPages(tabControl1.SelectedIndex) Is tabEdit Then
            m_formapp.m_FormToolbarElements.PanelBack.Enabled = True
        ElseIf tabControl1.TabPages(tabControl1.SelectedIndex) Is tabPlay Then
            m_formapp.m_FormToolbarElements.PanelBack.Enabled = False
        End If
    End Sub

    Private Sub FormDocument_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing

        ' Without the engine objects, the parent form or its helpers there is nothing to free, and
        ' the close goes ahead.
        If m_project Is Nothing Then
            Return
        End If

        If m_kernel Is Nothing Then
            Return
        End If

        If m_document Is Nothing Then
            Return
        End If

        If m_formapp Is Nothing Then
            Return
        End If

        If m_formapp.m_FormToolbarElements Is Nothing Then
            Return
        End If

        If m_formapp.m_apputil Is Nothing Then
            Return
        End If

        Dim rep As Object
        ' The save question is asked only when the kernel has something to undo; an answer of 0
        ' cancels the close and keeps everything alive.
        If m_kernel.IsUndoEnable() = 1 Then
            rep = m_kernel.IsSave()
            If rep = 0 Then
                e.Cancel = True
                Return
            End If
        End If

        ' The lists are emptied once the question is answered: its close enables the tool window
        ' again, which reloads them from this document.
        m_formapp.m_FormToolbarElements.ClearPagesList()
        m_formapp.m_FormToolbarElements.ClearList()

        ' Cleanup order: fixed key code 27 to the kernel, libraries freed while the kernel still
        ' exists, kernel events deactivated, selection cleared, then the project and document
        ' disposed.
        m_kernel.KeyPress(27, 0, 0, 0)

        m_librairies.FreeLibrairiesToKernel(m_preference, m_kernel)
        m_kernel.DeactivateEvent()
        m_kernel.UnSelectAll()

        m_project.Dispose()
        m_document.Dispose()
        ' Clearing the fields makes the guarded handlers (lost focus, deactivate, location
        ' changes, caption) return once the form is closed.
        m_project = Nothing
        m_kernel = Nothing
        m_document = Nothing

    End Sub


    ''' <summary>
    ''' Kernel selection changes update the toolbar only while it is visible.
    ''' </summary>
    Private Sub OnElementSelectionChange()
        If m_formapp.m_FormToolbarElements.Visible Then
            m_formapp.m_FormToolbarElements.RefreshSelection()
        End If
    End Sub
    ' Update the caption

    Public Sub UpdateCaptionTitle()
        ' Builds the caption from the player's caption title and the current page title: caption
        ' Demo and page Home give Demo (Home); with an empty page title the caption stands alone.
        Dim player As CLMPlayer
        If m_project Is Nothing Then
            Return
        End If
        m_project.GetPlayer(player)
        If m_kernel.GetCurrentTitlePage() = "" Then ' cf. dl. combo pages via LMCST5_EVENT_PAGE_MODIFY
            Me.Text = player.CaptionTitle
        Else
            Me.Text = player.CaptionTitle & " (" & m_kernel.GetCurrentTitlePage() & ")"
        End If
        Return
    End Sub

    Private Sub OnPageChange()

        ' A new page is shown from the top-left, so both tabs' scroll positions are reset along
        ' with the caption.
        UpdateCaptionTitle()
        tabEdit.AutoScrollPosition = New Point(0, 0)
        tabPlay.AutoScrollPosition = New Point(0, 0)
    End Sub

    ''' <summary>
    ''' The kernel is told whenever the form or the panel moves; the guard covers events after
    ''' closing.
    ''' </summary>
    Private Sub FormDocument_LocationChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.LocationChanged

        If m_kernel Is Nothing Then
            Return
        End If
        m_kernel.LocationChange()

    End Sub

    Private Sub panelPlay_LocationChanged(ByVal sender As Object, ByVal e As EventArgs) Handles panelPlay.LocationChanged

        If m_kernel Is Nothing Then
            Return
        End If
        m_kernel.LocationChange()
    End Sub


    Public Function CreateNewProject()
        ' Returns whatever m_project.Create gives for the argument -1.
        Return m_project.Create(-1)

    End Function

    Private Sub OnPageSave()

        ' After the kernel saves a page, only the toolbar's thumbnail of the current page is
        ' redrawn.
        m_formapp.m_FormToolbarElements.RefreshCurrentThumbnail()
    End Sub


    Private Sub OnElementModified()

        ' Any element change reloads all three toolbar views, matching the insert handlers.
        m_formapp.m_FormToolbarElements.LoadPagesList()
        m_formapp.m_FormToolbarElements.RefreshList()
        m_formapp.m_FormToolbarElements.RefreshSelection()
    End Sub

End Class
