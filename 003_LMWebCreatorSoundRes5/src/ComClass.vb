' Exposes a COM-callable entry point that shows a sound dialog modally over a caller-supplied
' sound object and returns True only when the dialog closes with OK.
Imports LMUtilRes5
<ComClass("1A81EE18-5C19-46c3-BA18-07767C056116", "351D033E-9B2F-4711-9458-ED884B79C50C", "D65736D9-1FAE-48db-8B51-A6C0280F19E5")> _
Public Class ComClass

    Public Const ClassId As String = "1A81EE18-5C19-46c3-BA18-07767C056116"
    Public Const InterfaceId As String = "351D033E-9B2F-4711-9458-ED884B79C50C"
    Public Const EventsId As String = "D65736D9-1FAE-48db-8B51-A6C0280F19E5"
    ' constructor
    Public Sub New()
        MyBase.New()
    End Sub

    ' implementation
    Public Function Execute(ByRef soundparam As Object, ByVal lang As String) As Boolean
        Dim frmsnd As FormSound = New FormSound(lang)
        frmsnd.m_sound = soundparam
        ' Positions split the code, so "en-US" gives lang "en" and slang "US", skipping the third
        ' character.
        frmsnd.lang = Mid(lang, 1, 2)
        frmsnd.slang = Mid(lang, 4, 2)
        ' soundparam is Object, so this call is late-bound; reading Handle creates the form's
        ' window before it is shown.
        frmsnd.m_sound.SetWindowOwner(frmsnd.Handle)

        Execute = False
        If frmsnd.ShowDialog() = Windows.Forms.DialogResult.OK Then Execute = True

        frmsnd.Dispose()
        frmsnd = Nothing
    End Function

End Class
