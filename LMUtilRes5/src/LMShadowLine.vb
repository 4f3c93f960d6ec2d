''' <summary>
''' Etched separator line that the dialogs place between their sections.
''' </summary>
Public Class LMShadowLine
    Inherits Control

    Public Sub New()
        MyBase.New()
        SetStyle(ControlStyles.Selectable, False)
        TabStop = False
        Height = 2
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle, Border3DStyle.Etched, Border3DSide.Top)
    End Sub
End Class
