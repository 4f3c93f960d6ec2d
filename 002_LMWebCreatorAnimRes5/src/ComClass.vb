Imports System.Runtime.InteropServices

Imports LMHypKernelWrp5
Imports LMHypAnimWRP5

<ComClass(ComClass.ClassId, ComClass.InterfaceId, ComClass.EventsId)> _
Public Class ComClass

#Region "COM GUIDs"
    ' These GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "8D5CB71F-D103-4b3b-82A5-45591AF7B07D"
    Public Const InterfaceId As String = "3F688F31-9900-435d-B6F5-76DB25AC4FDE"
    Public Const EventsId As String = "EDB2A2F2-DB84-4b0d-978E-C542F8D12C33"
#End Region


    Public Function Execute(ByRef animparam As Object, ByVal lang As String) As Boolean
        Dim pv_form As FormAnim
        pv_form = New FormAnim(lang)

        pv_form.m_anim = animparam
        ' Mid is 1-based, so "de-DE" gives "de" here and "DE" below.
        pv_form.lang = Mid(lang, 1, 2)
        pv_form.slang = Mid(lang, 4, 2)

        ' Reading Handle creates the window before it is shown, so the owner is valid.
        pv_form.m_anim.SetWindowOwner(pv_form.Handle)

        Execute = False
        If pv_form.ShowDialog = DialogResult.OK Then
            Execute = True
        End If

        ' ShowDialog never disposes the form on close, so it is released here.
        pv_form.Dispose()
        pv_form = Nothing
    End Function

End Class
