''' <summary>
''' Text box holding a file's full path; Text is always the whole path.
''' </summary>
Public Class LMPathBox
    Inherits TextBox
End Class
