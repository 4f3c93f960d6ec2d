Imports LMHypKernelWrp5
Imports LMHypAnimWRP5
Imports LMUtilRes5
Imports LMWebCreatorKernelRes5

Public Class TabsAndDialogsTests
    Private Class ClickableList
        Inherits LMCheckedListBox
        Public Sub ClickAt(ByVal x As Integer, ByVal y As Integer)
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        End Sub
    End Class

    ' Closes the next dialog owned by owner once it is up, as a user pressing Cancel would.
    Private Shared Sub CancelNextDialog(ByVal owner As Form)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.Owner Is owner Then
                                           timer.Dispose()
                                           f.Close()
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    Private Shared Function Child(ByVal parent As Control, ByVal name As String) As Control
        Return parent.Controls.Find(name, True)(0)
    End Function

    <Fact>
    Public Sub FileDialogsGiveBackTheCurrentValueOnCancel()
        Dim openFile As New ClassOpenFile With {.m_kernel = New CLMKernel}
        Using owner As New Form
            Dim box As New LMPathBox With {.Text = "C:\Program Files\browser.exe"}
            CancelNextDialog(owner)
            box.Text = openFile.GetExeFile(owner, box.Text, False)
            Assert.Equal("C:\Program Files\browser.exe", box.Text)
            CancelNextDialog(owner)
            Assert.True(openFile.GetProjectFile(owner, Nothing, False) = "")
            openFile.m_kernel = Nothing
            CancelNextDialog(owner)
            Assert.Null(openFile.GetImageFiles(owner, "", True, True))
        End Using
    End Sub

    <Fact>
    Public Sub ColourDialogGivesBackTheColourOnCancel()
        Using owner As New Form
            CancelNextDialog(owner)
            Assert.Equal(Color.FromArgb(10, 20, 30), New Util().ChooseColor(New CLMKernel, owner, Color.FromArgb(10, 20, 30)))
        End Using
    End Sub

    <Fact>
    Public Sub ShadowLineIsDrawn()
        Using line As New LMShadowLine With {.Width = 40}, bmp As New Bitmap(40, 2)
            line.DrawToBitmap(bmp, New Rectangle(0, 0, 40, 2))
            Assert.Equal(SystemColors.ControlDark.ToArgb(), bmp.GetPixel(20, 0).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub TickingABoxRaisesCheckedItemsChanged()
        Dim list As New ClickableList With {.Size = New Size(200, 100)}
        Dim ticked As String = ""
        AddHandler list.CheckedItemsChanged, Sub(index, newval) ticked = list.GetNameItem(index) & "=" & newval
        list.CreateControl()
        list.Insert(0, "Text1", 1, 2)
        list.Insert(0, "Button1", 0, 0)
        ' FormToolObjects moves a row up through an Integer variable.
        Dim tmp As Integer = list.Items.Item(1)
        list.Items.RemoveAt(1)
        list.Items.Insert(0, tmp)
        list.ClickAt(2, list.ItemHeight + 2)
        Assert.Equal("Button1=1", ticked)
        list.ClickAt(list.ItemHeight + 5, 2)
        Assert.Equal("Button1=1", ticked)
        list.ClickAt(2, 2)
        Assert.Equal("Text1=0", ticked)
    End Sub

    <Fact>
    Public Sub GeneralTabWritesNameAndPlaceToTheElement()
        Dim anim As New CLMAnim With {.ObjectName = "Ani1", .x = 1, .y = 2, .w = 30, .h = 40}
        Dim tab As New LMTabGeneral
        Dim renamed As Integer
        AddHandler tab.ObjectNameChanged, Sub() renamed += 1
        tab.SetDefaultSizeAndPos(5, 6, 70, 80)
        tab.SetObjet(anim, "Ani")
        Assert.Equal(30, anim.w)
        Child(tab, "txtName").Text = "Intro"
        Assert.Equal("Intro", anim.ObjectName)
        Assert.Equal(1, renamed)
        tab.ModifyObjectSizeAndPos(5, 6, 70, 80)
        Assert.Equal({5, 6, 70, 80}, {anim.x, anim.y, anim.w, anim.h})
    End Sub

    <Fact>
    Public Sub ActionTabWritesTheActionsOnOKOnly()
        Dim anim As New CLMAnim
        Dim tip As CLMToolTip, names() As String, descs() As String
        anim.GetToolTip(tip)
        anim.GetEventsName(names)
        anim.GetEventsDescription(descs)
        Dim tab As New LMTabAction
        tab.SetTabActionData("en", "US", New CLMKernel, anim, "", True, True, True, tip, names, descs)
        CType(Child(tab, "lstEvents"), ListBox).SelectedIndex = 1
        Child(tab, "txtAction").Text = "page2.pag"
        Child(tab, "txtToolTip").Text = "Play"
        Assert.Equal("", anim.GetEventAction(1))
        tab.OK()
        Assert.Equal("page2.pag", anim.GetEventAction(1))
        Assert.Equal("Play", tip.Text)
    End Sub

    <Fact>
    Public Sub BranchTabWritesTheTargetToTheBranch()
        Dim anim As New CLMAnim, branch As CLMBranch
        anim.GetBranch(1, branch)
        Dim tab As New LMTabBranch
        tab.SetKernel(New CLMKernel)
        tab.SetBranch(branch)
        Child(tab, "txtTarget").Text = "page3.pag"
        anim.GetBranch(1, branch)
        Assert.Equal("page3.pag", branch.Target)
    End Sub
End Class
