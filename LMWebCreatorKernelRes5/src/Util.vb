''' <summary>
''' Small dialogs shared by the program's forms.
''' </summary>
Public Class Util
    ''' <summary>Colour dialog starting on color; Cancel gives color back.</summary>
    Public Function ChooseColor(ByVal kernel As CLMKernel, ByVal owner As Form, ByVal color As Color) As Color
        Using dlg As New ColorDialog
            dlg.Color = color
            dlg.FullOpen = True
            If dlg.ShowDialog(owner) = DialogResult.OK Then
                Return dlg.Color
            End If
        End Using
        Return color
    End Function
End Class
