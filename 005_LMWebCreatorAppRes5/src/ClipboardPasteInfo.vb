''' <summary>
''' Shared by FormApp and FormDocument to enable Paste.
''' </summary>
Public Module ClipboardPasteInfo
    ''' <summary>
    ''' True when the clipboard holds what Paste can use: dropped files, or any data that the
    ''' document or the engine pastes.
    ''' </summary>
    Public Function GetClipboardPasteInfo() As Boolean
        Dim data As IDataObject = Clipboard.GetDataObject()
        Return Not data Is Nothing AndAlso data.GetFormats().Length > 0
    End Function
End Module
