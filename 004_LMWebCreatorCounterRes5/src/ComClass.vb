' Exposes a COM-visible entry point that shows a modal counter dialog for the caller's counter
' object and reports whether the user confirmed it.
Imports System.Runtime.InteropServices

<ComClass("B9549059-01CF-4feb-94AA-FF149A012751", "F81A108F-FC6B-4828-A174-6D29F65C4B46", "8760BBAB-36BA-4ae6-8D32-E3ABB12FF53B")> _
Public Class ComClass

	Public Const ClassId As String = "B9549059-01CF-4feb-94AA-FF149A012751"
	Public Const InterfaceId As String = "F81A108F-FC6B-4828-A174-6D29F65C4B46"
	Public Const EventsId As String = "8760BBAB-36BA-4ae6-8D32-E3ABB12FF53B"

	Public Sub New()
		MyBase.New()
	End Sub

	Public Function Execute(ByRef counterparam As Object, ByVal lang As String) As Boolean
		Dim frmCounter As New FormCounter(lang)
		frmCounter.m_counter = counterparam
		' For "en-US", lang becomes "en" and slang becomes "US"; shorter input yields shorter or
		' empty parts.
		frmCounter.lang = Mid(lang, 1, 2)
		frmCounter.slang = Mid(lang, 4, 2)
		Execute = False
		' Any result other than OK leaves Execute False.
		If frmCounter.ShowDialog = DialogResult.OK Then
			Execute = True
		End If
		frmCounter.Dispose()
		frmCounter = Nothing
	End Function

End Class
