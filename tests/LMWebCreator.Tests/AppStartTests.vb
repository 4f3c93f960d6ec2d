' What the tests that run the program share.
Public MustInherit Class AppTests
    Protected Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ' Title and text of the last modal window Answer closed.
    Protected Shared Answered As String, Message As String

    ' Runs the test named in an application domain of its own, as a new process of the program
    ' would: the menu library keeps one manager per process. True in the test's own domain.
    Protected Function Isolated(<CallerMemberName> Optional ByVal name As String = Nothing) As Boolean
        ' The child domain is named "program", so inside it this returns False and the test body
        ' runs there; in any other domain the body is run in a new domain instead.
        If AppDomain.CurrentDomain.FriendlyName = "program" Then Return False
        ' The new domain reuses the current setup information, so it resolves the test and program
        ' assemblies from the same folder.
        Dim domain As AppDomain = AppDomain.CreateDomain("program", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            ' Runner derives from MarshalByRefObject, so the unwrapped object is a proxy and Run
            ' executes inside the new domain; only the class and method names cross, as strings.
            CType(domain.CreateInstanceAndUnwrap(GetType(Runner).Assembly.FullName, GetType(Runner).FullName), Runner).Run(Me.GetType().FullName, name)
        Finally
            ' Unloading in Finally drops the domain even when the test throws, so every isolated
            ' test starts without the menu manager left by an earlier one.
            AppDomain.Unload(domain)
        End Try
        ' True tells the caller its body has already run in the other domain and it must return at
        ' once.
        Return True
    End Function

    ''' <summary>
    ''' Created inside the new domain, where it finds the test class by name and calls the test
    ''' there.
    ''' </summary>
    Private Class Runner
        Inherits MarshalByRefObject
        Public Sub Run(ByVal type As String, ByVal name As String)
            ' The type is looked up in the test assembly as loaded in the new domain, not passed
            ' across.
            Dim t As Type = GetType(Runner).Assembly.GetType(type)
            Try
                ' A fresh instance of the test class is built in the new domain; GetMethod with no
                ' flags finds public methods only, and none may take parameters.
                t.GetMethod(name).Invoke(Activator.CreateInstance(t), Nothing)
            Catch e As TargetInvocationException
                ' The assertion's own exception cannot cross domains.
                Throw New Exception(e.InnerException.ToString())
            End Try
        End Sub
    End Class

    ' Calls a handler of the program as its own events do.
    Protected Shared Function Run(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        ' The handler is chosen by name and argument count, and the first match wins. For example,
        ' Run(app, "NewProjectItem_Click", Nothing, Nothing) passes two Nothing values and so
        ' finds the two-parameter click handler, while Run(x, "OnClick") passes an empty array and
        ' needs a parameterless method.
        Return target.GetType().GetMethods(Flags).First(Function(m) m.Name = name AndAlso m.GetParameters().Length = args.Length).Invoke(target, args)
    End Function

    Protected Shared Function Field(ByVal target As Object, ByVal name As String) As Object
        ' GetField returns Nothing for an unknown name, so a misspelt field fails here with a
        ' NullReferenceException.
        Return target.GetType().GetField(name, Flags).GetValue(target)
    End Function

    Private Shared Function All(ByVal c As Control) As IEnumerable(Of Control)
        ' Descends depth first: each child comes before its own descendants, and the starting
        ' control itself is not included.
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(All(x)))
    End Function

    ' Acts on the next modal window once it is up, as a user would; without a window manager
    ' nothing activates the window, so this raises its activation first.
    Protected Shared Sub OnModal(ByVal act As Action(Of Form))
        ' A Windows Forms timer ticks on the UI thread, and the modal loop of ShowDialog keeps
        ' pumping those ticks, so the callback runs while the program's code waits for the window.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   ' The newest modal form is taken; while none is up the tick
                                   ' returns and tries again 100 ms later.
                                   Dim f As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(o) o.Modal)
                                   If f Is Nothing Then Return
                                   ' The timer is disposed before acting, so the action runs once
                                   ' and a window it opens in turn needs its own OnModal.
                                   timer.Dispose()
                                   Run(f, "OnActivated", EventArgs.Empty)
                                   act(f)
                               End Sub
        ' The timer must be started before the call that opens the window, because that call does
        ' not return until the window closes.
        timer.Start()
    End Sub

    ' Answers the next modal window: types the text into its entry box (the engine's prompt or
    ' the file dialog), then presses the button.
    Protected Shared Sub Answer(ByVal button As String, Optional ByVal text As String = Nothing)
        ' The handler is armed now and runs later, so Answer must be called before the action that
        ' shows the window.
        OnModal(Sub(f)
                    Answered = f.Text
                    ' Mono's message box keeps its text in msgbox_text.
                    Message = CStr(f.GetType().GetField("msgbox_text", Flags)?.GetValue(f))
                    ' Only controls whose exact type is ComboBox are filled, and only those named
                    ' "Value" or still empty; with no text given nothing is typed.
                    For Each c As Control In All(f)
                        If text IsNot Nothing AndAlso c.GetType() Is GetType(ComboBox) AndAlso (c.Name = "Value" OrElse c.Text = "") Then c.Text = text
                    Next
                    ' A button matches by Name or by its label with the mnemonic "&" removed, so
                    ' "Open" matches "&Open"; First throws if nothing matches.
                    CType(All(f).First(Function(c) TypeOf c Is Button AndAlso (c.Name = button OrElse c.Text.Replace("&", "") = button)), Button).PerformClick()
                End Sub)
    End Sub

    ' Starts the program as its Main does, pressing OK in the About box the demo licence shows.
    ' Without a window manager nothing activates the window, so the test raises the first activation.
    Protected Shared Function StartApp(Optional ByVal firstStart As Boolean = True) As FormApp
        ' Deleting the program's registry settings makes a first start; with False no error is
        ' raised when they are absent, and firstStart False keeps what an earlier run saved.
        If firstStart Then Registry.CurrentUser.DeleteSubKeyTree("Software\WebCreator", False)
        ' Armed before the form is built and shown, so the About box is answered whenever startup
        ' opens it.
        Answer("OK")
        Dim app As New FormApp
        app.Show()
        Run(app, "OnActivated", EventArgs.Empty)
        Return app
    End Function

    ' File > New > Project, in a folder of its own; the program opens it.
    Protected Shared Function NewProject(ByVal app As FormApp) As String
        ' A GUID-named folder keeps each project apart from other tests; the folder is not created
        ' here, yet NewProjectOpensInTheEditTab expects the file to exist afterwards.
        Dim file As String = Path.Combine(Path.GetTempPath(), "lmtest" & Guid.NewGuid().ToString("N"), "Site.xsc")
        ' Armed before the click so the project prompt receives the full path and is closed with
        ' OK.
        Answer("OK", file)
        Run(app, "NewProjectItem_Click", Nothing, Nothing)
        Return file
    End Function

    ' The designer's controls are Friend: read through their WithEvents properties.
    Protected Shared Function Ctl(ByVal target As Object, ByVal name As String) As Object
        ' The index argument is Nothing because these properties take no parameters; an unknown
        ' name fails with a NullReferenceException.
        Return target.GetType().GetProperty(name, Flags).GetValue(target, Nothing)
    End Function

    Protected Shared Function Doc(ByVal app As FormApp) As FormDocument
        ' With no open document this returns Nothing, and a child of another form type makes the
        ' cast throw.
        Return CType(app.ActiveMdiChild, FormDocument)
    End Function

    Protected Shared Function RowNames(ByVal list As LMWebCreatorKernelRes5.LMCheckedListBox) As String
        ' Row names in display order, joined with commas: three rows give
        ' "Text1,Button1,Background", and an empty list gives "".
        Return String.Join(",", Enumerable.Range(0, list.Items.Count).Select(Function(i) list.GetNameItem(i)))
    End Function
End Class

Public Class AppStartTests
    Inherits AppTests

    <Fact>
    Public Sub StartShowsMenusToolbarsAndTheElementsWindow()
        ' Each test begins this way: the outer call runs the same method again in its own domain
        ' and returns, and that inner run does the work.
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        ' StartApp's Answer stores the title of the box it closed, so this checks that the demo
        ' start showed the About box.
        Assert.Equal("About", Answered)
        Dim menu As BradaFen.Windows.Forms.Bar = Field(app, "MainMenu")
        Assert.Equal(7, menu.BarItems.Count)
        Assert.True(CType(Field(app, "ToolBarEdit"), BradaFen.Windows.Forms.Bar).Visible)
        Assert.Equal(6, CType(Field(app, "ToolBarInsert"), BradaFen.Windows.Forms.Bar).BarItems.Count)
        Assert.True(app.m_FormToolbarElements.Visible)
        ' The elements window is hosted inside a container on the main form rather than floating
        ' on its own.
        Assert.Same(app, app.m_FormToolbarElements.Parent.Parent)
        app.Close()
    End Sub

    <Fact>
    Public Sub NewProjectOpensInTheEditTab()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        Dim file As String = NewProject(app)
        Assert.True(IO.File.Exists(file))
        Assert.Equal(file, Doc(app).m_project.filename)
        Assert.Same(Ctl(Doc(app), "tabEdit"), Doc(app).m_lastTab)
        ' A new project starts with one page in the pages list.
        Assert.Equal(1, Ctl(app.m_FormToolbarElements, "ListBoxPages").Items.Count)
        ' A bare name makes the project in the working folder.
        Dim folder As String = Environment.CurrentDirectory
        ' The working folder is made inside the project's temporary folder so the second project
        ' is removed with it.
        Dim work As String = Directory.CreateDirectory(Path.Combine(Path.GetDirectoryName(file), "work")).FullName
        ' Changed just for the NewProjectItem_Click call and restored right after, so later code
        ' runs in the original folder.
        Environment.CurrentDirectory = work
        Answer("OK", "Project2")
        Run(app, "NewProjectItem_Click", Nothing, Nothing)
        Environment.CurrentDirectory = folder
        ' "Project2" is resolved against the working folder and gets the .xsc extension.
        Assert.Equal(Path.Combine(work, "Project2.xsc"), Doc(app).m_project.filename)
        Assert.Equal(1, Ctl(app.m_FormToolbarElements, "ListBoxPages").Items.Count)
        app.Close()
    End Sub

    <Fact>
    Public Sub OpenThroughTheDialogAndTheRecentList()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        Dim file As String = NewProject(app)
        Run(app, "CloseItem_Click", Nothing, Nothing)
        ' Closing the only document leaves no MDI child.
        Assert.Empty(app.MdiChildren)
        ' The open dialog's file name box receives the path, then its Open button is pressed.
        Answer("Open", file)
        Run(app, "OpenItem_Click", Nothing, Nothing)
        Assert.Equal(file, Doc(app).m_project.filename)
        Run(app, "CloseItem_Click", Nothing, Nothing)
        Dim recent As BradaFen.Windows.Forms.Bar = Field(app, "FileRecentProjectPopup")
        ' The first entry of the recent-projects popup is the project opened last.
        Run(recent.BarItems(0), "OnClick")
        Assert.Equal(file, Doc(app).m_project.filename)
        app.Close()
    End Sub

    <Fact>
    Public Sub CommandLineAndDroppedProjectsOpen()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        Dim file As String = NewProject(app)
        Run(app, "CloseItem_Click", Nothing, Nothing)
        ' The command line comes as one quoted element.
        app.OpenDocuments(New String() {"""" & file & """"})
        Assert.Equal(file, Doc(app).m_project.filename)
        Run(app, "CloseItem_Click", Nothing, Nothing)
        ' Dragged text offers no drop.
        Dim text As New DragEventArgs(New DataObject(DataFormats.Text, file), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)
        Run(app, "FormApp_DragOver", app, text)
        Assert.Equal(DragDropEffects.None, text.Effect)
        ' The drop holds a .txt file ahead of the project; the assertions that follow expect one
        ' document, the project.
        Dim data As New DataObject(DataFormats.FileDrop, New String() {Path.ChangeExtension(file, ".txt"), file})
        Dim e As New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)
        Run(app, "FormApp_DragOver", app, e)
        Assert.Equal(DragDropEffects.Copy, e.Effect)
        Run(app, "FormApp_DragDrop", app, e)
        Assert.Single(app.MdiChildren)
        Assert.Equal(file, Doc(app).m_project.filename)
        app.Close()
    End Sub

    <Fact>
    Public Sub SaveWritesThePageAndCloseClosesTheProject()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        Dim file As String = NewProject(app)
        ' The second project becomes the active document, so the page read next belongs to it.
        NewProject(app)
        Dim page As String = Doc(app).m_kernel.GetCurrentPageFilename()
        Doc(app).MenuItemAddButton_Click(Nothing, Nothing)
        ' The new button is not in the page file until the project is saved.
        Assert.DoesNotContain("Button1", IO.File.ReadAllText(page))
        Run(app, "SaveItem_Click", Nothing, Nothing)
        Assert.Contains("Button1", IO.File.ReadAllText(page))
        ' Closing the second project leaves the first one active, and the tool lists switch to it.
        Run(app, "CloseItem_Click", Nothing, Nothing)
        ' The lists show the pages and elements of the project left.
        Assert.Equal(file, Doc(app).m_project.filename)
        Assert.Equal(1, Ctl(app.m_FormToolbarElements, "ListBoxPages").Items.Count)
        Assert.Equal("Background", RowNames(Ctl(app.m_FormToolbarElements, "ListBoxObjects")))
        ' The close box on a changed project: Cancel keeps it listed, No closes it and empties the lists.
        Doc(app).MenuItemAddButton_Click(Nothing, Nothing)
        ' Cancel in the close prompt keeps the changed document open with its unsaved Button1
        ' still listed.
        Answer("Cancel")
        Doc(app).Close()
        Assert.Equal("Button1,Background", RowNames(Ctl(app.m_FormToolbarElements, "ListBoxObjects")))
        ' No discards the change and closes the last document, which clears both lists.
        Answer("No")
        Doc(app).Close()
        Assert.Empty(app.MdiChildren)
        Assert.Equal(0, Ctl(app.m_FormToolbarElements, "ListBoxPages").Items.Count)
        Assert.Equal("", RowNames(Ctl(app.m_FormToolbarElements, "ListBoxObjects")))
        app.Close()
    End Sub

    <Fact>
    Public Sub SaveProjectAsOpensTheCopy()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        Dim file As String = NewProject(app)
        Dim copy As String = Path.Combine(Path.GetTempPath(), "lmtest" & Guid.NewGuid().ToString("N"), "Copy.xsc")
        Answer("OK", copy)
        Run(app, "SaveProjectAsItem_Click", Nothing, Nothing)
        ' One child only: the saved copy takes the place of the original document instead of
        ' opening alongside it.
        Assert.Single(app.MdiChildren)
        Assert.Equal(copy, Doc(app).m_project.filename)
        Assert.True(IO.File.Exists(copy))
        app.Close()
    End Sub

    <Fact>
    Public Sub ExitSavesLayoutAndBoundsForTheNextStart()
        ' In the outer domain this runs the test in one domain and then
        ' NextStartRestoresLayoutAndBounds in another; inside "program" Isolated returns False and
        ' AndAlso skips the second call. The settings saved on exit stay in the registry, which
        ' both domains share.
        If Isolated() AndAlso Isolated(NameOf(NextStartRestoresLayoutAndBounds)) Then Return
        Dim app As FormApp = StartApp()
        ' After the registry reset the Toolbar starts hidden.
        Assert.False(CType(Field(app, "Toolbar"), BradaFen.Windows.Forms.Bar).Visible)
        CType(Field(app, "Toolbar"), BradaFen.Windows.Forms.Bar).Visible = True
        app.Bounds = New Rectangle(30, 40, 700, 500)
        ' Exit is expected to save the toolbar layout and the window bounds before disposing the
        ' form.
        Run(app, "ExitItem_Click", Nothing, Nothing)
        Assert.True(app.IsDisposed)
    End Sub

    ''' <summary>
    ''' Not a Fact: it is run only through the isolated call in
    ''' ExitSavesLayoutAndBoundsForTheNextStart, after that test exits.
    ''' </summary>
    Public Sub NextStartRestoresLayoutAndBounds()
        ' False keeps the registry settings saved by the preceding exit.
        Dim app As FormApp = StartApp(False)
        Assert.True(CType(Field(app, "Toolbar"), BradaFen.Windows.Forms.Bar).Visible)
        Assert.Equal(New Rectangle(30, 40, 700, 500), app.Bounds)
        app.Close()
    End Sub

    <Fact>
    Public Sub EditAndPlayTabs()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        NewProject(app)
        Dim d As FormDocument = Doc(app)
        ' Choosing the Play tab raises the tab control's own selection change, which the document
        ' handles.
        Ctl(d, "tabControl1").SelectedTab = Ctl(d, "tabPlay")
        Assert.Same(Ctl(d, "tabPlay"), d.m_lastTab)
        Assert.Same(Ctl(d, "tabPlay"), Ctl(d, "panelPlay").Parent)
        ' In Play the elements window disables PanelBack and empties the pages list; returning to
        ' Edit restores both and moves panelPlay back.
        Assert.False(Ctl(app.m_FormToolbarElements, "PanelBack").Enabled)
        Assert.Equal(0, Ctl(app.m_FormToolbarElements, "ListBoxPages").Items.Count)
        Ctl(d, "tabControl1").SelectedTab = Ctl(d, "tabEdit")
        Assert.Same(Ctl(d, "tabEdit"), Ctl(d, "panelPlay").Parent)
        Assert.True(Ctl(app.m_FormToolbarElements, "PanelBack").Enabled)
        Assert.Equal(1, Ctl(app.m_FormToolbarElements, "ListBoxPages").Items.Count)
        app.Close()
    End Sub

    <Fact>
    Public Sub PagesListLoadsTheClickedPageAndDrawsItsThumbnail()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        NewProject(app)
        Dim tools As FormToolObjects = app.m_FormToolbarElements
        Dim page1 As String = Doc(app).m_kernel.GetCurrentPageFilename()
        Dim page2 As String = Path.Combine(Path.GetDirectoryName(page1), "page2.pag")
        ' A copy of the first page gives the project a second page for the list to load.
        IO.File.Copy(page1, page2)
        tools.LoadPagesList()
        ' The row is selected through its item, the full path of the page.
        Ctl(tools, "ListBoxPages").SelectedItem = page2
        ' The handler loads the selected page into the engine on mouse up.
        Run(tools, "ListBoxPages_MouseUp", Ctl(tools, "ListBoxPages"), New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Assert.Equal(page2, Doc(app).m_kernel.GetCurrentPageFilename())
        Using bmp As New Bitmap(200, 50), g As Graphics = Graphics.FromImage(bmp)
            ' Row 0 is drawn into a 200 by 50 bitmap with Magenta as background; the pixel at (10,
            ' 10) must be covered by the drawing, while (190, 5) must hold the background.
            Run(tools, "ListBoxPages_DrawItem", Ctl(tools, "ListBoxPages"), New DrawItemEventArgs(g, tools.Font, New Rectangle(0, 0, 200, 50), 0, DrawItemState.None, Color.Black, Color.Magenta))
            Assert.NotEqual(Color.Magenta.ToArgb(), bmp.GetPixel(10, 10).ToArgb())
            Assert.Equal(Color.Magenta.ToArgb(), bmp.GetPixel(190, 5).ToArgb())
        End Using
        app.Close()
    End Sub

    <Fact>
    Public Sub ObjectsListFollowsAndSetsTheSelectionVisibilityAndOrder()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        NewProject(app)
        Dim d As FormDocument = Doc(app)
        Dim list As LMWebCreatorKernelRes5.LMCheckedListBox = Ctl(app.m_FormToolbarElements, "ListBoxObjects")
        ' Shows the second tab of the elements window before any element is added.
        Ctl(app.m_FormToolbarElements, "TabControl1").SelectedIndex = 1
        d.MenuItemAddButton_Click(Nothing, Nothing)
        d.MenuItemAddText_Click(Nothing, Nothing)
        ' The newest element is listed first and Background last.
        Assert.Equal("Text1,Button1,Background", RowNames(list))
        ' The engine's selection reaches the list through its event.
        d.m_kernel.SelectAllClick()
        ' Select All in the engine marks rows 0 and 1, Text1 and Button1, and leaves Background
        ' unselected.
        Assert.Equal({0, 1}, list.SelectedIndices.Cast(Of Integer)().ToArray())
        ' A row picked in the list selects the element.
        list.ClearSelected()
        list.SetSelected(1, True)
        Assert.Equal(1, d.m_kernel.GetNSelect())
        ' Up moves the selected Button1 above Text1, and Down returns it.
        Run(app.m_FormToolbarElements, "ButUp_Click", Nothing, Nothing)
        Assert.Equal("Button1,Text1,Background", RowNames(list))
        Run(app.m_FormToolbarElements, "ButDown_Click", Nothing, Nothing)
        Assert.Equal("Text1,Button1,Background", RowNames(list))
        ' A press two pixels from the left edge, one row down, falls on Button1's row; the engine
        ' then reports Button1's state as 0 and the others as 1.
        Run(list, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 2, list.ItemHeight + 2, 0))
        Dim names() As String = Nothing, states() As Integer = Nothing, images() As Integer = Nothing
        ' The engine lists elements in the reverse of the list box order, Background first.
        d.m_kernel.GetListObjectNameFull(names, states, images, 16, 16)
        Assert.Equal({"Background", "Button1", "Text1"}, names)
        Assert.Equal({1, 0, 1}, states)
        ' The elements changed, so closing asks to save; No closes without saving.
        Answer("No")
        app.Close()
    End Sub

    <Fact>
    Public Sub WindowMenuArrangesAndListsTheDocuments()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        NewProject(app)
        NewProject(app)
        Dim first As Form = app.MdiChildren(0), second As Form = app.MdiChildren(1)
        ' Cascade offsets the windows, so their positions differ.
        Run(app, "WindowCascadeItem_Click", Nothing, Nothing)
        Assert.NotEqual(first.Location, second.Location)
        Run(app, "WindowHorizontalItem_Click", Nothing, Nothing)
        Assert.Equal(first.Left, second.Left)
        Assert.NotEqual(first.Top, second.Top)
        Run(app, "WindowVerticalItem_Click", Nothing, Nothing)
        Assert.Equal(first.Top, second.Top)
        Assert.NotEqual(first.Left, second.Left)
        first.WindowState = FormWindowState.Minimized
        second.WindowState = FormWindowState.Minimized
        Run(app, "WindowArrangeIconesItem_Click", Nothing, Nothing)
        Assert.Equal(first.Top, second.Top)
        ' The sixth main-menu entry is the Window menu, and its second item holds the document
        ' list.
        Dim window As BradaFen.Windows.Forms.Bar = CType(Field(app, "MainMenu"), BradaFen.Windows.Forms.Bar).BarItems(5)
        Dim list As BradaFen.Windows.Forms.Bar = window.BarItems(1)
        ' Rebuilding the list gives one entry per open document, first document first.
        Run(list, "OnListItemControls")
        Assert.Equal(2, list.BarItems.Count)
        Run(list.BarItems(0), "OnClick")
        Assert.Same(first, app.ActiveMdiChild)
        app.Close()
    End Sub

    <Fact>
    Public Sub OpenDocumentsTakesXscNamesStripsQuotesAndBringsAnOpenProjectForward()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        Dim file As String = NewProject(app)
        NewProject(app)
        ' The .txt name and the name without an extension are passed over; the quoted path matches
        ' the first project, which is brought forward instead of opened again.
        app.OpenDocuments(New String() {Path.ChangeExtension(file, ".txt"), Path.ChangeExtension(file, Nothing), """" & file & """"})
        Assert.Equal(2, app.MdiChildren.Length)
        Assert.Equal(file, Doc(app).m_project.filename)
        app.Close()
    End Sub

    <Fact>
    Public Sub RecentListIsCappedByTheHistoryLimit()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        Dim recent As BradaFen.Windows.Forms.Bar = Field(app, "FileRecentProjectPopup")
        ' On a fresh start the popup holds a single placeholder entry with the RES_EMPTYRECENT
        ' text.
        Assert.Equal(app.m_ResMan.GetString("RES_EMPTYRECENT"), recent.BarItems(0).Label)
        ' With a limit of 2, three new projects leave two entries, the newest first.
        CType(Field(app, "m_preference"), LMHypAppWRP5.CLMPreference).HistoryElement = 2
        NewProject(app)
        NewProject(app)
        Dim last As String = NewProject(app)
        Assert.Equal(2, recent.BarItems.Count)
        Assert.Equal(last, Field(recent.BarItems(0), "m_Filename"))
        app.Close()
    End Sub
End Class
