''' <summary>
''' Drives the main window through its menu and toolbar commands, one test per group of commands,
''' each returning at once when Isolated() is true. Each test starts the program, usually makes a
''' new project, clicks bar items found by field name, and answers the modal dialogs these open.
''' Since a dialog blocks the click that opens it, answers are queued with Answer or OnModal before
''' the click. Results are read back from the saved page or project file, the elements list (top row
''' first), pixels of the rendered page, the registry, or a log written by shell scripts that stand
''' in for browsers. Each test closes the program itself at its end.
''' </summary>
Public Class AppCommandTests
    Inherits AppTests

    ' Clicks a command of the menus and toolbars; the library binds the program's handlers on idle.
    Private Shared Sub Click(ByVal app As FormApp, ByVal item As String)
        Application.RaiseIdle(EventArgs.Empty)
        ' The click runs the command as the menu would, so any dialog it opens must already have
        ' an answer queued.
        CType(Field(app, item), BradaFen.Windows.Forms.BarItem).FireClick()
    End Sub

    Private Shared Function Disabled(ByVal app As FormApp, ByVal item As String) As Boolean
        ' UpdateMenu runs first, so Disabled reflects the current selection and clipboard rather
        ' than the last refresh.
        Run(app, "UpdateMenu")
        Return CType(Field(app, item), BradaFen.Windows.Forms.BarItem).Disabled
    End Function

    Private Shared Function Res(ByVal app As FormApp, ByVal key As String) As String
        ' Messages are compared with the program's resource strings, not with literals.
        Return app.m_ResMan.GetString(key)
    End Function

    Private Shared Function Page(ByVal app As FormApp) As String
        Return Doc(app).m_kernel.GetCurrentPageFilename()
    End Function

    ' The objects list of the elements window, top element first.
    Private Shared Function Rows(ByVal app As FormApp) As LMWebCreatorKernelRes5.LMCheckedListBox
        ' The elements window is switched to its second tab before the list is handed back.
        Ctl(app.m_FormToolbarElements, "TabControl1").SelectedIndex = 1
        Return Ctl(app.m_FormToolbarElements, "ListBoxObjects")
    End Function

    ' Saves the page and reads an element's "x,y,w,h" from it.
    Private Shared Function Box(ByVal app As FormApp, ByVal name As String) As String
        ' The page is saved first, so the file holds the element's current box.
        Click(app, "SaveItem")
        Dim lines() As String = File.ReadAllLines(Page(app))
        ' The four lines after "ObjectName=name" are key=value pairs whose values are joined:
        ' values 270, 225, 100 and 30 give "270,225,100,30"; with no such name, IndexOf gives -1
        ' and the first four lines of the file are read.
        Return String.Join(",", lines.Skip(Array.IndexOf(lines, "ObjectName=" & name) + 1).Take(4).Select(Function(l) l.Split("="c)(1)))
    End Function

    Private Shared Function Pixel(ByVal app As FormApp, ByVal x As Integer, ByVal y As Integer) As Integer
        Dim panel As Panel = Ctl(Doc(app), "panelPlay")
        Using bmp As New Bitmap(panel.Width, panel.Height)
            ' The panel is rendered into a bitmap of its own size; GetPixel throws for a point
            ' outside it.
            panel.DrawToBitmap(bmp, panel.ClientRectangle)
            Return bmp.GetPixel(x, y).ToArgb()
        End Using
    End Function

    ' A shell script that notes its name and first argument in the log beside it.
    Private Shared Function Script(ByVal dir As String, ByVal name As String) As String
        Dim file As String = Path.Combine(dir, name)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        ' The script appends "name argument" to the log beside it: "ie" run with a page path logs
        ' "ie /path/page1.html".
        IO.File.WriteAllText(file, "#!/bin/sh" & vbLf & "echo ""$(basename $0) $1"" >> """ & Path.Combine(dir, "log") & """" & vbLf)
        ' The program starts the script as a process, so it must be executable; the wait ensures
        ' it is before its path is returned.
        Process.Start("chmod", "+x """ & file & """").WaitForExit()
        Return file
    End Function

    ' The lines of the scripts' log, once the count expected is there.
    Private Shared Function Logged(ByVal dir As String, ByVal count As Integer) As String()
        Dim log As String = Path.Combine(dir, "log"), limit As Date = Now.AddSeconds(10)
        ' The scripts run as separate processes, so the log is polled every 50 ms for up to 10
        ' seconds; after that it is read anyway, and a log that was never made throws
        ' FileNotFoundException.
        Do Until (File.Exists(log) AndAlso File.ReadAllLines(log).Length >= count) OrElse Now > limit
            Threading.Thread.Sleep(50)
        Loop
        Return File.ReadAllLines(log)
    End Function

    ' Presses OK in the next dialog with the box cleared, then, with the box as it was, acts on
    ' the dialog if it is still up.
    Private Shared Sub OkOnCleared(ByVal box As String, ByVal act As Action(Of Form))
        OnModal(Sub(f)
                    Dim kept As String = Ctl(f, box).Text
                    Ctl(f, box).Text = ""
                    Try
                        ' A click with the box cleared is expected to be refused with the dialog
                        ' still up; any exception it raises is swallowed so the restore below
                        ' still runs.
                        Ctl(f, "ButOk").PerformClick()
                    Catch
                    End Try
                    Ctl(f, box).Text = kept
                    OnModal(act)
                End Sub)
    End Sub

    Private Shared Function TempDir() As String
        ' A GUID in "N" form, 32 hex digits, gives each call a folder of its own.
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "lmtest" & Guid.NewGuid().ToString("N"))).FullName
    End Function

    <Fact>
    Public Sub NewPageNeedsExactlyOneSelectedElement()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        NewProject(app)
        Click(app, "InsertTextItem")
        ' Clearing the selection after the insert leaves nothing selected, so Cut must be
        ' disabled.
        Doc(app).m_kernel.UnSelectAll()
        Assert.True(Disabled(app, "CutItem"))
        ' The refusal comes as a message box; the OK queued here closes it and Message keeps its
        ' text.
        Answer("OK")
        Click(app, "NewPagesItem")
        Assert.Equal(Res(app, "RES_ERR_SELECT_ONE_OBJECT"), Message)
        Click(app, "InsertButtonItem")
        Click(app, "SelectAllItem")
        Answer("OK")
        Click(app, "NewPagesItem")
        Assert.Equal(Res(app, "RES_ERR_SELECT_ONLY_ONE_OBJECT"), Message)
        ' Neither refused command added a page.
        Assert.Equal(1, Ctl(app.m_FormToolbarElements, "ListBoxPages").Items.Count)
        Rows(app).ClearSelected()
        ' Exactly one row selected: the command is now allowed, and Cut is enabled.
        Rows(app).SetSelected(0, True)
        Assert.False(Disabled(app, "CutItem"))
        Click(app, "NewPagesItem")
        Assert.Equal(2, Ctl(app.m_FormToolbarElements, "ListBoxPages").Items.Count)
        Click(app, "SaveItem")
        ' The new page is linked through the selected element's branch.
        Assert.Contains("Branch0=page2.pag", File.ReadAllText(Page(app)))
        app.Close()
    End Sub

    <Fact>
    Public Sub ProjectPropertiesOkSavesTheProject()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        Dim file As String = NewProject(app)
        Dim page2 As String = Path.Combine(Path.GetDirectoryName(file), "page2.pag"), fromFile As String = Nothing
        ' A copy of the current page gives the first-page box an existing file to point to.
        IO.File.Copy(Page(app), page2)
        Dim wav As String = Path.Combine(Path.GetDirectoryName(file), "bell.wav")
        IO.File.WriteAllBytes(wav, New Byte(63) {})
        Dim edit As Action(Of Form) = Sub(f)
                    Ctl(f, "TextW").Text = "320"
                    Ctl(f, "TextFirstPage").Text = page2
                    Ctl(f, "TextDescription").Text = "A site"
                    ' The open dialog behind ButSoundFile is answered with this path, which should
                    ' land in TextSoundName.
                    Answer("Open", wav)
                    Ctl(f, "ButSoundFile").PerformClick()
                    fromFile = Ctl(f, "TextSoundName").Text
                    ' The library choice replaces the file chosen before, so this path is the one
                    ' saved.
                    Answer("OK", "/lib/tune.wav")
                    Ctl(f, "ButLibSoundFile").PerformClick()
                    ' This OK answers the message that the first page changed, shown when the
                    ' dialog's OK is pressed.
                    Answer("OK")
                    Ctl(f, "ButOk").PerformClick()
                End Sub
        ' OK on a cleared width keeps the dialog open for the edits.
        OkOnCleared("TextW", edit)
        Click(app, "ProjectPropertiesItem")
        Assert.Equal(wav, fromFile)
        Assert.Equal(Res(app, "RES_FIRST_PAGE_CHANGED"), Message)
        Dim saved As String = IO.File.ReadAllText(file)
        Assert.Contains("FirstPage=page2.pag", saved)
        Assert.Contains("Sound=/lib/tune.wav", saved)
        Assert.Contains("Width=320", saved)
        Assert.Contains("Description=A site", saved)
        ' 324 is the width 320 typed in the dialog plus 4.
        Assert.Equal(324, Ctl(Doc(app), "panelPlay").Width)
        app.Close()
    End Sub

    <Fact>
    Public Sub PreferencesOkSavesAndAppliesToOpenDocuments()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        NewProject(app)
        Dim shown As String = Nothing
        Dim edit As Action(Of Form) = Sub(f)
                    shown = Ctl(f, "TextGridW").Text
                    Ctl(f, "CheckGridVisible").Checked = True
                    Ctl(f, "TextGridW").Text = "1"
                    Ctl(f, "PanelGridColor").BackColor = Color.Red
                    Ctl(f, "TextIE").Text = "/usr/bin/browser"
                    Ctl(f, "NumericUpDownUsedFile").Text = "2"
                    Ctl(f, "CheckAutomticSave").Checked = True
                    Ctl(f, "NumericUpDownCompression").Text = "70"
                    Ctl(f, "ButOk").PerformClick()
                End Sub
        ' OK on a cleared grid size keeps the dialog open for the edits.
        OkOnCleared("TextGridH", edit)
        Click(app, "PreferencesItem")
        ' "10" is the grid width the dialog showed before any edit.
        Assert.Equal("10", shown)
        Using k As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\WebCreator\5.0")
            ' GridColorR 255 is the red of Color.Red; HistoryElement and Compression take the 2
            ' and 70 typed in.
            Assert.Equal({1, 2, 255, 2, 70}, {"GridVisible", "GridW", "GridColorR", "HistoryElement", "Compression"}.Select(Function(n) CInt(k.GetValue(n))))
            Assert.NotEqual(0, k.GetValue("AutoSave"))
            Assert.Equal("/usr/bin/browser", k.GetValue("InternetExplorer"))
        End Using
        ' The grid, 2 pixels wide, is drawn in red on the open page.
        Assert.Equal(Color.Red.ToArgb(), Pixel(app, 2, 5))
        app.Close()
    End Sub

    <Fact>
    Public Sub DistributeIsRefusedToTheDemo()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        NewProject(app)
        Answer("OK")
        Click(app, "DistributeItem")
        Assert.Equal(Res(app, "RES_OPTION_NOT_AVAILABLE"), Message)
        app.Close()
    End Sub

    <Fact>
    Public Sub PrintWritesThePageWhereThereIsNoPrinter()
        If Isolated() Then Return
        ' No print server is reached from a test.
        Environment.SetEnvironmentVariable("CUPS_SERVER", "/nonexistent/cups.sock")
        Dim app As FormApp = StartApp()
        NewProject(app)
        Click(app, "PrintItem")
        ' The image is written beside the page: "dir/page1.pag" gives "dir/page1.print.png".
        Assert.True(File.Exists(Path.ChangeExtension(Page(app), ".print.png")))
        app.Close()
    End Sub

    <Fact>
    Public Sub UndoCutCopyPasteDeleteAndSelectAll()
        If Isolated() Then Return
        ' Cleared first, so Paste starts disabled whatever an earlier test left on the clipboard.
        Clipboard.Clear()
        Dim app As FormApp = StartApp()
        NewProject(app)
        Dim list As LMWebCreatorKernelRes5.LMCheckedListBox = Rows(app)
        Assert.True(Disabled(app, "PasteItem"))
        Click(app, "InsertButtonItem")
        Click(app, "CopyItem")
        Assert.False(Disabled(app, "PasteItem"))
        Click(app, "PasteItem")
        ' The pasted copy becomes Button2 at the top of the list.
        Assert.Equal("Button2,Button1,Background", RowNames(list))
        Click(app, "CutItem")
        Assert.Equal("Button1,Background", RowNames(list))
        Click(app, "UndoItem")
        Assert.Equal("Button2,Button1,Background", RowNames(list))
        Click(app, "SelectAllItem")
        ' Select All takes the two buttons, rows 0 and 1, and leaves Background at row 2 out.
        Assert.Equal({0, 1}, list.SelectedIndices.Cast(Of Integer)().ToArray())
        Click(app, "DeleteItem")
        Assert.Equal("Background", RowNames(list))
        ' Files on the clipboard are pasted as they would be dropped.
        Dim png As String = Path.Combine(Path.GetDirectoryName(Page(app)), "logo.png")
        Using bmp As New Bitmap(8, 8)
            bmp.Save(png)
        End Using
        Clipboard.SetDataObject(New DataObject(DataFormats.FileDrop, New String() {png}))
        Click(app, "PasteItem")
        ' The dropped picture becomes Image1.
        Assert.Equal("Image1,Background", RowNames(list))
        ' What a window of this domain holds on the clipboard is not left to the next test to ask for.
        Clipboard.Clear()
        ' This No answers the save question raised at close.
        Answer("No")
        app.Close()
    End Sub

    <Fact>
    Public Sub LinkAndPageProperties()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        NewProject(app)
        Click(app, "InsertButtonItem")
        ' The link dialog takes the page name; the page properties dialog then takes the title,
        ' which shows in the document's caption.
        Answer("OK", "page1.pag")
        Click(app, "LinkItem")
        Answer("OK", "Welcome")
        Click(app, "PagePropertiesItem")
        Assert.EndsWith("(Welcome)", Doc(app).Text)
        Click(app, "SaveItem")
        Assert.Contains("Branch0=page1.pag", File.ReadAllText(Page(app)))
        app.Close()
    End Sub

    <Fact>
    Public Sub InsertAddsEachElementAndOpensTheDialogsThroughTheEngine()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        NewProject(app)
        Click(app, "InsertButtonItem")
        Click(app, "InsertImageItem")
        Click(app, "InsertTextItem")
        For Each item As String In {"InsertAnimationItem", "InsertSoundItem", "InsertCounterItem"}
            ' The first three inserts open no dialog; each of these three opens one, closed with
            ' its OK.
            Answer("ButOk")
            Click(app, item)
        Next
        ' The newest element is at the top of the list.
        Assert.Equal("Counter1,Sound1,Animation1,Text1,Image1,Button1,Background", RowNames(Rows(app)))
        ' Element properties opens the selected element's own dialog.
        Answered = Nothing
        Answer("ButOk")
        Click(app, "ElementsPropertiesItem")
        Assert.EndsWith("(Counter1)", Answered)
        ' Cancel after a rename gives the page back with the element still selected.
        OnModal(Sub(f)
                    f.Controls.Find("txtName", True)(0).Text = "Visits"
                    CType(f.Controls.Find("ButCancel", True)(0), Button).PerformClick()
                End Sub)
        Click(app, "ElementsPropertiesItem")
        ' After Cancel one element is still selected, and its name is back to Counter1.
        Assert.Equal(1, Doc(app).m_kernel.GetNSelect())
        Assert.Equal("Counter1", RowNames(Rows(app)).Split(","c)(0))
        Answer("No")
        app.Close()
    End Sub

    <Fact>
    Public Sub FormatOrdersAlignsAndEnlarges()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        NewProject(app)
        Dim list As LMWebCreatorKernelRes5.LMCheckedListBox = Rows(app)
        Click(app, "InsertButtonItem")
        Click(app, "InsertTextItem")
        Click(app, "SendToBackItem")
        ' Send to Back puts the selected Text1 under Button1 but keeps it above Background.
        Assert.Equal("Button1,Text1,Background", RowNames(list))
        Click(app, "BringToFrontItem")
        Assert.Equal("Text1,Button1,Background", RowNames(list))
        Dim check As Action(Of String, String) = Sub(item, expected)
                                                     Click(app, item)
                                                     Assert.Equal(expected, Box(app, "Button1"))
                                                 End Sub
        ' Two elements align on the outer edges of the pair: the text is 240,220,160,40.
        Click(app, "SelectAllItem")
        ' Button1 starts at 270,225,100,30: left x = min(270, 240) = 240; top y = min(225, 220) =
        ' 220; right x = max(370, 400) - 100 = 300; bottom y = max(250, 260) - 30 = 230.
        check("AlignLeftItem", "240,225,100,30")
        check("AlignTopItem", "240,220,100,30")
        check("AlignRightItem", "300,220,100,30")
        check("AlignBottomItem", "300,230,100,30")
        ' One element is enlarged up to the page's edges.
        list.ClearSelected()
        ' Row 1 is Button1, since Text1 was brought to the top; on a 640 by 480 page, left gives x
        ' 0 and w 300 + 100 = 400, top gives y 0 and h 230 + 30 = 260, right gives w 640, and
        ' bottom gives h 480.
        list.SetSelected(1, True)
        check("EnlargeLeftItem", "0,230,400,30")
        check("EnlargeTopItem", "0,0,400,260")
        check("EnlargeRightItem", "0,0,640,260")
        check("EnlargeBottomItem", "0,0,640,480")
        app.Close()
    End Sub

    <Fact>
    Public Sub BackHomeRefreshAndAutoLink()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        NewProject(app)
        Dim home As String = Page(app)
        Click(app, "InsertButtonItem")
        Click(app, "NewPagesItem")
        Click(app, "SaveItem")
        ' In the play tab a click on the button follows its link, unless auto-link is disabled.
        Dim press As Action = Sub() Run(Ctl(Doc(app), "panelPlay"), "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 300, 240, 0))
        ' The first click turns auto-link off; the one before the second press turns it back on.
        Click(app, "DisableAutoLinkItem")
        Click(app, "HomeItem")
        ' Home also switches the document to its play tab.
        Assert.Same(Ctl(Doc(app), "tabPlay"), Doc(app).m_lastTab)
        press()
        Assert.Equal(home, Page(app))
        Click(app, "DisableAutoLinkItem")
        press()
        Assert.EndsWith("page2.pag", Page(app))
        Click(app, "BackItem")
        Assert.Equal(home, Page(app))
        press()
        Click(app, "HomeItem")
        Assert.Equal(home, Page(app))
        Click(app, "RefreshItem")
        Assert.Equal(home, Page(app))
        app.Close()
    End Sub

    <Fact>
    Public Sub ViewInEachBrowserOfThePreferences()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        NewProject(app)
        Dim dir As String = TempDir(), prefs As LMHypAppWRP5.CLMPreference = Field(app, "m_preference")
        prefs.InternetExplorer = Script(dir, "ie")
        prefs.Netscape = Script(dir, "netscape4")
        prefs.Netscape6andMore = Script(dir, "netscape6")
        Click(app, "ViewInIEItem")
        Click(app, "ViewInNetscape4Item")
        Click(app, "ViewInNetscape6Item")
        Dim lines() As String = Logged(dir, 3)
        ' The three browsers may log in any order, so names are sorted before the check.
        Assert.Equal({"ie", "netscape4", "netscape6"}, lines.Select(Function(l) l.Split(" "c)(0)).OrderBy(Function(n) n))
        Assert.All(lines, Sub(l) Assert.EndsWith("page1.html", l))
        app.Close()
    End Sub

    <Fact>
    Public Sub ElementsWindowGridAndEffects()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        NewProject(app)
        Click(app, "ShowToolbarElementsItem")
        Assert.False(app.m_FormToolbarElements.Visible)
        Click(app, "ShowToolbarElementsItem")
        Assert.True(app.m_FormToolbarElements.Visible)
        Click(app, "InsertButtonItem")
        ' The button at 270,225 (100 by 30) casts a shadow 3 pixels down and right.
        Assert.Equal(Color.Gainsboro.ToArgb(), Pixel(app, 372, 257))
        Click(app, "DisableEffectsItem")
        Assert.Equal(Color.White.ToArgb(), Pixel(app, 372, 257))
        Click(app, "ShowGridItem")
        Assert.Equal(Color.Silver.ToArgb(), Pixel(app, 10, 5))
        ' With the grid active an arrow key moves the element by a grid step.
        Click(app, "ActiveGridItem")
        Run(Doc(app), "FormDocument_KeyUp", Doc(app), New KeyEventArgs(Keys.Right))
        ' One grid step of 10 takes x from 270 to 280.
        Assert.Equal("280,225,100,30", Box(app, "Button1"))
        app.Close()
    End Sub

    <Fact>
    Public Sub FaqAndUpdatesBringTheirAddressesToTheBrowser()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        Dim dir As String = TempDir()
        ' The program hands addresses to the program named in BROWSER; the variable is cleared
        ' once both commands have run.
        Environment.SetEnvironmentVariable("BROWSER", Script(dir, "browser"))
        Click(app, "FAQItem")
        Click(app, "CheckForUpdatesItem")
        Environment.SetEnvironmentVariable("BROWSER", Nothing)
        Assert.Equal({"browser " & Res(app, "RES_URLFAQ"), "browser " & Res(app, "RES_URLUPDATES")}, Logged(dir, 2).OrderBy(Function(l) l))
        Assert.False(app.IsDisposed)
        app.Close()
    End Sub

    <Fact>
    Public Sub DocumentPassesKeysToTheEngineAndTakesDroppedFiles()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        NewProject(app)
        Dim d As FormDocument = Doc(app)
        Click(app, "InsertButtonItem")
        Run(d, "FormDocument_KeyUp", d, New KeyEventArgs(Keys.Right))
        Run(d, "FormDocument_KeyUp", d, New KeyEventArgs(Keys.Down))
        Run(d, "FormDocument_KeyUp", d, New KeyEventArgs(Keys.Right Or Keys.Shift))
        ' Right moves x by 1, Down moves y by 1, and Shift+Right widens w by 1: 270,225,100,30
        ' becomes 271,226,101,30.
        Assert.Equal("271,226,101,30", Box(app, "Button1"))
        Run(d, "FormDocument_KeyUp", d, New KeyEventArgs(Keys.Delete))
        Assert.Equal("Background", RowNames(Rows(app)))
        Dim txt As String = Path.Combine(Path.GetDirectoryName(Page(app)), "note.txt")
        File.WriteAllText(txt, "Hello")
        Dim e As New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {txt}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)
        Run(d, "panelPlay_DragOver", d, e)
        ' DragOver accepts the file drop with Copy, the only effect the drag allows.
        Assert.Equal(DragDropEffects.Copy, e.Effect)
        Run(d, "panelPlay_DragDrop", d, e)
        ' The dropped text file becomes Text1.
        Assert.Equal("Text1,Background", RowNames(Rows(app)))
        Answer("No")
        app.Close()
    End Sub

    <Fact>
    Public Sub KeysTypedOnAPagePassTheContextMenuBy()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        NewProject(app)
        ' Alt+Down, Down, Right, as the page's focused tabs hand them up to the main window.
        Dim tabs As Control = Ctl(Doc(app), "tabControl1")
        For Each key As Keys In {Keys.Alt Or Keys.Down, Keys.Down, Keys.Right}
            ' Each key is sent as WM_SYSKEYDOWN (&H104) when Alt is held and as WM_KEYDOWN (&H100)
            ' otherwise, with the key code, stripped of modifiers, as wParam.
            Run(tabs, "ProcessCmdKey", Windows.Forms.Message.Create(tabs.Handle, If(key.HasFlag(Keys.Alt), &H104, &H100), New IntPtr(CInt(key And Keys.KeyCode)), IntPtr.Zero), key)
        Next
        Assert.Same(Ctl(app, "ContextMenuApp"), app.ContextMenu)
        app.Close()
    End Sub

    <Fact>
    Public Sub IsSaveIsAskedOnceAndCancelStopsCloseAndExit()
        If Isolated() Then Return
        Dim app As FormApp = StartApp()
        NewProject(app)
        Click(app, "InsertButtonItem")
        ' Cancel on the save question keeps the document open.
        Answer("Cancel")
        Click(app, "CloseItem")
        Assert.Single(app.MdiChildren)
        Answer("Cancel")
        Click(app, "ExitItem")
        Assert.False(app.IsDisposed)
        ' The title-bar close, cancelled by the document, leaves the program and its menus in use.
        Answer("Cancel")
        app.Close()
        Assert.False(app.IsDisposed)
        Run(app, "UpdateMenu")
        ' No answers for the document's own close too: a second question would cancel it.
        Answer("No")
        Answer("Cancel")
        Click(app, "CloseItem")
        ' No discards the changes, so the document closes without saving.
        Assert.Empty(app.MdiChildren)
        app.Close()
    End Sub
End Class
