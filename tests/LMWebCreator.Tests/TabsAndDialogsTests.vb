''' <summary>
''' Checks that the file and colour dialogs hand back the value they were given when cancelled.
''' CancelNextDialog arms a timer before each modal call, and the timer closes the dialog owned by
''' the test's form.
''' </summary>
Public Class TabsAndDialogsTests
    ' Closes the next dialog owned by owner once it is up, as a user pressing Cancel would.
    Private Shared Sub CancelNextDialog(ByVal owner As Form)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.Owner Is owner Then
                                           ' Disposing first stops further ticks, so each arming
                                           ' closes exactly one dialog.
                                           timer.Dispose()
                                           f.Close()
                                           ' Returning right after Close avoids walking
                                           ' Application.OpenForms further once it has changed.
                                           Return
                                       End If
                                   Next
                               End Sub
        ' The timer must start before the modal call blocks, because its ticks run in the dialog's
        ' message loop.
        timer.Start()
    End Sub

    <Fact>
    Public Sub FileDialogsGiveBackTheCurrentValueOnCancel()
        Dim openFile As New ClassOpenFile With {.m_kernel = New CLMKernel}
        Using owner As New Form
            Dim box As New LMPathBox With {.Text = "C:\Program Files\browser.exe"}
            CancelNextDialog(owner)
            box.Text = openFile.GetExeFile(owner, box.Text, False)
            Assert.Equal("C:\Program Files\browser.exe", box.Text)
            ' The helper is armed again because the previous timer disposed itself.
            CancelNextDialog(owner)
            ' With Nothing as the current value, a cancelled dialog is expected to yield an empty
            ' string.
            Assert.True(openFile.GetProjectFile(owner, Nothing, False) = "")
            openFile.m_kernel = Nothing
            CancelNextDialog(owner)
            ' This call runs with no kernel set and is expected to return Nothing on cancel.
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
End Class
