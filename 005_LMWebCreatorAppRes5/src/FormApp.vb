' Main MDI window of the editor. The constructor sets the thread culture from the kernel and loads
' preferences, libraries, licence and distribution objects, and either licence check can end the
' process. It then builds every menu and toolbar item in code and restores the toolbar layout
' saved in the registry. OnActivated finishes setup once: it docks the element panel on the right
' and opens any project named on the command line. Menu and toolbar clicks arrive through
' BarItemCodeBind handlers bound by item name, and most forward to the active FormDocument or its
' kernel. UpdateMenu runs on every Application.Idle and sets item states from the active child's
' tab and selection, while changed preferences reach each child's kernel through
' SetKenelPreference.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Threading
Imports System.IO
Imports LMWebCreatorKernelRes5
Imports Crownwood.Magic.Menus
Imports Crownwood.Magic.Common
Imports Crownwood.Magic.Controls
Imports Microsoft.Win32
Imports BradaFen.Windows.Forms
Imports LMWebCreatorClass5
Public Class FormApp
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Windows virtual-key codes of the four arrow keys.
    ''' </summary>
    Private Const VK_LEFT As Integer = &H25
    Private Const VK_UP As Integer = &H26
    Private Const VK_RIGHT As Integer = &H27
    Private Const VK_DOWN As Integer = &H28

    ''' <summary>
    ''' Set once, in OnActivated. Until then UpdateMenu, OnDeactivate and the bounds tracking in
    ''' FormApp_SizeChanged and FormApp_Move do nothing.
    ''' </summary>
    Private m_initialise As Boolean = False
    ''' <summary>
    ''' Max flag read from preferences in the constructor; OnActivated maximizes the window when it
    ''' is 1.
    ''' </summary>
    Private globalmax As Long
    ''' <summary>
    ''' Its kernel is set to the helper kernel in the constructor before OpenItem_Click can use it
    ''' for the open dialog.
    ''' </summary>
    Private OpenFile As ClassOpenFile = New ClassOpenFile

    ''' <summary>
    ''' Hosts the element panel docked in OnActivated; ShowToolbarElementsItem_Click hides or shows
    ''' all its contents at once.
    ''' </summary>
    Protected m_manager As Crownwood.Magic.Docking.DockingManager

    Protected m_style As VisualStyle

    ''' <summary>
    ''' Culture name supplied by the kernel at startup; both thread cultures are built from it, and
    ''' de-DE changes the licence setup.
    ''' </summary>
    Public m_lang As String
    ''' <summary>
    ''' Helper used for Save As, browser preview and, on closing, StopHookingBackground.
    ''' </summary>
    Public m_apputil As LMHypAppWRP5.CLMAppUtil
    Private m_librairies As LMHypAppWRP5.CLMLibrairies
    Private m_preference As LMHypAppWRP5.CLMPreference
    Private m_diffusion As LMHypAppWRP5.CLMDiffusion
    Private m_licence As LMHypAppWRP5.CLMLicence
    ''' <summary>
    ''' Never shown; it is initialised with the main window handle and the application resource
    ''' strings so that GetKernel can return m_bidonkernel.
    ''' </summary>
    Private m_bidondocument As LMHypAppWRP5.CLMDocument
    ''' <summary>
    ''' Kernel not tied to any open project, used for help, the preferences dialog, the about box,
    ''' library editing, the open dialog and loading m_diffusion.
    ''' </summary>
    Private m_bidonkernel As LMHypKernelWrp5.CLMKernel
    ''' <summary>
    ''' Element panel, created and docked in OnActivated and refreshed whenever a document opens or
    ''' the active child changes.
    ''' </summary>
    Public m_FormToolbarElements As FormToolObjects
    Public m_ResMan As Resources.ResourceManager

    ''' <summary>
    ''' Filled by m_diffusion.GetItem in CoolBarsCreateItems and passed back to m_diffusion.Execute
    ''' when a project is distributed.
    ''' </summary>
    Private m_id_distribute As Integer

    ''' <summary>
    ''' Bar manager from the BradaFen library, created in CoolBarsCreateItems with this form as its
    ''' main window and the ImageIcons images.
    ''' </summary>
    Private CoolBars As CoolBarsCodeBind

    Private MainMenu As Bar

    Private ToolBarEdit As Bar
    Private ToolBarInsert As Bar
    Private ToolBarOthers As Bar
    Private Toolbar As Bar
    ''' <summary>
    ''' Recent-project submenu of the File menu; UpdateMenuRecentProjects empties and refills it.
    ''' </summary>
    Private FileRecentProjectPopup As BradaFen.Windows.Forms.Bar

    ''' <summary>
    ''' Menu and toolbar items, all created in CoolBarsCreateItems and placed by CoolBars_CreateMenu
    ''' and the bar setup; UpdateMenu sets their Disabled state on each idle pass.
    ''' </summary>
    Private NewPagesItem As BradaFen.Windows.Forms.BarItem
    Private ProjectPropertiesItem As BradaFen.Windows.Forms.BarItem
    Private OpenItem As BradaFen.Windows.Forms.BarItem
    Private SaveItem As BradaFen.Windows.Forms.BarItem
    Private SaveProjectAsItem As BradaFen.Windows.Forms.BarItem
    Private CloseItem As BradaFen.Windows.Forms.BarItem
    Private PrintItem As BradaFen.Windows.Forms.BarItem
    Private PreferencesItem As BradaFen.Windows.Forms.BarItem
    Private ExitItem As BradaFen.Windows.Forms.BarItem
    Private NewProjectItem As BradaFen.Windows.Forms.BarItem
    Private DistributeItem As BradaFen.Windows.Forms.BarItem
    Private UndoItem As BradaFen.Windows.Forms.BarItem
    Private CutItem As BradaFen.Windows.Forms.BarItem
    Private CopyItem As BradaFen.Windows.Forms.BarItem
    Private PasteItem As BradaFen.Windows.Forms.BarItem
    Private DeleteItem As BradaFen.Windows.Forms.BarItem
    Private LinkItem As BradaFen.Windows.Forms.BarItem
    Private ElementsPropertiesItem As BradaFen.Windows.Forms.BarItem
    Private SelectAllItem As BradaFen.Windows.Forms.BarItem
    Private PagePropertiesItem As BradaFen.Windows.Forms.BarItem
    Private ViewInIEItem As BradaFen.Windows.Forms.BarItem
    Private ViewInNetscape4Item As BradaFen.Windows.Forms.BarItem
    Private ViewInNetscape6Item As BradaFen.Windows.Forms.BarItem
    Private RefreshItem As BradaFen.Windows.Forms.BarItem
    Private BackItem As BradaFen.Windows.Forms.BarItem
    Private HomeItem As BradaFen.Windows.Forms.BarItem
    ''' <summary>
    ''' Public, unlike the other items; its check mark mirrors the element panel's visibility in
    ''' UpdateMenu.
    ''' </summary>
    Public ShowToolbarElementsItem As BradaFen.Windows.Forms.BarCheckItem
    Private DisableAutoLinkItem As BradaFen.Windows.Forms.BarCheckItem
    Private DisableEffectsItem As BradaFen.Windows.Forms.BarCheckItem
    Private ActiveGridItem As BradaFen.Windows.Forms.BarCheckItem
    Private ShowGridItem As BradaFen.Windows.Forms.BarCheckItem
    Private InsertImageItem As BradaFen.Windows.Forms.BarItem
    Private InsertAnimationItem As BradaFen.Windows.Forms.BarItem
    Private InsertTextItem As BradaFen.Windows.Forms.BarItem
    Private InsertSoundItem As BradaFen.Windows.Forms.BarItem
    Private InsertButtonItem As BradaFen.Windows.Forms.BarItem
    Private InsertCounterItem As BradaFen.Windows.Forms.BarItem
    Private BringToFrontItem As BradaFen.Windows.Forms.BarItem
    Private SendToBackItem As BradaFen.Windows.Forms.BarItem
    Private AlignLeftItem As BradaFen.Windows.Forms.BarItem
    Private AlignRightItem As BradaFen.Windows.Forms.BarItem
    Private AlignBottomItem As BradaFen.Windows.Forms.BarItem
    Private AlignTopItem As BradaFen.Windows.Forms.BarItem
    Private EnlargeLeftItem As BradaFen.Windows.Forms.BarItem
    Private EnlargeRightItem As BradaFen.Windows.Forms.BarItem
    Private EnlargeBottomItem As BradaFen.Windows.Forms.BarItem
    Private EnlargeTopItem As BradaFen.Windows.Forms.BarItem
    Private WindowHorizontalItem As BradaFen.Windows.Forms.BarItem
    Private WindowVerticalItem As BradaFen.Windows.Forms.BarItem
    Private WindowCascadeItem As BradaFen.Windows.Forms.BarItem
    Private WindowArrangeIconesItem As BradaFen.Windows.Forms.BarItem
    Private HelpItem As BradaFen.Windows.Forms.BarItem
    Private FAQItem As BradaFen.Windows.Forms.BarItem
    Private AboutItem As BradaFen.Windows.Forms.BarItem
    Private CheckForUpdatesItem As BradaFen.Windows.Forms.BarItem

    ''' <summary>
    ''' Each bind is bound to its item's Name and carries the Click handler added in
    ''' CoolBarsCreateItems.
    ''' </summary>
    Private NewPagesItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private ProjectPropertiesItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private OpenItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private SaveItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private SaveProjectAsItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private CloseItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private PrintItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private PreferencesItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private ExitItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private NewProjectItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private DistributeItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private UndoItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private CutItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private CopyItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private PasteItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private DeleteItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private LinkItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private ElementsPropertiesItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private SelectAllItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private PagePropertiesItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private ViewInIEItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private ViewInNetscape4ItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private ViewInNetscape6ItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private RefreshItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private BackItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private HomeItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Public ShowToolbarElementsItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private DisableAutoLinkItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private DisableEffectsItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private ActiveGridItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private ShowGridItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private InsertImageItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private InsertAnimationItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private InsertTextItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private InsertSoundItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private InsertButtonItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private InsertCounterItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private BringToFrontItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private SendToBackItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private AlignLeftItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private AlignRightItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private AlignBottomItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private AlignTopItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private EnlargeLeftItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private EnlargeRightItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private EnlargeBottomItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private EnlargeTopItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private WindowHorizontalItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private WindowVerticalItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private WindowCascadeItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private WindowArrangeIconesItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private HelpItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private FAQItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private AboutItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind
    Private CheckForUpdatesItemCodeBind As BradaFen.Windows.Forms.BarItemCodeBind

    ''' <summary>
    ''' Startup order matters here. The culture is set before any resource string is shown. The
    ''' wrapper objects and licence checks run before InitializeComponent. m_diffusion must exist
    ''' before CoolBarsCreateItems calls its GetItem. Either licence check can end the process with
    ''' End before the main window is ever displayed.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Strings come from the LMWebCreatorAppRes5.strings resources embedded in this assembly
        ' and follow the UI culture set just below.
        m_ResMan = New Resources.ResourceManager("LMWebCreatorAppRes5.strings", Me.GetType().Assembly)

        'traitement specifique a la langue
        Dim myKernel As LMHypKernelWrp5.CLMKernel
        myKernel = New LMHypKernelWrp5.CLMKernel()
        ' The kernel object is created only to supply the culture name in m_lang and is released
        ' right after.
        myKernel.GetAppliactionLanguage(m_lang)
        myKernel = Nothing
        ' Setting both cultures makes m_ResMan lookups and formatting follow the kernel's language
        ' for the rest of the session.
        Thread.CurrentThread.CurrentCulture = New CultureInfo(m_lang)
        Thread.CurrentThread.CurrentUICulture = New CultureInfo(m_lang)

        ' Declared as Object, so Show, Update and Close are late bound; Update paints the splash
        ' right away, before the message loop runs.
        Dim loadForm As Object = New FormLoad()
        loadForm.Show()
        loadForm.Update()

        Dim registryBase As String
        ' Base registry key, shared by preferences, libraries, the helper document and the toolbar
        ' layout storage.
        registryBase = m_ResMan.GetString("RES_APPREGBASEKEY")

        m_apputil = New LMHypAppWRP5.CLMAppUtil
        ' Initialised with the executable path before anything else uses the helper.
        m_apputil.Init(Application.ExecutablePath)

        Dim heightValue As Long
        Dim topValue As Long
        Dim leftValue As Long
        Dim widthValue As Long
        Dim max As Long

        m_preference = New LMHypAppWRP5.CLMPreference
        ' Preferences are read before anything needs the grid flags, history or window bounds they
        ' hold.
        m_preference.Load(registryBase)

        m_librairies = New LMHypAppWRP5.CLMLibrairies
        m_librairies.LoadLibrairies(Application.ExecutablePath, registryBase)

        m_bidondocument = New LMHypAppWRP5.CLMDocument
        ' The helper document gets the resource strings that name the application, its
        ' environment, help file and components; its kernel is taken right after for the work done
        ' with no project open.
        m_bidondocument.Initialise(Me.Handle, m_ResMan.GetString("RES_APPREGBASEKEY"), m_ResMan.GetString("RES_ENVIRONMENT"), m_ResMan.GetString("RES_CDROM"), Application.ExecutablePath, m_ResMan.GetString("RES_APPNAME"), m_ResMan.GetString("RES_COMNAME"), m_ResMan.GetString("RES_WRPNAME"), m_ResMan.GetString("RES_HELPFILE"), 0)
        m_bidondocument.GetKernel(m_bidonkernel)

        Dim Path As String

        ' When the kernel knows an initial directory for Path_Projects, the RES_PROJECTDIRECTORY
        ' subfolder is appended with a backslash on each side. For example C:\Data becomes
        ' C:\Data\<subfolder>\, which is stored back for the open dialog. With no known directory
        ' nothing changes.
        If m_bidonkernel.GetOpenFileInitialDirectory("Path_Projects", Path) Then
            Path = Path & "\" & m_ResMan.GetString("RES_PROJECTDIRECTORY") & "\"
            m_bidonkernel.SetOpenFileInitialDirectory("Path_Projects", Path)
        End If

        m_licence = New LMHypAppWRP5.CLMLicence
        ' Only the de-DE culture makes this extra licence call, and it comes before Initialise.
        If (m_lang = "de-DE") Then
            m_licence.SetTimeBoumb(60)
        End If
        m_licence.Initialise(Application.ExecutablePath, m_ResMan.GetString("RES_APPNAME"), m_ResMan.GetString("RES_SERIALKEY"), "{9A009500-8677-4983-85A3-DDF2B5C77FCA}")

        ' When IsAppBatch returns False it has already shown its warning, and End stops the
        ' process at once, so none of the later setup runs.
        If Not IsAppBatch() Then
            End
        End If

        ' An expired licence only brings up a warning here; whether the program stops is decided
        ' by IsLimited below.
        If m_licence.isExpired() = 1 Then
            Dim m_resheader As Resources.ResourceManager = New Resources.ResourceManager("LMWebCreatorAppRes5.strings", Me.GetType().Assembly)
            MsgBox(m_resheader.GetString("RES_TIMEBOMB_EXPIRED"), , m_ResMan.GetString("RES_WARNING"))
        End If

        ' IsLimited may show the About box; the process ends only when it returns True.
        If IsLimited() = True Then
            End
        End If

        ' Loaded with the helper kernel before the bars are built, because CoolBarsCreateItems
        ' asks m_diffusion for the distribute entry.
        m_diffusion = New LMHypAppWRP5.CLMDiffusion
        m_diffusion.Load(m_bidonkernel)

        InitializeComponent()

        ' Items must exist before CoolbarsRestoreMenuAndBars, which places them in the menus and
        ' bars and restores their check states.
        CoolBarsCreateItems()
        CoolbarsRestoreMenuAndBars()

        m_style = VisualStyle.IDE
        ' The docking manager uses the IDE visual style and is bound to this form.
        m_manager = New Crownwood.Magic.Docking.DockingManager(Me, m_style)
        m_manager.OuterControl = Me.MainMenu.BarControl
        m_manager.OuterControl = Me.ToolBarEdit.BarControl
        m_manager.OuterControl = Me.ToolBarInsert.BarControl
        m_manager.OuterControl = Me.ToolBarOthers.BarControl
        m_manager.OuterControl = Me.Toolbar.BarControl

        '******************************************************
        'debut de creation de la fenetre
        '******************************************************

        'lecture de la taille et la position de la fenetre dans les prefs
        OpenFile.m_kernel = m_bidonkernel
        ' The values arrive in the order max, left, top, width, height. FormApp_SizeChanged passes
        ' SetApplicationBound the same order.
        m_preference.GetApplicationBound(max, leftValue, topValue, widthValue, heightValue)

        ' The normal-state bounds are applied here; a maximized start waits for OnActivated
        ' through globalmax.
        Me.Left = leftValue
        Me.Top = topValue
        Me.Width = widthValue
        Me.Height = heightValue
        ' The bounds are kept as saved: no font scaling when the form loads.
        Me.AutoScale = False
        globalmax = max
        ' These two are forced off on every start, overriding the states just read back by
        ' CoolbarsRestoreMenuAndBars, so both items start unchecked.
        DisableAutoLinkItem.Checked = False
        DisableEffectsItem.Checked = False

        ' The splash closes only after all the setup above has finished.
        loadForm.Close()
        loadForm = Nothing

        ' UpdateMenu runs each time the message queue empties, so item states follow the active
        ' document without per-event bookkeeping.
        AddHandler Application.Idle, AddressOf OnIdle

    End Sub

    ''' <summary>
    ''' Once setup is done, losing focus sends key code 27, the Escape character, with zero extra
    ''' arguments to the active document's kernel. With no active child, or before OnActivated has
    ''' run, nothing is sent.
    ''' </summary>
    Protected Overrides Sub OnDeactivate(ByVal e As EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        If Me.m_initialise = False Then
            Exit Sub
        End If

        ' The cast relies on every MDI child being a FormDocument, as are all the children this
        ' form creates in OpenDocument and NewProjectItem_Click.
        Dim child As FormDocument = ActiveMdiChild
        If child.m_kernel Is Nothing = False Then
            child.m_kernel.KeyPress(27, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Does the setup that needs a shown window, once. The null checks skip any activation that
    ''' comes before the constructor has created these objects. After the first full pass,
    ''' m_initialise makes every later activation return at once.
    ''' </summary>
    Protected Overrides Sub OnActivated(ByVal e As EventArgs)
        If m_diffusion Is Nothing = True Then
            Exit Sub
        End If

        If m_librairies Is Nothing = True Then
            Exit Sub
        End If

        If m_manager Is Nothing = True Then
            Exit Sub
        End If
        If Me.m_initialise Then Exit Sub

        Me.m_initialise = True
        ' A stored max flag of 1 opens maximized; any other value opens in the normal state with
        ' the bounds set in the constructor.
        If (globalmax = 1) Then
            Me.WindowState = FormWindowState.Maximized
        Else
            Me.WindowState = FormWindowState.Normal
        End If
        ' The recent list can be filled now because CoolBars_CreateMenu has already created the
        ' popup.
        UpdateMenuRecentProjects()

        ' The element panel is created here rather than in the constructor, with this form as
        ' owner. It is docked on the right at a display size of 200 by 100, with ImageList image 0
        ' as its icon and caption and close buttons.
        m_FormToolbarElements = New FormToolObjects(Me)
        Dim toolContent As Crownwood.Magic.Docking.Content
        toolContent = m_manager.Contents.Add(m_FormToolbarElements, m_ResMan.GetString("RES_TOOLBARTITLE"), ImageList, 0)
        toolContent.DisplaySize = New System.Drawing.Size(200, 100)

        toolContent.CaptionBar = True
        toolContent.CloseButton = True
        toolContent.Control.BackColor = System.Drawing.SystemColors.Control
        toolContent.Control.ForeColor = System.Drawing.SystemColors.ControlText

        m_manager.AddContentWithState(toolContent, Crownwood.Magic.Docking.State.DockRight)

        ' GetCommandLineArgs returns the whole command line as one entry; OpenDocuments opens it
        ' only if it ends in .xsc.
        Dim filenames As String() = GetCommandLineArgs()
        OpenDocuments(filenames)

    End Sub

    ''' <summary>
    ''' Idle hook added in the constructor; it only refreshes item states.
    ''' </summary>
    Private Sub OnIdle(ByVal sender As Object, ByVal e As System.EventArgs)
        UpdateMenu()
    End Sub

    ''' <summary>
    ''' Pass True to enable and False to disable; the value is inverted first because the bar items
    ''' expose Disabled. Only the tools that act on a selection are covered: cut, copy, delete,
    ''' z-order, align and enlarge.
    ''' </summary>
    Private Sub EnableSelectedElementsTools(ByVal state As Boolean)
        If (state = True) Then
            state = False
        Else
            state = True
        End If
        CutItem.Disabled = state
        CopyItem.Disabled = state
        DeleteItem.Disabled = state
        BringToFrontItem.Disabled = state
        SendToBackItem.Disabled = state
        AlignLeftItem.Disabled = state
        AlignRightItem.Disabled = state
        AlignTopItem.Disabled = state
        AlignBottomItem.Disabled = state
        EnlargeLeftItem.Disabled = state
        EnlargeRightItem.Disabled = state
        EnlargeTopItem.Disabled = state
        EnlargeBottomItem.Disabled = state
    End Sub

    ''' <summary>
    ''' Recomputes every item state from scratch on each idle pass. Before OnActivated has run, or
    ''' before the element panel exists, nothing is touched. With no document open almost everything
    ''' is disabled. Otherwise states depend on whether the child shows its edit tab or play tab,
    ''' and on the kernel's selection count.
    ''' </summary>
    Private Sub UpdateMenu()
        If Me.m_initialise = False Then
            Exit Sub
        End If

        If m_FormToolbarElements Is Nothing = True Then
            Exit Sub
        End If

        ' The check mark mirrors the panel's visibility, so closing the panel with its own close
        ' button is reflected too.
        If m_FormToolbarElements.Visible Then
            ShowToolbarElementsItem.Checked = True
        Else
            ShowToolbarElementsItem.Checked = False
        End If

        ' Open, New project, Preferences, Exit, the help items and the panel item are not in this
        ' list, so they stay usable with no document open.
        If ActiveMdiChild Is Nothing = True Then
            NewPagesItem.Disabled = True
            CloseItem.Disabled = True
            ProjectPropertiesItem.Disabled = True
            SaveItem.Disabled = True
            SaveProjectAsItem.Disabled = True
            PrintItem.Disabled = True
            DistributeItem.Disabled = True
            UndoItem.Disabled = True
            SelectAllItem.Disabled = True
            EnableSelectedElementsTools(False)
            PasteItem.Disabled = True
            LinkItem.Disabled = True
            PagePropertiesItem.Disabled = True
            ElementsPropertiesItem.Disabled = True
            BackItem.Disabled = True
            HomeItem.Disabled = True
            ViewInIEItem.Disabled = True
            ViewInNetscape4Item.Disabled = True
            ViewInNetscape6Item.Disabled = True
            RefreshItem.Disabled = True
            DisableAutoLinkItem.Disabled = True
            DisableEffectsItem.Disabled = True
            ShowGridItem.Disabled = True
            ActiveGridItem.Disabled = True
            InsertButtonItem.Disabled = True
            InsertImageItem.Disabled = True
            InsertTextItem.Disabled = True
            InsertAnimationItem.Disabled = True
            InsertSoundItem.Disabled = True
            InsertCounterItem.Disabled = True
            WindowHorizontalItem.Disabled = True
            WindowVerticalItem.Disabled = True
            WindowCascadeItem.Disabled = True
            WindowArrangeIconesItem.Disabled = True
        Else
            Dim child As FormDocument = ActiveMdiChild

            ' A child whose kernel is not set leaves every item as it was on the previous pass.
            If child.m_kernel Is Nothing = True Then
                Exit Sub
            End If

            ' Any selection count other than 0 enables the selection tools; 3 selected elements
            ' enable them just as 1 does.
            If child.m_kernel.GetNSelect = 0 Then
                EnableSelectedElementsTools(False)
            Else
                EnableSelectedElementsTools(True)
            End If

            ' Only the edit and play tabs count. On any other tab both flags are False and most of
            ' the items below are disabled.
            Dim iseditpage As Boolean
            iseditpage = False
            If child.tabControl1.SelectedTab Is child.tabEdit Then iseditpage = True

            Dim isplaypage As Boolean
            isplaypage = False
            If child.tabControl1.SelectedTab Is child.tabPlay Then isplaypage = True

            NewPagesItem.Disabled = Not (iseditpage)
            CloseItem.Disabled = False
            ProjectPropertiesItem.Disabled = False
            ' Save and Save As need the edit tab, while Print, Paste, Link, properties,
            ' navigation, Refresh and Insert accept either tab.
            SaveItem.Disabled = Not (iseditpage)
            SaveProjectAsItem.Disabled = Not (iseditpage)
            PrintItem.Disabled = Not (isplaypage Or iseditpage)
            DistributeItem.Disabled = False

            ' Undo is offered only when the kernel reports 1 and the edit tab is showing.
            If (child.m_kernel.IsUndoEnable = 1) Then
                UndoItem.Disabled = Not (iseditpage)
            Else
                UndoItem.Disabled = True
            End If

            SelectAllItem.Disabled = Not (iseditpage)

            ' Paste needs clipboard content accepted by GetClipboardPasteInfo and one of the two
            ' tabs.
            PasteItem.Disabled = Not (GetClipboardPasteInfo() And (isplaypage Or iseditpage))
            LinkItem.Disabled = Not (isplaypage Or iseditpage)
            PagePropertiesItem.Disabled = Not (isplaypage Or iseditpage)
            ElementsPropertiesItem.Disabled = Not (isplaypage Or iseditpage)
            BackItem.Disabled = Not (isplaypage Or iseditpage)
            HomeItem.Disabled = Not (isplaypage Or iseditpage)
            ' Browser preview, Close, project properties, distribution and window arrangement
            ' depend only on a document being open.
            ViewInIEItem.Disabled = False
            ViewInNetscape4Item.Disabled = False
            ViewInNetscape6Item.Disabled = False
            RefreshItem.Disabled = Not (isplaypage Or iseditpage)
            DisableAutoLinkItem.Disabled = False
            DisableEffectsItem.Disabled = False
            ShowGridItem.Disabled = Not (iseditpage)
            ' The grid check marks come from preferences, not from the kernel, so they match what
            ' ActiveGridItem_Click and ShowGridItem_Click last stored.
            If m_preference.GridVisible = 1 Then
                ShowGridItem.Checked = True
            Else
                ShowGridItem.Checked = False
            End If

            ActiveGridItem.Disabled = Not (iseditpage)
            If m_preference.GridActive = 1 Then
                ActiveGridItem.Checked = True
            Else
                ActiveGridItem.Checked = False
            End If

            InsertButtonItem.Disabled = Not (isplaypage Or iseditpage)
            InsertImageItem.Disabled = Not (isplaypage Or iseditpage)
            InsertTextItem.Disabled = Not (isplaypage Or iseditpage)
            InsertAnimationItem.Disabled = Not (isplaypage Or iseditpage)
            InsertSoundItem.Disabled = Not (isplaypage Or iseditpage)
            InsertCounterItem.Disabled = Not (isplaypage Or iseditpage)
            WindowHorizontalItem.Disabled = False
            WindowVerticalItem.Disabled = False
            WindowCascadeItem.Disabled = False
            WindowArrangeIconesItem.Disabled = False
        End If
    End Sub

    ''' <summary>
    ''' Command() returns the argument text as one raw string, so a path with spaces stays whole but
    ''' several files arrive as a single entry. The result always has exactly one element, and that
    ''' element is an empty string when no arguments were given.
    ''' </summary>
    Public Function GetCommandLineArgs() As String()
        Dim Cmd As String = Command()
        Dim Filenames(0) As String

        Filenames(0) = Cmd
        Return Filenames
    End Function

    ''' <summary>
    ''' Reads RES_REGKEY from the en-US resources and scans characters 11 to 250. The first one that
    ''' is not "2" returns True at once, and a position past the end of the string reads as empty
    ''' and counts too. Only a string whose 240 scanned characters are all "2" shows RES_NOBATCHINFO
    ''' and returns False, and then the constructor ends the process.
    ''' </summary>
    Private Function IsAppBatch() As Boolean
        Dim i As Object
        Dim m_resheader As Resources.ResourceManager = New Resources.ResourceManager("LMWebCreatorAppRes5.strings", Me.GetType().Assembly)

        Dim map As String
        map = m_resheader.GetString("RES_REGKEY", New CultureInfo("en-US"))

        ' i runs from 10 to 249 and Mid is 1-based, so positions 11 to 250 are read; i = 10 reads
        ' the 11th character.
        For i = 10 To 250 - 1
            If Not (Mid(map, i + 1, 1) = "2") Then
                Return True
            End If
        Next

        MsgBox(m_resheader.GetString("RES_NOBATCHINFO"), , m_ResMan.GetString("RES_WARNING"))

        Return False
    End Function

    ''' <summary>
    ''' For a limited licence the About box is shown modally first. True comes back only when that
    ''' licence is also a demo and expired. In every other case, including a limited licence that is
    ''' not a demo, startup continues.
    ''' </summary>
    Private Function IsLimited() As Boolean
        If m_licence.IsLimited = 1 Then
            AboutItem_Click(Nothing, Nothing)
            If (m_licence.isdemo = 1) And (m_licence.isExpired = 1) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Rebuilds the recent-project submenu from the preference history. It runs after startup,
    ''' after each successful open and after the preferences dialog closes with OK. Without
    ''' preferences it returns at once.
    ''' </summary>
    Private Sub UpdateMenuRecentProjects()
        If m_preference Is Nothing = True Then
            Exit Sub
        End If
        ' Retourne si les préférences ne sont pas initialisees

        Dim i As Object

        Dim NbFile As Object
        Dim TruncName As String
        Dim ProjetName As String

        Dim newitem As FileItem

        Dim placeholderItem As Object

        ' Removing index 0 once per original item empties the popup; the loop bound is fixed when
        ' the loop starts, so the shrinking Count does not cut it short.
        For i = 0 To FileRecentProjectPopup.BarItems.Count - 1
            FileRecentProjectPopup.BarItems.RemoveAt(0)
        Next i

        ' Entries are listed only when HistoryActive is -1 and at least one file is stored.
        If m_preference.HistoryActive = -1 And m_preference.GetNbHistoryFiles > 0 Then

            NbFile = m_preference.GetNbHistoryFiles()

            ' The count is clamped to the history limit; 12 stored files with a limit of 8 give 8
            ' entries, indices 0 to 7.
            If NbFile > m_preference.GetHistoryLimit Then
                NbFile = m_preference.GetHistoryLimit
            End If

            For i = 0 To NbFile - 1

                ProjetName = m_preference.GetHistoryFile(i)
                TruncName = m_preference.GetHistoryFileTruncate(i)
                ' Each entry shows the truncated name but keeps the full path for opening.
                newitem = New FileItem(Me, ProjetName, TruncName)
                FileRecentProjectPopup.BarItems.Add(newitem)

            Next i
        End If

        ' An empty popup gets one RES_EMPTYRECENT item with no click handler, so choosing it does
        ' nothing.
        If FileRecentProjectPopup.BarItems.Count = 0 Then

            placeholderItem = New BradaFen.Windows.Forms.BarItem
            placeholderItem.Label = m_ResMan.GetString("RES_EMPTYRECENT")
            placeholderItem.Name = placeholderItem.Label

            FileRecentProjectPopup.BarItems.Add(placeholderItem)
        End If
    End Sub

    ''' <summary>
    ''' Single entry point for opening a project file, used by the open dialog, the command line,
    ''' drag and drop, recent entries, New project and Save As. A path that is already open only
    ''' brings its window forward. Otherwise a FormDocument is built on the shared libraries and
    ''' preferences, shown and asked to load. On failure it is closed; on success the preferences go
    ''' into its kernel, the path enters the history, and the recent menu and element panel are
    ''' refreshed.
    ''' </summary>
    Public Sub OpenDocument(ByVal ProjetName As String)
        Dim i As Object
        Dim project As FormDocument
        Dim newchild As FormDocument
        Dim kernelObject As Object
        Dim c As Char
        Dim NewName As String

        ' A path wrapped in double quotes, as a command line gives it, loses its first and last
        ' characters. The quoted form of C:\a b.xsc has 12 characters, and Mid(name, 2, 10) gives
        ' back C:\a b.xsc.
        c = Mid(ProjetName, 1, 1)
        If CStr(c) = """" Then
            NewName = Mid(ProjetName, 2, ProjetName.Length - 2)
            ProjetName = NewName
        End If

        ' Each child's project filename is compared with the path by plain string equality; the
        ' first match is selected and nothing new is created.
        For i = 0 To MdiChildren.Length - 1
            project = MdiChildren(i)
            If project.m_project.filename = ProjetName Then
                MdiChildren(i).Select()
                Exit Sub
            End If
        Next

        ' Libraries and preferences are handed to the child before InitLibrairies runs and before
        ' the child is shown.
        newchild = New FormDocument
        newchild.SetLibrairies(m_librairies)
        newchild.SetPreference(m_preference)
        newchild.InitLibrairies()
        newchild.MdiParent = Me
        ' Mono raises no MdiChildActivate for the window left active when the active one closes.
        AddHandler newchild.Closed, AddressOf FormApp_MdiChildActivate
        ' The demo flag is copied from the licence when the child is created.
        newchild.m_isdemo = m_licence.isdemo()

        ' Show and Update put the child on screen before LoadFile runs.
        newchild.Show()
        newchild.Update()

        ' After a failed load the child is closed and the main window repainted; no history entry
        ' is recorded.
        If newchild.LoadFile(ProjetName) = False Then
            newchild.Close()
            Refresh()
            Exit Sub
        Else
            ' The kernel passes through an Object variable and is written back. Whatever
            ' SetKenelPreference leaves in kernelObject becomes the document's kernel.
            kernelObject = newchild.m_kernel
            m_preference.SetKenelPreference(kernelObject)
            newchild.m_kernel = kernelObject

            ' Only successfully loaded paths enter the history, and the recent menu is rebuilt
            ' right away to show them.
            m_preference.SetHistoryFile(ProjetName)

            UpdateMenuRecentProjects()
            ' The element panel reloads its page list and list for the newly loaded document.
            m_FormToolbarElements.LoadPagesList()
            m_FormToolbarElements.RefreshList()

        End If
    End Sub

    ''' <summary>
    ''' Filters a list of paths down to project files and opens each one in turn. The text after the
    ''' last dot is upper-cased and compared with XSC, or with XSC followed by a double quote for a
    ''' quoted command-line path. A quoted "C:\p.xsc" yields XSC" and is accepted. A name without a
    ''' dot has dotPos 0, so the whole name is compared.
    ''' </summary>
    Public Sub OpenDocuments(ByVal filenames() As String)
        Dim i As Object
        Dim ProjectName As String
        Dim ProbableExtension As String
        Dim dotPos As Integer
        Dim Extension As String = "XSC" & """"

        For i = 0 To filenames.Length - 1
            dotPos = InStrRev(filenames(i), ".")
            ' The length Len - dotPos takes everything after the dot; for C:\p.xsc dotPos is 5 and
            ' Mid(name, 6, 3) gives xsc.
            ProbableExtension = Mid(filenames(i), dotPos + 1, Len(filenames(i)) - dotPos)
            If ProbableExtension Is Nothing = False Then
                ProbableExtension = UCase(ProbableExtension)
                If ProbableExtension = "XSC" Or ProbableExtension = Extension Then
                    OpenDocument(filenames(i))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' GetProjectFile shows the open dialog; an empty result leaves everything as it is.
    ''' </summary>
    Private Sub OpenItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ProjetName As String

        ProjetName = OpenFile.GetProjectFile(Me, ProjetName, False)

        If ProjetName = "" Then
            Exit Sub
        End If

        OpenDocument(ProjetName)
    End Sub

    ''' <summary>
    ''' This handler and the ones below down to EnlargeBottomItem_Click act only on the active
    ''' document. They return when none is open, and otherwise call the FormDocument handler for the
    ''' same action with no sender or arguments. They are also reached from the context menu.
    ''' </summary>
    Public Sub ProjectPropertiesItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemProjectProperties_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Shows the preferences dialog on the shared m_preference object, with the helper kernel. Only
    ''' OK saves to the registry, rebuilds the recent list and pushes the settings into every open
    ''' document's kernel, refreshing each one. Afterwards the dialog's two references are cleared
    ''' whatever the result.
    ''' </summary>
    Public Sub PreferencesItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim PreferenceForm As FormPreference
        PreferenceForm = New FormPreference
        Dim kernelObject As Object
        Dim child As FormDocument
        Dim i

        PreferenceForm.m_prefs = m_preference
        PreferenceForm.m_kernel = m_bidonkernel

        If (PreferenceForm.ShowDialog(Me) = DialogResult.OK) Then
            m_preference.Save()
            UpdateMenuRecentProjects()
            For i = 0 To Me.MdiChildren.Length - 1
                child = MdiChildren(i)
                ' The same write-back through an Object variable as in OpenDocument, applied to
                ' each open child in turn.
                kernelObject = child.m_kernel
                m_preference.SetKenelPreference(kernelObject)
                child.m_kernel = kernelObject
                child.m_kernel.Refresh()
            Next
        End If

        PreferenceForm.m_prefs = Nothing
        PreferenceForm.m_kernel = Nothing
    End Sub

    ''' <summary>
    ''' UpdateMenu limits Undo to the edit tab and to kernels that report IsUndoEnable = 1.
    ''' </summary>
    Private Sub UndoItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemUndo_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Cut, Copy and Delete are enabled by UpdateMenu only while the kernel reports a selection.
    ''' </summary>
    Private Sub CutItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemCut_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Forwards the Ctrl+C item to the document.
    ''' </summary>
    Private Sub CopyItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemCopy_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' UpdateMenu enables Paste only when GetClipboardPasteInfo accepts the clipboard.
    ''' </summary>
    Private Sub PasteItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemPaste_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Bound to the Del key, with display text from RES_MENU_EDIT_DELETESC.
    ''' </summary>
    Private Sub DeleteItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemDelete_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Select all is enabled on the edit tab only.
    ''' </summary>
    Private Sub SelectAllItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemSelectAll_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Link, page properties and element properties accept either the edit or the play tab.
    ''' </summary>
    Private Sub LinkItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemLink_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Public, so it can be called from outside this form as well as from the Edit menu.
    ''' </summary>
    Public Sub PagePropertiesItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemPageProperties_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Public as well; it opens the properties of the document's elements through
    ''' MenuItemProperties_Click.
    ''' </summary>
    Public Sub ElementsPropertiesItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemProperties_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Back, Home and Refresh are navigation actions forwarded to the document.
    ''' </summary>
    Private Sub BackItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemBack_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Home is shown on the default others bar and on the floating toolbar as well as in the View
    ''' menu.
    ''' </summary>
    Private Sub HomeItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemHome_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Bound to F5 in CoolBarsCreateItems.
    ''' </summary>
    Private Sub RefreshItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemRefresh_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Z-order actions need a selection, like the other selection tools.
    ''' </summary>
    Private Sub BringToFrontItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemBringtoFront_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Sends the selection behind the other elements through the document's handler.
    ''' </summary>
    Private Sub SendToBackItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemSendtoBack_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Alignment handlers sit in the Align submenu of the Format menu.
    ''' </summary>
    Private Sub AlignLeftItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemAlignLeft_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Forwards right alignment to the document.
    ''' </summary>
    Private Sub AlignRightItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemAlignRight_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Forwards top alignment to the document.
    ''' </summary>
    Private Sub AlignTopItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemAlignTop_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Forwards bottom alignment to the document.
    ''' </summary>
    Private Sub AlignBottomItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemAlignBottom_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Enlarge handlers sit in the Enlarge submenu and share their labels with the Align items.
    ''' </summary>
    Private Sub EnlargeLeftItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If
        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemEnlargeLeft_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Forwards enlarge-right to the document.
    ''' </summary>
    Private Sub EnlargeRightItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If
        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemEnlargeRight_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Forwards enlarge-top to the document.
    ''' </summary>
    Private Sub EnlargeTopItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If
        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemEnlargeTop_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Forwards enlarge-bottom to the document.
    ''' </summary>
    Private Sub EnlargeBottomItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If
        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemEnlargeBottom_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' A temporary child placed off screen at Left = -1000 runs CreateNewProject and is then
    ''' closed. The new project is opened through OpenDocument so it gets the same setup, history
    ''' entry and panel refresh as any opened file. A ProjectCreated value of 0 stops once the
    ''' temporary window is closed.
    ''' </summary>
    Private Sub NewProjectItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim newchild As FormDocument
        Dim ProjectCreated As Object
        Dim newFilename As String

        newchild = New FormDocument
        newchild.SetLibrairies(m_librairies)
        newchild.SetPreference(m_preference)
        newchild.InitLibrairies()

        newchild.MdiParent = Me
        AddHandler newchild.Closed, AddressOf FormApp_MdiChildActivate
        newchild.m_isdemo = m_licence.isdemo()
        newchild.Left = -1000
        newchild.Show()

        ' L'enregistrement et l'ouverture définitive sera gérer plus bas
        ProjectCreated = newchild.CreateNewProject()
        ' The filename is read before Close, while the temporary child still exists.
        newFilename = newchild.m_project.filename

        newchild.Close()
        newchild = Nothing

        If (ProjectCreated = 0) Then
            Exit Sub
        End If

        OpenDocument(newFilename)
    End Sub

    ''' <summary>
    ''' A new page is created and linked only when exactly one element is selected. With 0 selected
    ''' RES_ERR_SELECT_ONE_OBJECT is shown, and with 2 or more RES_ERR_SELECT_ONLY_ONE_OBJECT.
    ''' </summary>
    Private Sub NewPagesItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If
        Dim child As FormDocument
        child = ActiveMdiChild
        Dim result

        result = child.m_kernel.GetNSelect
        If result = 0 Then
            MsgBox(m_ResMan.GetString("RES_ERR_SELECT_ONE_OBJECT"), , m_ResMan.GetString("RES_WARNING"))
            Exit Sub
        End If
        If result > 1 Then
            MsgBox(m_ResMan.GetString("RES_ERR_SELECT_ONLY_ONE_OBJECT"), , m_ResMan.GetString("RES_WARNING"))
            Exit Sub
        End If

        child.m_kernel.CreateNewPageAndSetLink(Me.Handle, -1)

    End Sub

    ''' <summary>
    ''' IsSave is asked first; 0 keeps the window open and any other value closes it.
    ''' </summary>
    Private Sub CloseItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If
        Dim child As FormDocument
        child = ActiveMdiChild
        Dim result

        result = child.m_kernel.IsSave
        If (result = 0) Then
            Exit Sub
        End If
        child.Close()
    End Sub

    ''' <summary>
    ''' Saving is left entirely to the kernel; no history or menu update follows here.
    ''' </summary>
    Private Sub SaveItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If
        Dim child As FormDocument
        child = ActiveMdiChild
        child.m_kernel.SaveClick()
    End Sub

    ''' <summary>
    ''' Unlike Close, this requires IsSave to return exactly 1. On success SaveProjectAs fills
    ''' Message with the new project path. The current window is then closed and the new path opened
    ''' through OpenDocument, so the history records it. A False result leaves the current document
    ''' open.
    ''' </summary>
    Private Sub SaveProjectAsItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild

        If child.m_kernel.IsSave() <> 1 Then
            Exit Sub
        End If

        Dim Message As String
        If m_apputil.SaveProjectAs(child.m_kernel, child.m_project.filename, Message, m_ResMan.GetString("RES_LOGNAME")) = False Then
            Exit Sub
        End If

        child.Close()

        OpenDocument(Message)
    End Sub

    ''' <summary>
    ''' Refused for demo licences with RES_OPTION_NOT_AVAILABLE. Otherwise distribution runs only
    ''' when IsSave does not return 0, using the identifier obtained from m_diffusion.GetItem when
    ''' the items were built.
    ''' </summary>
    Private Sub DistributeItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        If m_diffusion Is Nothing = True Then
            Exit Sub
        End If

        If m_licence.isdemo = 1 Then
            MsgBox(m_ResMan.GetString("RES_OPTION_NOT_AVAILABLE"), , m_ResMan.GetString("RES_WARNING"))
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild

        Dim result
        result = child.m_kernel.IsSave
        If (result = 0) Then
            Exit Sub
        End If

        m_diffusion.Execute(child.m_kernel, child.m_project.filename, m_ResMan.GetString("RES_LOGNAME"), m_id_distribute)

    End Sub

    ''' <summary>
    ''' The three browser previews share one pattern. IsSave must not return 0, then ViewInBrowser
    ''' runs with a browser setting held in preferences; the handlers differ only in which
    ''' preference they pass.
    ''' </summary>
    Private Sub ViewInIEItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild

        Dim result
        result = child.m_kernel.IsSave
        If (result = 0) Then
            Exit Sub
        End If

        m_apputil.ViewInBrowser(child.m_kernel, m_preference.InternetExplorer)

    End Sub

    ''' <summary>
    ''' Same gate as ViewInIEItem_Click, with the Netscape preference.
    ''' </summary>
    Private Sub ViewInNetscape4Item_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild

        Dim result
        result = child.m_kernel.IsSave
        If (result = 0) Then
            Exit Sub
        End If

        m_apputil.ViewInBrowser(child.m_kernel, m_preference.Netscape)
    End Sub

    ''' <summary>
    ''' Same gate, with the Netscape6andMore preference.
    ''' </summary>
    Private Sub ViewInNetscape6Item_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If

        Dim child As FormDocument
        child = ActiveMdiChild

        Dim result
        result = child.m_kernel.IsSave
        If (result = 0) Then
            Exit Sub
        End If

        m_apputil.ViewInBrowser(child.m_kernel, m_preference.Netscape6andMore)

    End Sub

    ''' <summary>
    ''' Printing is left to the kernel; UpdateMenu allows it on the edit or play tab.
    ''' </summary>
    Private Sub PrintItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If
        Dim child As FormDocument
        child = ActiveMdiChild

        child.m_kernel.PrintClick()

    End Sub

    ''' <summary>
    ''' Opens library editing on the helper kernel. When Edit returns 0 nothing else happens;
    ''' otherwise every open document reloads its libraries.
    ''' </summary>
    Private Sub LibraryManagerItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim result
        Dim i

        Dim child As FormDocument

        result = m_librairies.Edit(m_bidonkernel)
        If (result = 0) Then
            Exit Sub
        End If

        For i = 0 To MdiChildren.Length - 1
            child = MdiChildren(i)
            child.UpdateLibrairies()
        Next

    End Sub

    ''' <summary>
    ''' Every open document is asked IsSave in MDI order, and the first 0 aborts the exit. Only when
    ''' none returns 0 does Close run, which then raises FormApp_Closing.
    ''' </summary>
    Private Sub ExitItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i
        Dim result
        Dim child As FormDocument

        For i = 0 To MdiChildren.Length - 1
            child = MdiChildren(i)
            result = child.m_kernel.IsSave
            If (result = 0) Then
                Exit Sub
            End If
        Next
        Me.Close()
    End Sub

    ''' <summary>
    ''' Insert handlers forward to the document's add-element actions; UpdateMenu allows them on the
    ''' edit or play tab.
    ''' </summary>
    Private Sub InsertButtonItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If
        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemAddButton_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Forwards image insertion to the document.
    ''' </summary>
    Private Sub InsertImageItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If
        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemAddImage_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Forwards text insertion to the document.
    ''' </summary>
    Private Sub InsertTextItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If
        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemAddText_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Forwards animation insertion to the document.
    ''' </summary>
    Private Sub InsertAnimationItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If
        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemAddAnimation_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Forwards sound insertion to the document.
    ''' </summary>
    Private Sub InsertSoundItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If
        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemAddSound_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The counter item sits after a separator in the Insert menu and is left off the floating
    ''' toolbar's default set.
    ''' </summary>
    Private Sub InsertCounterItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ActiveMdiChild Is Nothing = True Then
            Exit Sub
        End If
        Dim child As FormDocument
        child = ActiveMdiChild
        child.MenuItemAddCounter_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Help goes through the helper kernel, so it works with no project open.
    ''' </summary>
    Private Sub HelpItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        m_bidonkernel.Help(0)
    End Sub

    ''' <summary>
    ''' The FAQ address comes from resources, so it follows the UI language.
    ''' </summary>
    Private Sub FAQItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim url As Object
        url = m_ResMan.GetString("RES_URLFAQ")
        StartAddress(url)
    End Sub

    ''' <summary>
    ''' Process.Start is shared, so calling it through the new instance starts a separate process
    ''' and p itself stays unused. A Win32Exception from the first attempt switches to xdg-open with
    ''' the address as its argument; an error from that second call is not caught here.
    ''' </summary>
    Private Sub StartAddress(ByVal url As Object)
        Dim p As Process
        p = New Process()
        Try
            p.Start(url)
        Catch ex As Win32Exception
            ' Where the system takes no address, the desktop's opener does.
            p.Start("xdg-open", url)
        End Try
    End Sub

    ''' <summary>
    ''' The updates address also comes from resources and opens through StartAddress.
    ''' </summary>
    Private Sub CheckForUpdatesItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim url As Object

        url = m_ResMan.GetString("RES_URLUPDATES")
        StartAddress(url)
    End Sub

    ''' <summary>
    ''' Modal about box fed the helper kernel, the licence and the product version. IsLimited also
    ''' shows it during startup, before the menus exist.
    ''' </summary>
    Private Sub AboutItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim aboutDlg As New FormAbout()
        aboutDlg.m_kernel = Me.m_bidonkernel
        aboutDlg.m_licence = Me.m_licence
        aboutDlg.m_Version = System.Windows.Forms.Application.ProductVersion
        aboutDlg.m_ServicePack = "4"
        aboutDlg.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Hides or shows every docked content, not only the element panel; the check mark is set again
    ''' by UpdateMenu on the next idle pass.
    ''' </summary>
    Private Sub ShowToolbarElementsItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If m_FormToolbarElements.Visible Then
            m_manager.HideAllContents()
        Else
            m_manager.ShowAllContents()
        End If
    End Sub

    Private Sub FormApp_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' A document that cancelled its close keeps the program running.
        If e.Cancel Then Return
        ' The toolbar layout is saved while the bars and check items still exist, before any
        ' wrapper is disposed.
        SaveCoolbarsState()
        m_apputil.StopHookingBackground()
        Dim heightValue As Long
        Dim widthValue As Long
        Dim leftValue As Long
        Dim topValue As Long
        Dim max As Long

        ' The stored bounds are read back and only the max flag is replaced, so the last
        ' normal-state bounds recorded by FormApp_SizeChanged and FormApp_Move survive a close
        ' while maximized.
        m_preference.GetApplicationBound(max, leftValue, topValue, widthValue, heightValue)
        max = 0
        ' A maximized window stores 1; normal and minimized windows both store 0, so a window
        ' closed minimized reopens in the normal state.
        If Me.WindowState = FormWindowState.Maximized Then
            max = 1
        Else
            'cas ou la fenetre etait minimisé avant de fermer
        End If
        m_preference.SetApplicationBound(max, leftValue, topValue, widthValue, heightValue)
        m_preference.Save()

        ' Every wrapper is disposed and cleared here, so nothing may use them once this handler
        ' has run.
        m_diffusion.Dispose()
        m_bidonkernel = Nothing
        m_bidondocument.Dispose()
        m_bidondocument = Nothing
        m_librairies.Dispose()
        m_librairies = Nothing
        m_preference.Dispose()
        m_preference = Nothing
        m_licence.Dispose()
        m_licence = Nothing
        m_apputil.Dispose()
        m_apputil = Nothing
    End Sub

    ''' <summary>
    ''' Bounds are recorded only after OnActivated and only in the normal state, always with max 0,
    ''' so a maximized size never replaces the restore bounds. Resizing a normal window to 800 by
    ''' 600 at (50, 40) stores 0, 50, 40, 800, 600.
    ''' </summary>
    Private Sub FormApp_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        If Me.m_initialise = False Then
            Exit Sub
        End If
        If Me.WindowState = FormWindowState.Normal Then
            m_preference.SetApplicationBound(0, Me.Left, Me.Top, Me.Width, Me.Height)
        End If
    End Sub

    ''' <summary>
    ''' Same rule as FormApp_SizeChanged, applied to moves.
    ''' </summary>
    Private Sub FormApp_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Move
        If Me.m_initialise = False Then
            Exit Sub
        End If
        If Me.WindowState = FormWindowState.Normal Then
            m_preference.SetApplicationBound(0, Me.Left, Me.Top, Me.Width, Me.Height)
        End If
    End Sub

    ''' <summary>
    ''' Save and project properties in the context menu need an open document; its other entries are
    ''' always enabled.
    ''' </summary>
    Private Sub ContextMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContextMenuApp.Popup
        If Me.ActiveMdiChild Is Nothing = True Then
            MenuItemSave.Enabled = False
            MenuItemProjectProperties.Enabled = False
        Else
            MenuItemSave.Enabled = True
            MenuItemProjectProperties.Enabled = True
        End If
    End Sub

    ' Under Mono the form's context menu takes every key typed in the window, shown or not, and
    ' an Alt+key then arrows open a submenu of a menu never shown. The keys pass it by; a shown
    ' menu still takes them as the form's active menu.
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        Me.ContextMenu = Nothing
        Try
            Return MyBase.ProcessCmdKey(msg, keyData)
        Finally
            ' Put back in Finally, so the context menu returns even when the base call throws.
            Me.ContextMenu = ContextMenuApp
        End Try
    End Function

    ''' <summary>
    ''' The context menu entries reuse the bar handlers and pass no sender or arguments.
    ''' </summary>
    Private Sub MenuItemNewProjects_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemNewProjects.Click
        NewProjectItem_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Same selection rule as the bar item: exactly one element must be selected.
    ''' </summary>
    Private Sub MenuItemNewPages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemNewPages.Click
        NewPagesItem_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Opens the same dialog as the Open item.
    ''' </summary>
    Private Sub MenuItemOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemOpen.Click
        OpenItem_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Saves through the kernel, like the Save item.
    ''' </summary>
    Private Sub MenuItemSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSave.Click
        SaveItem_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Forwards to the public project-properties handler.
    ''' </summary>
    Private Sub MenuItemProjectProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemProjectProperties.Click
        ProjectPropertiesItem_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Opens the same preferences dialog as the File menu.
    ''' </summary>
    Private Sub MenuItemPreferences_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemPreferences.Click
        PreferencesItem_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Forwards to the library editing handler.
    ''' </summary>
    Private Sub MenuItemLibraryManager_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LibraryManagerItem_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Offers a copy drop as soon as one file in the list ends in .xsc, in any letter case.
    ''' Otherwise e.Effect keeps its initial value and no drop is offered.
    ''' </summary>
    Private Sub FormApp_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragOver
        Dim filenames() As String = e.Data.GetData(DataFormats.FileDrop)
        ' Text or other data that holds no file names offers no drop.
        If filenames Is Nothing Then Exit Sub
        Dim i
        Dim dotPos As Integer
        Dim ext As String
        For i = 0 To filenames.Length - 1
            dotPos = InStrRev(filenames(i), ".")
            ' The extension is taken the same way as in OpenDocuments, but the quoted form is not
            ' accepted here.
            ext = Mid(filenames(i), dotPos + 1, Len(filenames(i)) - dotPos)
            If ext Is Nothing = False Then
                ext = UCase(ext)
                If ext = "XSC" Then
                    e.Effect = DragDropEffects.Copy
                    Exit Sub
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' OpenDocuments repeats the extension check, so non-project files in a mixed drop are skipped.
    ''' </summary>
    Private Sub FormApp_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragDrop
        Dim filenames() As String = e.Data.GetData(DataFormats.FileDrop)
        OpenDocuments(filenames)
    End Sub

    ''' <summary>
    ''' Applies to every open document: checked passes 0 to SetAutoLink and unchecked passes 1.
    ''' Nothing is written to preferences here.
    ''' </summary>
    Private Sub DisableAutoLinkItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i

        Dim child As FormDocument
        Dim state As Integer

        If DisableAutoLinkItem.Checked = True Then
            state = 0
        Else
            state = 1
        End If

        For i = 0 To MdiChildren.Length - 1
            child = MdiChildren(i)
            child.m_kernel.SetAutoLink(state)
        Next
    End Sub

    ''' <summary>
    ''' Same mapping as DisableAutoLinkItem_Click, through SetDrawEffect: checked passes 0 and
    ''' unchecked passes 1.
    ''' </summary>
    Private Sub DisableEffectsItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i

        Dim child As FormDocument
        Dim state As Integer

        If DisableEffectsItem.Checked = True Then
            state = 0
        Else
            state = 1
        End If

        For i = 0 To MdiChildren.Length - 1
            child = MdiChildren(i)
            child.m_kernel.SetDrawEffect(state)
        Next

    End Sub

    ''' <summary>
    ''' Unlike the two options above, the grid state is stored in m_preference, with checked giving
    ''' 1. It reaches every kernel through SetKenelPreference, so documents opened later get it too
    ''' and UpdateMenu shows it.
    ''' </summary>
    Private Sub ActiveGridItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i

        Dim child As FormDocument
        Dim state As Integer

        If ActiveGridItem.Checked = True Then
            state = 1
        Else
            state = 0
        End If

        Dim kernelObject As Object
        m_preference.GridActive = state

        For i = 0 To MdiChildren.Length - 1
            child = MdiChildren(i)
            kernelObject = child.m_kernel
            m_preference.SetKenelPreference(kernelObject)
            child.m_kernel = kernelObject
        Next
    End Sub

    ''' <summary>
    ''' Same path as ActiveGridItem_Click, with the visibility flag; each child's play panel is
    ''' repainted so the grid appears or disappears at once.
    ''' </summary>
    Private Sub ShowGridItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i

        Dim child As FormDocument
        Dim state As Integer

        If ShowGridItem.Checked = True Then
            state = 1
        Else
            state = 0
        End If

        Dim kernelObject As Object
        m_preference.GridVisible = state

        For i = 0 To MdiChildren.Length - 1
            child = MdiChildren(i)
            kernelObject = child.m_kernel
            m_preference.SetKenelPreference(kernelObject)
            child.m_kernel = kernelObject
            child.panelPlay.Refresh()
        Next
    End Sub

    ''' <summary>
    ''' Every open document's kernel is told when the main window moves.
    ''' </summary>
    Private Sub FormApp_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LocationChanged
        Dim i
        Dim child As FormDocument

        For i = 0 To MdiChildren.Length - 1
            child = MdiChildren(i)
            child.m_kernel.LocationChange()
        Next
    End Sub

    ''' <summary>
    ''' The four arrangement items map straight onto LayoutMdi.
    ''' </summary>
    Private Sub WindowHorizontalItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LayoutMdi(MdiLayout.TileHorizontal)
    End Sub

    Private Sub WindowVerticalItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LayoutMdi(MdiLayout.TileVertical)
    End Sub

    Private Sub WindowCascadeItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LayoutMdi(MdiLayout.Cascade)
    End Sub

    Private Sub WindowArrangeIconesItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LayoutMdi(MdiLayout.ArrangeIcons)
    End Sub

    ''' <summary>
    ''' Also attached to each child's Closed event. When the element panel is visible, its page
    ''' list, list and selection are reloaded for the child that is now active; a hidden panel is
    ''' left as it is.
    ''' </summary>
    Private Sub FormApp_MdiChildActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MdiChildActivate
        ' refresh child object
        If m_FormToolbarElements.Visible = True Then
            m_FormToolbarElements.LoadPagesList()
            m_FormToolbarElements.RefreshList()
            m_FormToolbarElements.RefreshSelection()
        End If
    End Sub

    'toolbars;

    Private Sub SaveToolbarsState(ByVal fileNumber As Integer, ByRef targetBar As Bar)
        ' Writes one bar as a sequence of records: the item count, each item's Name, then 17
        ' layout values in a fixed order. RestoreToolbarsState reads the same sequence, so the two
        ' lists must change together. A bar with 3 items writes 1 + 3 + 17 = 21 records.
        Dim i As Integer
        Dim maxItemsNumber As Integer = targetBar.BarItems.Count

        FilePutObject(fileNumber, maxItemsNumber)

        Dim item As Object
        For i = 0 To maxItemsNumber - 1
            item = targetBar.BarItems.Item(i)
            ' Only names are stored; on restore, items are rebuilt from them with
            ' BarItemCodeBind.Bind.
            FilePutObject(fileNumber, item.Name)
        Next

        FilePutObject(fileNumber, targetBar.Fixed)
        FilePutObject(fileNumber, targetBar.Floatable)
        FilePutObject(fileNumber, targetBar.Floating)
        FilePutObject(fileNumber, targetBar.Dockable)
        FilePutObject(fileNumber, targetBar.DockStyle)
        FilePutObject(fileNumber, targetBar.DockPoint.X)
        FilePutObject(fileNumber, targetBar.DockPoint.Y)
        FilePutObject(fileNumber, targetBar.LayoutDomination)
        FilePutObject(fileNumber, targetBar.FloatingBounds.X)
        FilePutObject(fileNumber, targetBar.FloatingBounds.Y)
        FilePutObject(fileNumber, targetBar.FloatingBounds.Width)
        FilePutObject(fileNumber, targetBar.FloatingBounds.Height)
        FilePutObject(fileNumber, targetBar.Mondatory)
        FilePutObject(fileNumber, targetBar.Moveable)
        FilePutObject(fileNumber, targetBar.DockOrder)
        FilePutObject(fileNumber, targetBar.Combined)
        FilePutObject(fileNumber, targetBar.Visible)
    End Sub

    ''' <summary>
    ''' Writes the four bars in the order edit, insert, others, floating toolbar, then five check
    ''' states, to a temporary binary file with the VB file functions. The file's bytes are then
    ''' copied into the Menu value under HKCU at the base key plus the environment, and the file is
    ''' deleted. The order must match CoolbarsRestoreMenuAndBars.
    ''' </summary>
    Private Sub SaveCoolbarsState()
        Dim f As Object
        Dim tmpfileName As String

        Dim datastate() As Byte

        f = FreeFile()

        tmpfileName = System.IO.Path.GetTempFileName()
        ' An error while writing is swallowed; whatever reached the file is still stored.
        Try
            FileOpen(f, tmpfileName, OpenMode.Binary)
            SaveToolbarsState(f, ToolBarEdit)
            SaveToolbarsState(f, ToolBarInsert)
            SaveToolbarsState(f, ToolBarOthers)
            SaveToolbarsState(f, Toolbar)

            FilePutObject(f, ShowToolbarElementsItem.Checked)
            FilePutObject(f, DisableAutoLinkItem.Checked)
            FilePutObject(f, DisableEffectsItem.Checked)
            FilePutObject(f, ActiveGridItem.Checked)
            FilePutObject(f, ShowGridItem.Checked)

        Catch ex As Exception

        End Try
        FileClose(f)

        Dim fs As FileStream = New FileStream(tmpfileName, FileMode.Open, FileAccess.Read, FileShare.None)

        ReDim datastate(fs.Length)
        fs.Read(datastate, 0, fs.Length)

        Dim TheCompleteKey As String = m_ResMan.GetString("RES_APPREGBASEKEY") & m_ResMan.GetString("RES_ENVIRONMENT")
        ' CreateSubKey opens the key, or creates it when it is absent.
        Dim NewKey As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey(TheCompleteKey)

        NewKey.SetValue("Menu", datastate)
        NewKey.Close()
        fs.Close()

        File.Delete(tmpfileName)

    End Sub

    ''' <summary>
    ''' Reads one sequence written by SaveToolbarsState. Each stored name becomes a new
    ''' BarItemCodeBind bound to that name and appended to the bar, after which the layout values
    ''' are assigned straight into the bar's properties.
    ''' </summary>
    Private Sub RestoreToolbarsState(ByVal fileNumber As Integer, ByRef targetBar As Bar)
        Dim i As Integer
        Dim maxItemsNumber As Integer
        Dim itm As BarItemCodeBind
        Dim itemName As String

        FileGetObject(fileNumber, maxItemsNumber)

        For i = 0 To maxItemsNumber - 1
            FileGetObject(fileNumber, itemName)

            itm = New BarItemCodeBind
            itm.Bind(itemName)

            targetBar.BarItems.Add(itm)
        Next

        FileGetObject(fileNumber, targetBar.Fixed)
        FileGetObject(fileNumber, targetBar.Floatable)
        FileGetObject(fileNumber, targetBar.Floating)
        FileGetObject(fileNumber, targetBar.Dockable)
        FileGetObject(fileNumber, targetBar.DockStyle)
        ' The dock point and floating bounds are read into Object variables and converted when the
        ' Point and Rectangle are built.
        Dim leftx As Object
        Dim lefty As Object
        Dim sizex As Object
        Dim sizey As Object
        FileGetObject(fileNumber, leftx)
        FileGetObject(fileNumber, lefty)
        targetBar.DockPoint = New Point(leftx, lefty)
        FileGetObject(fileNumber, targetBar.LayoutDomination)

        FileGetObject(fileNumber, leftx)
        FileGetObject(fileNumber, lefty)
        FileGetObject(fileNumber, sizex)
        FileGetObject(fileNumber, sizey)

        targetBar.FloatingBounds = New Rectangle(leftx, lefty, sizex, sizey)

        FileGetObject(fileNumber, targetBar.Mondatory)
        FileGetObject(fileNumber, targetBar.Moveable)
        FileGetObject(fileNumber, targetBar.DockOrder)
        FileGetObject(fileNumber, targetBar.Combined)
        FileGetObject(fileNumber, targetBar.Visible)
    End Sub

    ''' <summary>
    ''' Builds the main menu and the four empty toolbars, then fills the toolbars from the registry
    ''' Menu value. Without a stored value the default items are loaded. Otherwise the bytes are
    ''' written to a temporary file so FileGetObject can read them back in the save order, and any
    ''' error during reading falls back to the defaults.
    ''' </summary>
    Private Sub CoolbarsRestoreMenuAndBars()
        Dim datastate() As Byte
        Dim f As Object
        Dim tmpfileName As String

        CoolBars_CreateMenu()
        CoolBars_CreateBars()

        Dim TheCompleteKey As String = m_ResMan.GetString("RES_APPREGBASEKEY") & m_ResMan.GetString("RES_ENVIRONMENT")
        Dim NewKey As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey(TheCompleteKey)

        ' GetValue returns Nothing when the Menu value is absent, which is the case before the
        ' first close.
        datastate = NewKey.GetValue("Menu")
        NewKey.Close()

        If (datastate Is Nothing) Then
            CoolBars_LoadDefaultBarsItems()
            Exit Sub
        End If

        tmpfileName = System.IO.Path.GetTempFileName()
        Dim fs As FileStream = New FileStream(tmpfileName, FileMode.Open, FileAccess.Write, FileShare.None)
        fs.Write(datastate, 0, datastate.Length)
        fs.Close()

        ' FreeFile supplies an unused file number for the VB file functions.
        f = FreeFile()

        Try
            FileOpen(f, tmpfileName, OpenMode.Binary)

            RestoreToolbarsState(f, ToolBarEdit)
            RestoreToolbarsState(f, ToolBarInsert)
            RestoreToolbarsState(f, ToolBarOthers)
            RestoreToolbarsState(f, Toolbar)

            FileGetObject(f, ShowToolbarElementsItem.Checked)
            FileGetObject(f, DisableAutoLinkItem.Checked)
            FileGetObject(f, DisableEffectsItem.Checked)
            FileGetObject(f, ActiveGridItem.Checked)
            FileGetObject(f, ShowGridItem.Checked)
        Catch
            CoolBars_LoadDefaultBarsItems()
        End Try
        FileClose(f)

        File.Delete(tmpfileName)
    End Sub

#Region "Main menu"
    ''' <summary>
    ''' Builds the main menu as a tree of Bar objects from the item fields created in
    ''' CoolBarsCreateItems, so that method has to run first. One separator object bound to
    ''' __DefaultSeparator is added at every divider. Each submenu has UIVisible False, and only the
    ''' main menu itself is made visible.
    ''' </summary>
    Private Sub CoolBars_CreateMenu()

        Dim item As Object

        item = New BradaFen.Windows.Forms.BarItemCodeBind(components)
        item.Bind("__DefaultSeparator")

        ' Raccourci sous forme de liste
        Dim newBar As Bar
        newBar = New Bar
        newBar.Name = "New"
        ' The New submenu's label is copied to the context menu's MenuItemNew.
        Dim temponame As String = m_ResMan.GetString("RES_MENU_FILE_NEW")
        newBar.Label = temponame
        newBar.UIVisible = False
        newBar.BarItems.Add(NewProjectItem)
        newBar.BarItems.Add(NewPagesItem)
        ' Raccourci seul
        MenuItemNew.Text = temponame

        ' Created empty; UpdateMenuRecentProjects fills it.
        FileRecentProjectPopup = New Bar
        FileRecentProjectPopup.Name = "RecentProject"
        temponame = m_ResMan.GetString("RES_MENU_FILE_RECENTPROJECT")
        FileRecentProjectPopup.Label = temponame
        FileRecentProjectPopup.UIVisible = False

        Dim FileMenu As Bar
        FileMenu = New Bar
        FileMenu.Name = "File"
        temponame = m_ResMan.GetString("RES_MENU_FILE")
        FileMenu.Label = temponame
        FileMenu.UIVisible = False
        FileMenu.BarItems.Add(newBar)
        FileMenu.BarItems.Add(OpenItem)
        FileMenu.BarItems.Add(CloseItem)
        FileMenu.BarItems.Add(item)
        FileMenu.BarItems.Add(SaveItem)
        FileMenu.BarItems.Add(SaveProjectAsItem)
        FileMenu.BarItems.Add(item)
        FileMenu.BarItems.Add(ProjectPropertiesItem)
        FileMenu.BarItems.Add(DistributeItem)
        FileMenu.BarItems.Add(item)
        FileMenu.BarItems.Add(PrintItem)
        FileMenu.BarItems.Add(item)
        FileMenu.BarItems.Add(PreferencesItem)
        FileMenu.BarItems.Add(item)
        FileMenu.BarItems.Add(FileRecentProjectPopup)
        FileMenu.BarItems.Add(item)
        FileMenu.BarItems.Add(ExitItem)

        Dim EditMenu As Bar
        EditMenu = New Bar
        EditMenu.Name = "Edit"
        temponame = m_ResMan.GetString("RES_MENU_EDIT")
        EditMenu.Label = temponame
        EditMenu.UIVisible = False
        EditMenu.BarItems.Add(UndoItem)
        EditMenu.BarItems.Add(item)
        EditMenu.BarItems.Add(CutItem)
        EditMenu.BarItems.Add(CopyItem)
        EditMenu.BarItems.Add(PasteItem)
        EditMenu.BarItems.Add(DeleteItem)
        EditMenu.BarItems.Add(item)
        EditMenu.BarItems.Add(SelectAllItem)
        EditMenu.BarItems.Add(item)
        EditMenu.BarItems.Add(LinkItem)
        EditMenu.BarItems.Add(PagePropertiesItem)
        EditMenu.BarItems.Add(ElementsPropertiesItem)

        Dim ViewMenu As Bar
        ViewMenu = New Bar
        ViewMenu.Name = "View"
        temponame = m_ResMan.GetString("RES_MENU_VIEW")
        ViewMenu.Label = temponame
        ViewMenu.UIVisible = False
        ViewMenu.BarItems.Add(BackItem)
        ViewMenu.BarItems.Add(HomeItem)
        ViewMenu.BarItems.Add(item)
        ViewMenu.BarItems.Add(ViewInIEItem)
        ViewMenu.BarItems.Add(ViewInNetscape6Item)
        ViewMenu.BarItems.Add(ViewInNetscape4Item)
        ViewMenu.BarItems.Add(item)
        ViewMenu.BarItems.Add(ShowToolbarElementsItem)
        ViewMenu.BarItems.Add(DisableAutoLinkItem)
        ViewMenu.BarItems.Add(DisableEffectsItem)
        ViewMenu.BarItems.Add(item)
        ViewMenu.BarItems.Add(ShowGridItem)
        ViewMenu.BarItems.Add(ActiveGridItem)
        ViewMenu.BarItems.Add(item)
        ViewMenu.BarItems.Add(RefreshItem)

        Dim InsertMenu As Bar
        InsertMenu = New Bar
        InsertMenu.Name = "Insert"
        temponame = m_ResMan.GetString("RES_MENU_INSERT")
        InsertMenu.Label = temponame
        InsertMenu.UIVisible = False
        InsertMenu.BarItems.Add(InsertButtonItem)
        InsertMenu.BarItems.Add(InsertImageItem)
        InsertMenu.BarItems.Add(InsertTextItem)
        InsertMenu.BarItems.Add(InsertAnimationItem)
        InsertMenu.BarItems.Add(InsertSoundItem)
        InsertMenu.BarItems.Add(item)
        InsertMenu.BarItems.Add(InsertCounterItem)

        Dim AlignMenu As Bar
        AlignMenu = New Bar
        AlignMenu.Name = "Align"
        temponame = m_ResMan.GetString("RES_MENU_FORMAT_ALIGN")
        AlignMenu.Label = temponame
        AlignMenu.UIVisible = False
        AlignMenu.BarItems.Add(AlignLeftItem)
        AlignMenu.BarItems.Add(AlignRightItem)
        AlignMenu.BarItems.Add(AlignTopItem)
        AlignMenu.BarItems.Add(AlignBottomItem)

        Dim EnlargeMenu As Bar
        EnlargeMenu = New Bar
        EnlargeMenu.Name = "Enlarge"
        temponame = m_ResMan.GetString("RES_MENU_FORMAT_ENLARGE")
        EnlargeMenu.Label = temponame
        EnlargeMenu.UIVisible = False
        EnlargeMenu.BarItems.Add(EnlargeLeftItem)
        EnlargeMenu.BarItems.Add(EnlargeRightItem)
        EnlargeMenu.BarItems.Add(EnlargeTopItem)
        EnlargeMenu.BarItems.Add(EnlargeBottomItem)

        Dim FormatMenu As Bar
        FormatMenu = New Bar
        FormatMenu.Name = "Format"
        temponame = m_ResMan.GetString("RES_MENU_FORMAT")
        FormatMenu.Label = temponame
        FormatMenu.UIVisible = False
        FormatMenu.BarItems.Add(BringToFrontItem)
        FormatMenu.BarItems.Add(SendToBackItem)
        FormatMenu.BarItems.Add(item)
        FormatMenu.BarItems.Add(AlignMenu)
        FormatMenu.BarItems.Add(EnlargeMenu)

        Dim ArrangeMenu As BradaFen.Windows.Forms.Bar
        ArrangeMenu = New BradaFen.Windows.Forms.Bar
        ArrangeMenu.Name = "Arrange..."
        temponame = m_ResMan.GetString("RES_MENU_WINDOW_ARRANGE")
        ArrangeMenu.Label = temponame
        ArrangeMenu.UIVisible = False
        ArrangeMenu.BarItems.Add(WindowHorizontalItem)
        ArrangeMenu.BarItems.Add(WindowVerticalItem)
        ArrangeMenu.BarItems.Add(WindowCascadeItem)
        ArrangeMenu.BarItems.Add(WindowArrangeIconesItem)

        Dim WindowList As BarItem
        ' The library's built-in window list, looked up by name, is placed after the Arrange
        ' submenu in the Window menu.
        WindowList = CoolBars.Bars("__DefaultWindowList")

        Dim newWindowList As BradaFen.Windows.Forms.Bar
        newWindowList = New BradaFen.Windows.Forms.Bar
        newWindowList.Name = "Window"
        temponame = m_ResMan.GetString("RES_MENU_WINDOW")
        newWindowList.Label = temponame
        newWindowList.UIVisible = False
        newWindowList.BarItems.Add(ArrangeMenu)
        newWindowList.BarItems.Add(WindowList)

        Dim HelpMenu As BradaFen.Windows.Forms.Bar
        HelpMenu = New BradaFen.Windows.Forms.Bar
        HelpMenu.Name = "Help"
        temponame = m_ResMan.GetString("RES_MENU_HELP")
        HelpMenu.Label = temponame
        HelpMenu.UIVisible = False
        HelpMenu.BarItems.Add(HelpItem)
        HelpMenu.BarItems.Add(item)
        HelpMenu.BarItems.Add(FAQItem)
        HelpMenu.BarItems.Add(CheckForUpdatesItem)
        HelpMenu.BarItems.Add(item)
        HelpMenu.BarItems.Add(AboutItem)

        ' The main menu is mandatory, fixed and not movable, and it holds the seven top-level
        ' menus in display order.
        MainMenu = New BradaFen.Windows.Forms.MenuBar
        MainMenu.Name = "MainMenu"
        temponame = m_ResMan.GetString("RES_BAR_MENU")
        MainMenu.Label = temponame
        MainMenu.Mondatory = True
        MainMenu.Moveable = False
        MainMenu.Fixed = True
        MainMenu.BarItems.Add(FileMenu)
        MainMenu.BarItems.Add(EditMenu)
        MainMenu.BarItems.Add(ViewMenu)
        MainMenu.BarItems.Add(InsertMenu)
        MainMenu.BarItems.Add(FormatMenu)
        MainMenu.BarItems.Add(newWindowList)
        MainMenu.BarItems.Add(HelpMenu)
        MainMenu.Visible = True
    End Sub
#End Region

#Region "Main bar"

    ''' <summary>
    ''' Creates the four toolbars empty; their items come from the registry or from
    ''' CoolBars_LoadDefaultBarsItems. The dock points put edit at x 0, insert at x 200 and others
    ''' at x 347 on the first row, and the general toolbar gets no dock point.
    ''' </summary>
    Private Sub CoolBars_CreateBars()

        ToolBarOthers = New BradaFen.Windows.Forms.ToolBar
        ToolBarOthers.Name = "ToolBarOthers"
        Dim temponame As String = m_ResMan.GetString("RES_BAR_OTHERS")
        ToolBarOthers.Label = temponame
        ToolBarOthers.DockPoint = New Point(347, 0)

        ToolBarInsert = New BradaFen.Windows.Forms.ToolBar
        ToolBarInsert.Name = "ToolBarInsert"
        temponame = m_ResMan.GetString("RES_BAR_ELEMENTS")
        ToolBarInsert.Label = temponame
        ToolBarInsert.DockPoint = New Point(200, 0)

        ToolBarEdit = New BradaFen.Windows.Forms.ToolBar
        ToolBarEdit.Name = "ToolBarEdit"
        temponame = m_ResMan.GetString("RES_BAR_EDIT")
        ToolBarEdit.Label = temponame
        ToolBarEdit.DockPoint = New Point(0, 0)

        Toolbar = New BradaFen.Windows.Forms.ToolBar
        Toolbar.Name = "Toolbar"
        temponame = m_ResMan.GetString("RES_BAR_TOOLBAR")
        Toolbar.Label = temponame

    End Sub

    ''' <summary>
    ''' Clears the four toolbar fields.
    ''' </summary>
    Private Sub CoolBars_DeleteBars()
        ToolBarOthers = Nothing
        ToolBarInsert = Nothing
        ToolBarEdit = Nothing
        Toolbar = Nothing
    End Sub

    ''' <summary>
    ''' Adds a new bind-by-name copy of Item rather than Item itself, the same way restored bars are
    ''' filled.
    ''' </summary>
    Private Sub CoolBars_AddItemToBars(ByRef Toolbar As Bar, ByRef Item As BarItem)
        Dim addtoBarItem As BarItemCodeBind
        addtoBarItem = New BarItemCodeBind()
        addtoBarItem.Bind(Item.Name)
        Toolbar.BarItems.Add(addtoBarItem)
    End Sub

    ''' <summary>
    ''' Default layout: the others, insert and edit bars are visible and docked, and the combined
    ''' toolbar floats hidden at (100, 100), 150 by 300. The same item objects appear on several
    ''' bars and menus.
    ''' </summary>
    Private Sub CoolBars_LoadDefaultBarsItems()
        ToolBarOthers.BarItems.Add(RefreshItem)
        ToolBarOthers.BarItems.Add(PrintItem)
        ToolBarOthers.BarItems.Add(BackItem)
        ToolBarOthers.BarItems.Add(HomeItem)
        ToolBarOthers.BarItems.Add(DistributeItem)
        ToolBarOthers.Visible = True

        ToolBarInsert.BarItems.Add(InsertButtonItem)
        ToolBarInsert.BarItems.Add(InsertImageItem)
        ToolBarInsert.BarItems.Add(InsertTextItem)
        ToolBarInsert.BarItems.Add(InsertAnimationItem)
        ToolBarInsert.BarItems.Add(InsertSoundItem)
        ToolBarInsert.BarItems.Add(InsertCounterItem)
        ToolBarInsert.Visible = True

        ToolBarEdit.BarItems.Add(OpenItem)
        ToolBarEdit.BarItems.Add(SaveItem)
        ToolBarEdit.BarItems.Add(ElementsPropertiesItem)
        ToolBarEdit.BarItems.Add(LinkItem)

        ToolBarEdit.BarItems.Add(UndoItem)
        ToolBarEdit.BarItems.Add(CutItem)
        ToolBarEdit.BarItems.Add(CopyItem)
        ToolBarEdit.BarItems.Add(PasteItem)
        ToolBarEdit.BarItems.Add(DeleteItem)
        ToolBarEdit.Visible = True

        Toolbar.BarItems.Add(OpenItem)
        Toolbar.BarItems.Add(SaveItem)
        Toolbar.BarItems.Add(PrintItem)
        Toolbar.BarItems.Add(RefreshItem)
        Toolbar.BarItems.Add(BackItem)
        Toolbar.BarItems.Add(HomeItem)
        Toolbar.BarItems.Add(ElementsPropertiesItem)

        Toolbar.BarItems.Add(UndoItem)
        Toolbar.BarItems.Add(CutItem)
        Toolbar.BarItems.Add(CopyItem)
        Toolbar.BarItems.Add(PasteItem)
        Toolbar.BarItems.Add(DeleteItem)
        Toolbar.BarItems.Add(LinkItem)
        Toolbar.BarItems.Add(InsertButtonItem)
        Toolbar.BarItems.Add(InsertImageItem)
        Toolbar.BarItems.Add(InsertTextItem)
        Toolbar.BarItems.Add(InsertAnimationItem)
        Toolbar.BarItems.Add(InsertSoundItem)
        Toolbar.Floating = True
        Toolbar.Visible = False
        Toolbar.FloatingBounds = New Rectangle(100, 100, 150, 300)

    End Sub

#End Region

    ''' <summary>
    ''' Creates CoolBars with this form as its main window and copies every ImageIcons image into
    ''' its image list, so the ImageIndex values below are ImageIcons positions and -1 means no
    ''' image. Each item follows the same steps: create it, set its Name, take its label from
    ''' resources, add an optional shortcut and image, then bind a BarItemCodeBind to the same Name
    ''' and attach the Click handler. A renamed item no longer matches names stored in the registry.
    ''' </summary>
    Private Sub CoolBarsCreateItems()

        ' The designer may leave components unset, and CoolBars and the separator bind need a
        ' container.
        If components Is Nothing Then
            components = New System.ComponentModel.Container
        End If

        CoolBars = New CoolBarsCodeBind(components)
        Dim temponame As String

        ' Customization of the bars by the user is turned off.
        CoolBars.DisableCustomization = True
        Dim i
        For i = 0 To ImageIcons.Images.Count - 1
            CoolBars.NormalImages.Images.Add(ImageIcons.Images(i))
        Next

        ' Silver pixels in the icons are drawn as transparent.
        CoolBars.NormalImages.TransparentColor = System.Drawing.Color.Silver
        CoolBars.MainForm = Me

        ' The library's container context menu, found by name, loses its last two entries.
        Dim item As BarCodeBind
        item = New BarCodeBind()
        item.Bind("__BarContainerContext")
        item.BarItems.RemoveAt(item.BarItems.Count - 1)
        item.BarItems.RemoveAt(item.BarItems.Count - 1)

        NewPagesItem = New BradaFen.Windows.Forms.BarItem
        NewPagesItem.Name = "NewPages"
        temponame = m_ResMan.GetString("RES_MENU_FILE_NEWPAGES")
        NewPagesItem.Label = temponame
        NewPagesItem.ImageIndex = -1
        NewPagesItem.UIVisible = False
        NewPagesItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        NewPagesItemCodeBind.Bind(NewPagesItem.Name)

        AddHandler NewPagesItemCodeBind.Click, AddressOf Me.NewPagesItem_Click

        ' The context menu entry gets the same localized text as the bar item.
        MenuItemNewPages.Text = temponame

        ProjectPropertiesItem = New BradaFen.Windows.Forms.BarItem
        ProjectPropertiesItem.Name = "ProjectProperties"
        temponame = m_ResMan.GetString("RES_MENU_FILE_PROJECTPROP")
        ProjectPropertiesItem.Label = temponame
        ProjectPropertiesItem.ImageIndex = -1
        ProjectPropertiesItem.UIVisible = True
        ProjectPropertiesItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        ProjectPropertiesItemCodeBind.Bind(ProjectPropertiesItem.Name)

        AddHandler ProjectPropertiesItemCodeBind.Click, AddressOf Me.ProjectPropertiesItem_Click

        MenuItemProjectProperties.Text = temponame

        OpenItem = New BradaFen.Windows.Forms.BarItem
        OpenItem.Name = "Open"
        temponame = m_ResMan.GetString("RES_MENU_FILE_OPEN")
        OpenItem.Label = temponame
        OpenItem.Shortcut = Shortcut.CtrlO
        OpenItem.ImageIndex = 11
        OpenItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        OpenItemCodeBind.Bind(OpenItem.Name)

        AddHandler OpenItemCodeBind.Click, AddressOf Me.OpenItem_Click

        MenuItemOpen.Text = temponame

        SaveItem = New BradaFen.Windows.Forms.BarItem
        SaveItem.Name = "Save"
        temponame = m_ResMan.GetString("RES_MENU_FILE_SAVE")
        SaveItem.Label = temponame
        SaveItem.Shortcut = Shortcut.CtrlS
        SaveItem.ImageIndex = 12
        SaveItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        SaveItemCodeBind.Bind(SaveItem.Name)

        AddHandler SaveItemCodeBind.Click, AddressOf Me.SaveItem_Click

        MenuItemSave.Text = temponame

        SaveProjectAsItem = New BradaFen.Windows.Forms.BarItem
        SaveProjectAsItem.Name = "SaveProjectAs"
        temponame = m_ResMan.GetString("RES_MENU_FILE_SAVEAS")
        SaveProjectAsItem.Label = temponame
        SaveProjectAsItem.ImageIndex = -1
        SaveProjectAsItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        SaveProjectAsItemCodeBind.Bind(SaveProjectAsItem.Name)

        AddHandler SaveProjectAsItemCodeBind.Click, AddressOf Me.SaveProjectAsItem_Click

        CloseItem = New BradaFen.Windows.Forms.BarItem
        CloseItem.Name = "Close"
        temponame = m_ResMan.GetString("RES_MENU_FILE_CLOSE")
        CloseItem.Label = temponame
        CloseItem.ImageIndex = -1
        CloseItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        CloseItemCodeBind.Bind(CloseItem.Name)

        AddHandler CloseItemCodeBind.Click, AddressOf Me.CloseItem_Click

        PrintItem = New BradaFen.Windows.Forms.BarItem
        PrintItem.Name = "Print"
        temponame = m_ResMan.GetString("RES_MENU_FILE_PRINT")
        PrintItem.Label = temponame
        PrintItem.Shortcut = Shortcut.CtrlP
        PrintItem.ImageIndex = 9
        PrintItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        PrintItemCodeBind.Bind(PrintItem.Name)

        AddHandler PrintItemCodeBind.Click, AddressOf Me.PrintItem_Click

        PreferencesItem = New BradaFen.Windows.Forms.BarItem
        PreferencesItem.Name = "Preferences"
        temponame = m_ResMan.GetString("RES_MENU_FILE_PREFERENCES")
        PreferencesItem.Label = temponame
        PreferencesItem.ImageIndex = -1
        PreferencesItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        PreferencesItemCodeBind.Bind(PreferencesItem.Name)

        AddHandler PreferencesItemCodeBind.Click, AddressOf Me.PreferencesItem_Click

        MenuItemPreferences.Text = temponame

        ExitItem = New BradaFen.Windows.Forms.BarItem
        temponame = m_ResMan.GetString("RES_MENU_FILE_EXIT")
        ExitItem.Name = "Exit"
        ExitItem.Label = temponame
        ExitItem.ImageIndex = -1
        ExitItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        ExitItemCodeBind.Bind(ExitItem.Name)

        AddHandler ExitItemCodeBind.Click, AddressOf Me.ExitItem_Click

        NewProjectItem = New BradaFen.Windows.Forms.BarItem
        NewProjectItem.Name = "NewProject"
        temponame = m_ResMan.GetString("RES_MENU_FILE_NEWPROJECT")
        NewProjectItem.Label = temponame
        NewProjectItem.ImageIndex = -1
        NewProjectItem.Shortcut = Shortcut.CtrlN
        NewProjectItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        NewProjectItemCodeBind.Bind(NewProjectItem.Name)

        AddHandler NewProjectItemCodeBind.Click, AddressOf Me.NewProjectItem_Click

        MenuItemNewProjects.Text = temponame

        ' GetItem fills temponame and m_id_distribute; only the identifier is kept, because the
        ' label is replaced from resources on the next lines.
        m_diffusion.GetItem(2, temponame, m_id_distribute)
        DistributeItem = New BradaFen.Windows.Forms.BarItem
        DistributeItem.Name = "Distribute"
        temponame = m_ResMan.GetString("RES_MENU_FILE_DISTRIBUTEPOJECT")
        DistributeItem.Label = temponame
        DistributeItem.ImageIndex = 21
        DistributeItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        DistributeItemCodeBind.Bind(DistributeItem.Name)

        AddHandler DistributeItemCodeBind.Click, AddressOf Me.DistributeItem_Click

        UndoItem = New BradaFen.Windows.Forms.BarItem
        UndoItem.Name = "Undo"
        temponame = m_ResMan.GetString("RES_MENU_EDIT_UNDO")
        UndoItem.Label = temponame
        UndoItem.Shortcut = Shortcut.CtrlZ
        UndoItem.ImageIndex = 3
        UndoItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        UndoItemCodeBind.Bind(UndoItem.Name)

        AddHandler UndoItemCodeBind.Click, AddressOf Me.UndoItem_Click

        CutItem = New BradaFen.Windows.Forms.BarItem
        CutItem.Name = "Cut"
        temponame = m_ResMan.GetString("RES_MENU_EDIT_CUT")
        CutItem.Label = temponame
        CutItem.Shortcut = Shortcut.CtrlX
        CutItem.ImageIndex = 4
        CutItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        CutItemCodeBind.Bind(CutItem.Name)

        AddHandler CutItemCodeBind.Click, AddressOf Me.CutItem_Click

        CopyItem = New BradaFen.Windows.Forms.BarItem
        CopyItem.Name = "Copy"
        temponame = m_ResMan.GetString("RES_MENU_EDIT_COPY")
        CopyItem.Label = temponame
        CopyItem.Shortcut = Shortcut.CtrlC
        CopyItem.ImageIndex = 5
        CopyItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        CopyItemCodeBind.Bind(CopyItem.Name)

        AddHandler CopyItemCodeBind.Click, AddressOf Me.CopyItem_Click

        PasteItem = New BradaFen.Windows.Forms.BarItem
        PasteItem.Name = "Paste"
        temponame = m_ResMan.GetString("RES_MENU_EDIT_PASTE")
        PasteItem.Label = temponame
        PasteItem.Shortcut = Shortcut.CtrlV
        PasteItem.ImageIndex = 6
        PasteItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        PasteItemCodeBind.Bind(PasteItem.Name)

        AddHandler PasteItemCodeBind.Click, AddressOf Me.PasteItem_Click

        DeleteItem = New BradaFen.Windows.Forms.BarItem
        DeleteItem.Name = "Delete"
        temponame = m_ResMan.GetString("RES_MENU_EDIT_DELETE")
        DeleteItem.Label = temponame
        DeleteItem.Shortcut = Shortcut.Del
        ' The shortcut text shown next to Delete comes from resources rather than from the
        ' shortcut value.
        DeleteItem.ShortcutText = m_ResMan.GetString("RES_MENU_EDIT_DELETESC")
        DeleteItem.ImageIndex = 7
        DeleteItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        DeleteItemCodeBind.Bind(DeleteItem.Name)

        AddHandler DeleteItemCodeBind.Click, AddressOf Me.DeleteItem_Click

        LinkItem = New BradaFen.Windows.Forms.BarItem
        LinkItem.Name = "Link"
        temponame = m_ResMan.GetString("RES_MENU_EDIT_LINK")
        LinkItem.Label = temponame
        LinkItem.ImageIndex = 8
        LinkItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        LinkItemCodeBind.Bind(LinkItem.Name)

        AddHandler LinkItemCodeBind.Click, AddressOf Me.LinkItem_Click

        ElementsPropertiesItem = New BradaFen.Windows.Forms.BarItem
        ElementsPropertiesItem.Name = "ElementsProperties"
        temponame = m_ResMan.GetString("RES_MENU_EDIT_ELEMPROPERTIES")
        ElementsPropertiesItem.Label = temponame
        ElementsPropertiesItem.ImageIndex = 2
        ElementsPropertiesItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        ElementsPropertiesItemCodeBind.Bind(ElementsPropertiesItem.Name)

        AddHandler ElementsPropertiesItemCodeBind.Click, AddressOf Me.ElementsPropertiesItem_Click

        SelectAllItem = New BradaFen.Windows.Forms.BarItem
        SelectAllItem.Name = "SelectAll"
        temponame = m_ResMan.GetString("RES_MENU_EDIT_SELECTALL")
        SelectAllItem.Label = temponame
        SelectAllItem.Shortcut = Shortcut.CtrlA
        SelectAllItem.ImageIndex = -1
        SelectAllItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        SelectAllItemCodeBind.Bind(SelectAllItem.Name)

        AddHandler SelectAllItemCodeBind.Click, AddressOf Me.SelectAllItem_Click

        PagePropertiesItem = New BradaFen.Windows.Forms.BarItem
        PagePropertiesItem.Name = "PageProperties"
        temponame = m_ResMan.GetString("RES_MENU_EDIT_PAGEPROPERTIES")
        PagePropertiesItem.Label = temponame
        PagePropertiesItem.ImageIndex = -1
        PagePropertiesItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        PagePropertiesItemCodeBind.Bind(PagePropertiesItem.Name)

        AddHandler PagePropertiesItemCodeBind.Click, AddressOf Me.PagePropertiesItem_Click

        ViewInIEItem = New BradaFen.Windows.Forms.BarItem
        ViewInIEItem.Name = "ViewIE"
        temponame = m_ResMan.GetString("RES_MENU_VIEW_IE")
        ViewInIEItem.Label = temponame
        ViewInIEItem.ImageIndex = -1
        ViewInIEItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        ViewInIEItemCodeBind.Bind(ViewInIEItem.Name)

        AddHandler ViewInIEItemCodeBind.Click, AddressOf Me.ViewInIEItem_Click

        ViewInNetscape4Item = New BradaFen.Windows.Forms.BarItem
        ViewInNetscape4Item.Name = "ViewNetscape"
        temponame = m_ResMan.GetString("RES_MENU_VIEW_NETSCAPE4")
        ViewInNetscape4Item.Label = temponame
        ViewInNetscape4Item.ImageIndex = -1
        ViewInNetscape4ItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        ViewInNetscape4ItemCodeBind.Bind(ViewInNetscape4Item.Name)

        AddHandler ViewInNetscape4ItemCodeBind.Click, AddressOf Me.ViewInNetscape4Item_Click

        ViewInNetscape6Item = New BradaFen.Windows.Forms.BarItem
        ViewInNetscape6Item.Name = "ViewNetscape6"
        temponame = m_ResMan.GetString("RES_MENU_VIEW_NETSCAPE6")
        ViewInNetscape6Item.Label = temponame
        ViewInNetscape6Item.ImageIndex = -1
        ViewInNetscape6ItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        ViewInNetscape6ItemCodeBind.Bind(ViewInNetscape6Item.Name)

        AddHandler ViewInNetscape6ItemCodeBind.Click, AddressOf Me.ViewInNetscape6Item_Click

        RefreshItem = New BradaFen.Windows.Forms.BarItem
        RefreshItem.Name = "Refresh"
        temponame = m_ResMan.GetString("RES_MENU_VIEW_REFRESH")
        RefreshItem.Label = temponame
        RefreshItem.Shortcut = Shortcut.F5
        RefreshItem.ImageIndex = 10
        RefreshItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        RefreshItemCodeBind.Bind(RefreshItem.Name)

        AddHandler RefreshItemCodeBind.Click, AddressOf Me.RefreshItem_Click

        BackItem = New BradaFen.Windows.Forms.BarItem
        BackItem.Name = "Back"
        temponame = m_ResMan.GetString("RES_MENU_VIEW_BACK")
        BackItem.Label = temponame
        BackItem.ImageIndex = 0
        BackItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        BackItemCodeBind.Bind(BackItem.Name)

        AddHandler BackItemCodeBind.Click, AddressOf Me.BackItem_Click

        HomeItem = New BradaFen.Windows.Forms.BarItem
        HomeItem.Name = "Home"
        temponame = m_ResMan.GetString("RES_MENU_VIEW_HOME")
        HomeItem.Label = temponame
        HomeItem.ImageIndex = 1
        HomeItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        HomeItemCodeBind.Bind(HomeItem.Name)

        AddHandler HomeItemCodeBind.Click, AddressOf Me.HomeItem_Click

        ' A check item; UpdateMenu keeps its mark in step with the element panel.
        ShowToolbarElementsItem = New BradaFen.Windows.Forms.BarCheckItem
        ShowToolbarElementsItem.Name = "ShowToolbarElements"
        temponame = m_ResMan.GetString("RES_MENU_VIEW_OUTLINE")
        ShowToolbarElementsItem.Label = temponame
        ShowToolbarElementsItem.ImageIndex = -1
        ShowToolbarElementsItem.Checked = False
        ShowToolbarElementsItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        ShowToolbarElementsItemCodeBind.Bind(ShowToolbarElementsItem.Name)

        AddHandler ShowToolbarElementsItemCodeBind.Click, AddressOf Me.ShowToolbarElementsItem_Click

        ' The check items start unchecked here and are read back from the registry later during
        ' startup.
        DisableAutoLinkItem = New BradaFen.Windows.Forms.BarCheckItem
        DisableAutoLinkItem.Name = "AutoLink"
        temponame = m_ResMan.GetString("RES_MENU_VIEW_DISABLEAUTOLINK")
        DisableAutoLinkItem.Label = temponame
        DisableAutoLinkItem.ImageIndex = -1
        DisableAutoLinkItem.Checked = False
        DisableAutoLinkItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        DisableAutoLinkItemCodeBind.Bind(DisableAutoLinkItem.Name)

        AddHandler DisableAutoLinkItemCodeBind.Click, AddressOf Me.DisableAutoLinkItem_Click

        DisableEffectsItem = New BradaFen.Windows.Forms.BarCheckItem
        DisableEffectsItem.Name = "ShowEffects"
        temponame = m_ResMan.GetString("RES_MENU_VIEW_DISABLEEFFECTS")
        DisableEffectsItem.Label = temponame
        DisableEffectsItem.ImageIndex = -1
        DisableEffectsItem.Checked = False
        DisableEffectsItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        DisableEffectsItemCodeBind.Bind(DisableEffectsItem.Name)

        AddHandler DisableEffectsItemCodeBind.Click, AddressOf Me.DisableEffectsItem_Click

        ActiveGridItem = New BradaFen.Windows.Forms.BarCheckItem
        ActiveGridItem.Name = "ActiveGrid"
        temponame = m_ResMan.GetString("RES_MENU_VIEW_ACTIVATEGRID")
        ActiveGridItem.Label = temponame
        ActiveGridItem.ImageIndex = -1
        ActiveGridItem.Checked = False
        ActiveGridItem.Shortcut = Shortcut.CtrlG
        ActiveGridItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        ActiveGridItemCodeBind.Bind(ActiveGridItem.Name)

        AddHandler ActiveGridItemCodeBind.Click, AddressOf Me.ActiveGridItem_Click

        ShowGridItem = New BradaFen.Windows.Forms.BarCheckItem
        ShowGridItem.Name = "ShowGrid"
        temponame = m_ResMan.GetString("RES_MENU_VIEW_SHOWGRID")
        ShowGridItem.Label = temponame
        ShowGridItem.ImageIndex = -1
        ShowGridItem.Shortcut = Shortcut.CtrlH
        ShowGridItem.Checked = False
        ShowGridItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        ShowGridItemCodeBind.Bind(ShowGridItem.Name)

        AddHandler ShowGridItemCodeBind.Click, AddressOf Me.ShowGridItem_Click

        InsertImageItem = New BradaFen.Windows.Forms.BarItem
        InsertImageItem.Name = "InsertImage"
        temponame = m_ResMan.GetString("RES_MENU_INSERT_IMAGE")
        InsertImageItem.Label = temponame
        InsertImageItem.ImageIndex = 14
        InsertImageItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        InsertImageItemCodeBind.Bind(InsertImageItem.Name)

        AddHandler InsertImageItemCodeBind.Click, AddressOf Me.InsertImageItem_Click

        InsertAnimationItem = New BradaFen.Windows.Forms.BarItem
        InsertAnimationItem.Name = "InsertAnimation"
        temponame = m_ResMan.GetString("RES_MENU_INSERT_ANIM")
        InsertAnimationItem.Label = temponame
        InsertAnimationItem.ImageIndex = 16
        InsertAnimationItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        InsertAnimationItemCodeBind.Bind(InsertAnimationItem.Name)

        AddHandler InsertAnimationItemCodeBind.Click, AddressOf Me.InsertAnimationItem_Click

        InsertTextItem = New BradaFen.Windows.Forms.BarItem
        InsertTextItem.Name = "InsertText"
        temponame = m_ResMan.GetString("RES_MENU_INSERT_TEXT")
        InsertTextItem.Label = temponame
        InsertTextItem.ImageIndex = 15
        InsertTextItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        InsertTextItemCodeBind.Bind(InsertTextItem.Name)

        AddHandler InsertTextItemCodeBind.Click, AddressOf Me.InsertTextItem_Click

        InsertSoundItem = New BradaFen.Windows.Forms.BarItem
        InsertSoundItem.Name = "InsertSound"
        temponame = m_ResMan.GetString("RES_MENU_INSERT_SOUND")
        InsertSoundItem.Label = temponame
        InsertSoundItem.ImageIndex = 17
        InsertSoundItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        InsertSoundItemCodeBind.Bind(InsertSoundItem.Name)

        AddHandler InsertSoundItemCodeBind.Click, AddressOf Me.InsertSoundItem_Click

        InsertButtonItem = New BradaFen.Windows.Forms.BarItem
        InsertButtonItem.Name = "InsertButton"
        temponame = m_ResMan.GetString("RES_MENU_INSERT_BUTTON")
        InsertButtonItem.Label = temponame
        InsertButtonItem.ImageIndex = 13
        InsertButtonItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        InsertButtonItemCodeBind.Bind(InsertButtonItem.Name)

        AddHandler InsertButtonItemCodeBind.Click, AddressOf Me.InsertButtonItem_Click

        InsertCounterItem = New BradaFen.Windows.Forms.BarItem
        InsertCounterItem.Name = "InsertCounter"
        temponame = m_ResMan.GetString("RES_MENU_INSERT_COUNTER")
        InsertCounterItem.Label = temponame
        InsertCounterItem.ImageIndex = 20
        InsertCounterItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        InsertCounterItemCodeBind.Bind(InsertCounterItem.Name)

        AddHandler InsertCounterItemCodeBind.Click, AddressOf Me.InsertCounterItem_Click

        BringToFrontItem = New BradaFen.Windows.Forms.BarItem
        BringToFrontItem.Name = "BringToFront"
        temponame = m_ResMan.GetString("RES_MENU_FORMAT_TOFRONT")
        BringToFrontItem.Label = temponame
        BringToFrontItem.ImageIndex = -1
        BringToFrontItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        BringToFrontItemCodeBind.Bind(BringToFrontItem.Name)

        AddHandler BringToFrontItemCodeBind.Click, AddressOf Me.BringToFrontItem_Click

        SendToBackItem = New BradaFen.Windows.Forms.BarItem
        SendToBackItem.Name = "SendToBack"
        temponame = m_ResMan.GetString("RES_MENU_FORMAT_TOBACK")
        SendToBackItem.Label = temponame
        SendToBackItem.ImageIndex = -1
        SendToBackItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        SendToBackItemCodeBind.Bind(SendToBackItem.Name)

        AddHandler SendToBackItemCodeBind.Click, AddressOf Me.SendToBackItem_Click

        AlignLeftItem = New BradaFen.Windows.Forms.BarItem
        AlignLeftItem.Name = "AlignLeft"
        temponame = m_ResMan.GetString("RES_MENU_FORMAT_LEFT")
        AlignLeftItem.Label = temponame
        AlignLeftItem.ImageIndex = -1
        AlignLeftItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        AlignLeftItemCodeBind.Bind(AlignLeftItem.Name)

        AddHandler AlignLeftItemCodeBind.Click, AddressOf Me.AlignLeftItem_Click

        AlignRightItem = New BradaFen.Windows.Forms.BarItem
        AlignRightItem.Name = "AlignRight"
        temponame = m_ResMan.GetString("RES_MENU_FORMAT_RIGHT")
        AlignRightItem.Label = temponame
        AlignRightItem.ImageIndex = -1
        AlignRightItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        AlignRightItemCodeBind.Bind(AlignRightItem.Name)

        AddHandler AlignRightItemCodeBind.Click, AddressOf Me.AlignRightItem_Click

        AlignBottomItem = New BradaFen.Windows.Forms.BarItem
        AlignBottomItem.Name = "AlignBottom"
        temponame = m_ResMan.GetString("RES_MENU_FORMAT_BOTTOM")
        AlignBottomItem.Label = temponame
        AlignBottomItem.ImageIndex = -1
        AlignBottomItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        AlignBottomItemCodeBind.Bind(AlignBottomItem.Name)

        AddHandler AlignBottomItemCodeBind.Click, AddressOf Me.AlignBottomItem_Click

        AlignTopItem = New BradaFen.Windows.Forms.BarItem
        AlignTopItem.Name = "AlignTop"
        temponame = m_ResMan.GetString("RES_MENU_FORMAT_TOP")
        AlignTopItem.Label = temponame
        AlignTopItem.ImageIndex = -1
        AlignTopItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        AlignTopItemCodeBind.Bind(AlignTopItem.Name)

        AddHandler AlignTopItemCodeBind.Click, AddressOf Me.AlignTopItem_Click

        EnlargeLeftItem = New BradaFen.Windows.Forms.BarItem
        EnlargeLeftItem.Name = "EnlargeLeft"
        ' The Enlarge items reuse the direction labels of the Align items; the Align and Enlarge
        ' submenus tell them apart.
        temponame = m_ResMan.GetString("RES_MENU_FORMAT_LEFT")
        EnlargeLeftItem.Label = temponame
        EnlargeLeftItem.ImageIndex = -1
        EnlargeLeftItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        EnlargeLeftItemCodeBind.Bind(EnlargeLeftItem.Name)

        AddHandler EnlargeLeftItemCodeBind.Click, AddressOf Me.EnlargeLeftItem_Click

        EnlargeRightItem = New BradaFen.Windows.Forms.BarItem
        EnlargeRightItem.Name = "EnlargeRight"
        temponame = m_ResMan.GetString("RES_MENU_FORMAT_RIGHT")
        EnlargeRightItem.Label = temponame
        EnlargeRightItem.ImageIndex = -1
        EnlargeRightItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        EnlargeRightItemCodeBind.Bind(EnlargeRightItem.Name)

        AddHandler EnlargeRightItemCodeBind.Click, AddressOf Me.EnlargeRightItem_Click

        EnlargeBottomItem = New BradaFen.Windows.Forms.BarItem
        EnlargeBottomItem.Name = "EnlargeBottom"
        temponame = m_ResMan.GetString("RES_MENU_FORMAT_BOTTOM")
        EnlargeBottomItem.Label = temponame
        EnlargeBottomItem.ImageIndex = -1
        EnlargeBottomItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        EnlargeBottomItemCodeBind.Bind(EnlargeBottomItem.Name)

        AddHandler EnlargeBottomItemCodeBind.Click, AddressOf Me.EnlargeBottomItem_Click

        EnlargeTopItem = New BradaFen.Windows.Forms.BarItem
        EnlargeTopItem.Name = "EnlargeTop"
        temponame = m_ResMan.GetString("RES_MENU_FORMAT_TOP")
        EnlargeTopItem.Label = temponame
        EnlargeTopItem.ImageIndex = -1
        EnlargeTopItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        EnlargeTopItemCodeBind.Bind(EnlargeTopItem.Name)

        AddHandler EnlargeTopItemCodeBind.Click, AddressOf Me.EnlargeTopItem_Click

        WindowHorizontalItem = New BradaFen.Windows.Forms.BarItem
        WindowHorizontalItem.Name = "WindowHorizontal"
        temponame = m_ResMan.GetString("RES_MENU_WINDOW_HORIZONTAL")
        WindowHorizontalItem.Label = temponame
        WindowHorizontalItem.ImageIndex = -1
        WindowHorizontalItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        WindowHorizontalItemCodeBind.Bind(WindowHorizontalItem.Name)

        AddHandler WindowHorizontalItemCodeBind.Click, AddressOf Me.WindowHorizontalItem_Click

        WindowVerticalItem = New BradaFen.Windows.Forms.BarItem
        WindowVerticalItem.Name = "WindowVertical"
        temponame = m_ResMan.GetString("RES_MENU_WINDOW_VERTICAL")
        WindowVerticalItem.Label = temponame
        WindowVerticalItem.ImageIndex = -1
        WindowVerticalItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        WindowVerticalItemCodeBind.Bind(WindowVerticalItem.Name)

        AddHandler WindowVerticalItemCodeBind.Click, AddressOf Me.WindowVerticalItem_Click

        WindowCascadeItem = New BradaFen.Windows.Forms.BarItem
        WindowCascadeItem.Name = "WindowCascade"
        temponame = m_ResMan.GetString("RES_MENU_WINDOW_CASCADE")
        WindowCascadeItem.Label = temponame
        WindowCascadeItem.ImageIndex = -1
        WindowCascadeItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        WindowCascadeItemCodeBind.Bind(WindowCascadeItem.Name)

        AddHandler WindowCascadeItemCodeBind.Click, AddressOf Me.WindowCascadeItem_Click

        WindowArrangeIconesItem = New BradaFen.Windows.Forms.BarItem
        WindowArrangeIconesItem.Name = "WindowArrangeIcones"
        temponame = m_ResMan.GetString("RES_MENU_WINDOW_ICONS")
        WindowArrangeIconesItem.Label = temponame
        WindowArrangeIconesItem.ImageIndex = -1
        WindowArrangeIconesItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        WindowArrangeIconesItemCodeBind.Bind(WindowArrangeIconesItem.Name)

        AddHandler WindowArrangeIconesItemCodeBind.Click, AddressOf Me.WindowArrangeIconesItem_Click

        HelpItem = New BradaFen.Windows.Forms.BarItem
        HelpItem.Name = "Help"
        temponame = m_ResMan.GetString("RES_MENU_HELP_HELP")
        HelpItem.Label = temponame
        HelpItem.Shortcut = Shortcut.F1
        HelpItem.ImageIndex = 18
        HelpItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        HelpItemCodeBind.Bind(HelpItem.Name)

        AddHandler HelpItemCodeBind.Click, AddressOf Me.HelpItem_Click

        FAQItem = New BradaFen.Windows.Forms.BarItem
        FAQItem.Name = "FAQ"
        temponame = m_ResMan.GetString("RES_MENU_HELP_FAQ")
        FAQItem.Label = temponame
        FAQItem.ImageIndex = -1
        FAQItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        FAQItemCodeBind.Bind(FAQItem.Name)

        AddHandler FAQItemCodeBind.Click, AddressOf Me.FAQItem_Click

        AboutItem = New BradaFen.Windows.Forms.BarItem
        AboutItem.Name = "About"
        temponame = m_ResMan.GetString("RES_MENU_HELP_ABOUT")
        AboutItem.Label = temponame
        AboutItem.ImageIndex = -1
        AboutItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        AboutItemCodeBind.Bind(AboutItem.Name)

        AddHandler AboutItemCodeBind.Click, AddressOf Me.AboutItem_Click

        CheckForUpdatesItem = New BradaFen.Windows.Forms.BarItem
        CheckForUpdatesItem.Name = "CheckForUpdates"
        temponame = m_ResMan.GetString("RES_MENU_HELP_UPDATE")
        CheckForUpdatesItem.Label = temponame
        CheckForUpdatesItem.ImageIndex = -1
        CheckForUpdatesItemCodeBind = New BradaFen.Windows.Forms.BarItemCodeBind
        CheckForUpdatesItemCodeBind.Bind(CheckForUpdatesItem.Name)

        AddHandler CheckForUpdatesItemCodeBind.Click, AddressOf Me.CheckForUpdatesItem_Click

    End Sub

#Region "Classe lie a la reconstruction dynamique des menus"
    ''' <summary>
    ''' Recent-project entry. It shows TruncName, keeps the full path and, on click, asks the owning
    ''' FormApp to open that path, which only brings the window forward if the path is already open.
    ''' </summary>
    Public Class FileItem
        Inherits BarItem
        Private m_Filename As String
        Private m_formapp As FormApp

        Sub New(ByVal app As FormApp, ByVal FileName As String, ByVal TruncName As String)
            Me.m_formapp = app
            Me.Label = TruncName
            Me.Name = TruncName
            Me.m_Filename = FileName
            AddHandler Me.Click, AddressOf OpenFileOnClick
        End Sub

        Private Sub OpenFileOnClick(ByVal sender As Object, ByVal e As System.EventArgs)
            m_formapp.OpenDocument(m_Filename)
        End Sub
    End Class
#End Region

End Class
