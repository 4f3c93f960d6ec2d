' The dialogs are driven through the open forms, which every test class shares.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class PluginTests
    ''' <summary>
    ''' Set by the timer callback, since an exception raised in a tick would not reach the test;
    ''' Execute rethrows it once the plugin call returns.
    ''' </summary>
    Private Shared failure As Exception

    ' Runs act on the newest modal form (of that name, when given) once it is up.
    Private Shared Sub OnDialog(ByVal name As String, ByVal act As Action(Of Form))
        ' Same polling as AppTests.OnModal, every 50 ms, but without raising activation.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   ' A name restricts the match to a form with that Name, for
                                   ' example "LMAsk" for a prompt opened from inside the dialog.
                                   Dim f As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(o) o.Modal AndAlso (name Is Nothing OrElse o.Name = name))
                                   If f Is Nothing Then Return
                                   ' Disposed before acting, so each OnDialog handles one window.
                                   timer.Dispose()
                                   Try
                                       act(f)
                                   Catch ex As Exception
                                       failure = ex
                                       ' Closing the form ends the plugin's modal call, so Execute
                                       ' can return and rethrow the failure.
                                       f.Close()
                                   End Try
                               End Sub
        timer.Start()
    End Sub

    Private Shared Function Execute(ByVal plugin As Object, ByVal element As Object, ByVal act As Action(Of Form)) As Boolean
        ' Cleared first so a failure from an earlier dialog is not thrown again.
        failure = Nothing
        OnDialog(Nothing, act)
        ' The plugin is typed Object, so Execute is called late bound; its Boolean is the
        ' function's result, True after OK and False after Cancel in these tests.
        Execute = plugin.Execute(element, "en-US")
        If failure IsNot Nothing Then Throw failure
    End Function

    ' The element as the engine inserts it: its dialog opens and is closed with OK.
    Private Shared Function NewElement(ByVal kernel As CLMKernel, ByVal code As String, ByVal field As Func(Of Form, Object)) As Object
        ' Stays Nothing if no dialog opens while AddObject runs.
        Dim element As Object = Nothing
        OnDialog(Nothing, Sub(f)
                              ' The element is read from the form before OK closes it.
                              element = field(f)
                              Click(f, "ButOk")
                          End Sub)
        ' Adding an element by its code opens that element's properties dialog, which the handler
        ' above closes with OK.
        kernel.AddObject(code)
        Return element
    End Function

    ' A kernel whose library folder holds the given files, 2 KB each.
    Private Shared Function KernelWithLibrary(ByVal ParamArray files() As String) As CLMKernel
        ' A random folder per call keeps library files of different tests apart.
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(dir, "Librairies"))
        For Each f As String In files
            ' New Byte(2047) holds 2048 bytes, which the dialogs show as "2 KB".
            File.WriteAllBytes(Path.Combine(dir, "Librairies", f), New Byte(2047) {})
        Next
        Dim libs As New CLMLibrairies, kernel As New CLMKernel
        ' The program path given lies in the same temporary folder as the library folder created
        ' above.
        libs.LoadLibrairies(Path.Combine(dir, "LMWebCreator.exe"), "Software\LMWebCreatorTests")
        libs.InitLibrairiesToKernel(Nothing, kernel)
        Return kernel
    End Function

    Private Shared Function Child(ByVal parent As Control, ByVal name As String) As Control
        ' Searches all descendants; a missing name fails with an index error.
        Return parent.Controls.Find(name, True)(0)
    End Function

    Private Shared Sub Click(ByVal parent As Control, ByVal name As String)
        CType(Child(parent, name), Button).PerformClick()
    End Sub

    Private Shared Sub Check(ByVal f As Form, ByVal name As String, ByVal value As Boolean)
        CType(Child(f, name), CheckBox).Checked = value
    End Sub

    Private Shared Sub ShowTab(ByVal f As Form, ByVal name As String)
        CType(Child(f, "TabControl1"), TabControl).SelectedTab = CType(Child(f, name), TabPage)
    End Sub

    Private Shared Function Waited(ByVal done As Func(Of Boolean)) As Boolean
        ' Gives up after five seconds, pumping messages in between so timers and playback events
        ' can run.
        Dim limit As Date = Now.AddSeconds(5)
        Do Until done() OrElse Now > limit
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        ' The last check is returned, so a timeout gives False.
        Return done()
    End Function

    <Fact>
    Public Sub AnimationDialogTakesAVideoPlaysItAndKeepsTheEditsOnOK()
        Dim kernel As CLMKernel = KernelWithLibrary("clip.avi")
        Dim anim As CLMAnim = NewElement(kernel, "LMFLC", Function(f) CType(f, LMWebCreatorAnimRes5.FormAnim).m_anim)
        Dim seen As New List(Of Object)
        ' 50 frames a second makes the one-frame clip end quickly.
        anim.FramesBySec = 50
        Assert.True(Execute(New LMWebCreatorAnimRes5.ComClass, anim, Sub(f)
            ShowTab(f, "TabAnim")
            ' Picking from the library opens an LMAsk box, answered OK; it is armed before the
            ' click because the click waits for that box.
            OnDialog("LMAsk", Sub(ask) Click(ask, "OK"))
            Click(f, "btnSelFromLib")
            seen.Add(Child(f, "txtFilename").Text = anim.Filename)
            ' The 2048-byte clip shows as "2 KB, 1 sec".
            seen.Add(Child(f, "lblSize").Text & ", " & Child(f, "lblDownloadTime").Text)
            Check(f, "chkControlBar", False)
            Check(f, "chkAutoStart", False)
            Check(f, "chkLoop", True)
            Child(f, "txtNLoop").Text = "3"
            Check(f, "chkPreview", True)
            Click(f, "butPlay")
            ' Stop re-enables Play, and Play again enables Stop.
            Click(f, "butStop")
            seen.Add(Child(f, "butPlay").Enabled)
            Click(f, "butPlay")
            seen.Add(Child(f, "butStop").Enabled)
            ' One frame at 50 frames a second: the end of playback resets the buttons.
            seen.Add(Waited(Function() Child(f, "butPlay").Enabled And Not Child(f, "butStop").Enabled))
            ShowTab(f, "TabGeneral")
            Child(f, "txtName").Text = "Intro"
            ' The title follows the name typed: "Animation properties (Intro)".
            seen.Add(f.Text)
            ShowTab(f, "TabAction")
            Child(f, "txtAction").Text = "Play"
            ShowTab(f, "TabLink")
            ' txtTarget sits inside the TabLink1 control, so it is found through that control.
            Child(Child(f, "TabLink1"), "txtTarget").Text = "end.pag"
            Click(f, "ButOk")
        End Sub))
        Assert.Equal(New Object() {True, "2 KB, 1 sec", True, True, True, "Animation properties (Intro)"}, seen.ToArray())
        Assert.Equal("clip.avi", Path.GetFileName(anim.Filename))
        Assert.Equal({False, False, True}, {anim.ControlBar, anim.AutoStart, anim.Loop})
        Assert.Equal(3, anim.nLoop)
        Assert.Equal("Play", anim.GetEventAction(0))
        Dim branch As CLMBranch
        ' The animation's link is branch 1.
        anim.GetBranch(1, branch)
        Assert.Equal("end.pag", branch.Target)
    End Sub

    <Fact>
    Public Sub AnimationDialogKeepsTheImagesInTheOrderShownAndCancelReturnsFalse()
        Dim anim As CLMAnim = NewElement(New CLMKernel, "LMFLC", Function(f) CType(f, LMWebCreatorAnimRes5.FormAnim).m_anim)
        Dim plugin As New LMWebCreatorAnimRes5.ComClass, files() As String, shown As String = Nothing
        anim.isIAnim = True
        ' The list box shows only the file names, while the element keeps the full paths.
        anim.SetListAnimFilenames({"/img/a.gif", "/img/b.gif", "/img/c.gif"})
        Assert.True(Execute(plugin, anim, Sub(f)
            ShowTab(f, "TabAnim")
            Dim list As ListBox = Child(f, "lbImages")
            shown = String.Join(",", list.Items.Cast(Of Object)())
            ' Trace: a,b,c; moving c up gives a,c,b; moving a down gives c,a,b; deleting then
            ' leaves c,b, as asserted.
            list.SelectedIndex = 2
            Click(f, "butMoveUp")
            list.SelectedIndex = 0
            Click(f, "butMoveDown")
            Click(f, "butDelImage")
            ' A rate of 0.5 seconds per image becomes 2 frames a second.
            Child(f, "txtImagesRate").Text = "0.5"
            Click(f, "ButOk")
        End Sub))
        anim.GetListAnimFilenames(files)
        Assert.Equal("a.gif,b.gif,c.gif", shown)
        Assert.Equal({"/img/c.gif", "/img/b.gif"}, files)
        Assert.Equal(2.0, anim.FramesBySec)
        ' Cancel makes the plugin return False.
        Assert.False(Execute(plugin, anim, Sub(f) Click(f, "ButCancel")))
    End Sub

    <Fact>
    Public Sub AnimationDialogRefusesABadRateOrLoopCount()
        Dim anim As CLMAnim = NewElement(New CLMKernel, "LMFLC", Function(f) CType(f, LMWebCreatorAnimRes5.FormAnim).m_anim)
        Dim boxes As New List(Of String)
        anim.isIAnim = True
        Execute(New LMWebCreatorAnimRes5.ComClass, anim, Sub(f)
            Child(f, "txtImagesRate").Text = "fast"
            Child(f, "txtNLoop").Text = "0"
            ' The error boxes open modally from ButOk one after another, so a second timer records
            ' each title and closes it.
            Dim timer As New Timer With {.Interval = 50, .Enabled = True}
            AddHandler timer.Tick, Sub()
                                       For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.Modal AndAlso o IsNot f).ToList()
                                           boxes.Add(box.Text)
                                           box.Close()
                                       Next
                                   End Sub
            Click(f, "ButOk")
            ' Disposed once ButOk returns, so no later window is closed by it.
            timer.Dispose()
            ' Cancel in the messages shows the rate and loop count the element keeps.
            boxes.Add(Child(f, "txtImagesRate").Text)
            boxes.Add(Child(f, "txtNLoop").Text)
        End Sub)
        ' Two "Error" boxes, then both fields back at 1.
        Assert.Equal({"Error", "Error", "1", "1"}, boxes)
        Assert.Equal(1, anim.nLoop)
        Assert.Equal(1.0, anim.FramesBySec)
    End Sub

    <Fact>
    Public Sub SoundDialogTakesALibrarySoundPlaysItAndKeepsTheEditsOnOK()
        Dim kernel As CLMKernel = KernelWithLibrary("bell.mid")
        Dim sound As CLMSound = NewElement(kernel, "LMSND", Function(f) CType(f, LMWebCreatorSoundRes5.FormSound).m_sound)
        Dim seen As New List(Of Object)
        Assert.True(Execute(New LMWebCreatorSoundRes5.ComClass, sound, Sub(f)
            ShowTab(f, "TabSound")
            ' Armed before the library pick, which asks with an LMAsk box.
            OnDialog("LMAsk", Sub(ask) Click(ask, "OK"))
            Click(f, "btnSelFromLib")
            ' A cancelled browse keeps the sound.
            OnDialog(Nothing, Sub(d) d.Close())
            Click(f, "butFNSelUp")
            seen.Add(Path.GetFileName(Child(f, "txtFilename").Text))
            ' The 2048-byte MIDI file shows as "1 sec, 2 KB".
            seen.Add(Child(f, "lblTime").Text & ", " & Child(f, "lblSize").Text)
            Check(f, "chkLoop", True)
            Child(f, "txtNLoop").Text = "2"
            Click(f, "butPlay")
            seen.Add(Child(f, "butStop").Enabled)
            ' A sound of no known length ends at once, which resets the buttons.
            seen.Add(Waited(Function() Child(f, "butPlay").Enabled And Not Child(f, "butStop").Enabled))
            ShowTab(f, "TabLink")
            Child(f, "txtTarget").Text = "next.pag"
            Click(f, "ButOk")
        End Sub))
        Assert.Equal(New Object() {"bell.mid", "1 sec, 2 KB", True, True}, seen.ToArray())
        Assert.Equal("bell.mid", Path.GetFileName(sound.Filename))
        Assert.True(sound.Loop <> 0)
        Assert.Equal(2, sound.NLoop)
        Dim branch As CLMBranch
        ' The sound's link is branch 0.
        sound.GetBranch(0, branch)
        Assert.Equal("next.pag", branch.Target)
    End Sub

    <Fact>
    Public Sub CounterDialogEditsNameAndPlaceAndCancelReturnsFalse()
        Dim counter As CLMObject = NewElement(New CLMKernel, "LMCOUN", Function(f) CType(f, LMWebCreatorCounterRes5.FormCounter).m_counter)
        Dim plugin As New LMWebCreatorCounterRes5.ComClass, title As String = ""
        Assert.True(Execute(plugin, counter, Sub(f)
            Child(f, "txtName").Text = "Visits"
            ' The place values go straight to the element's x, y, w and h on OK.
            CType(Child(f, "numX"), NumericUpDown).Value = 12
            CType(Child(f, "numY"), NumericUpDown).Value = 34
            CType(Child(f, "numW"), NumericUpDown).Value = 90
            CType(Child(f, "numH"), NumericUpDown).Value = 20
            title = f.Text
            Click(f, "ButOk")
        End Sub))
        Assert.Equal("Counter properties (Visits)", title)
        Assert.Equal({12, 34, 90, 20}, {counter.x, counter.y, counter.w, counter.h})
        ' Cancel makes the plugin return False.
        Assert.False(Execute(plugin, counter, Sub(f) Click(f, "ButCancel")))
    End Sub
End Class
