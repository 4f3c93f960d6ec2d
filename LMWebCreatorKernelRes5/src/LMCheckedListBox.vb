''' <summary>
''' Owner-drawn multi-select list of a page's elements: a visibility box, then the name. Each row
''' holds an Integer key into the entries, so a row moved as a raw item keeps its name and state.
''' </summary>
Public Class LMCheckedListBox
    Inherits ListBox

    Private Class Entry
        Public Name As String
        Public State As Integer
    End Class

    Private m_entries As New List(Of Entry)

    ''' <summary>Raised when a visibility box is ticked; newval is the new state, 1 or 0.</summary>
    Public Event CheckedItemsChanged(ByVal index As Integer, ByVal newval As Integer)

    Public Sub New()
        MyBase.New()
        DrawMode = DrawMode.OwnerDrawFixed
        SelectionMode = SelectionMode.MultiExtended
    End Sub

    Public Sub ItemsClear()
        Items.Clear()
        m_entries.Clear()
    End Sub

    Public Sub Insert(ByVal index As Integer, ByVal name As String, ByVal state As Integer, ByVal image As Integer)
        m_entries.Add(New Entry With {.Name = name, .State = state})
        Items.Insert(index, m_entries.Count - 1)
    End Sub

    Public Function GetNameItem(ByVal index As Integer) As String
        Return m_entries(CInt(Items(index))).Name
    End Function

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        Dim index As Integer = IndexFromPoint(e.X, e.Y)
        ' Only a click on the box, the first ItemHeight pixels of a row, changes the state.
        If index < 0 Or e.X >= ItemHeight Then Return
        Dim item As Entry = m_entries(CInt(Items(index)))
        item.State = IIf(item.State = 0, 1, 0)
        Invalidate(GetItemRectangle(index))
        RaiseEvent CheckedItemsChanged(index, item.State)
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        e.DrawBackground()
        If e.Index < 0 Or e.Index >= Items.Count Then Return
        Dim item As Entry = m_entries(CInt(Items(e.Index)))
        Dim box As Integer = e.Bounds.Height - 2
        ControlPaint.DrawCheckBox(e.Graphics, e.Bounds.X + 1, e.Bounds.Y + 1, box, box, IIf(item.State = 0, ButtonState.Normal, ButtonState.Checked))
        Dim brush As New SolidBrush(IIf((e.State And DrawItemState.Selected) = 0, SystemColors.WindowText, SystemColors.HighlightText))
        e.Graphics.DrawString(item.Name, Font, brush, e.Bounds.X + box + 5, e.Bounds.Y + (e.Bounds.Height - Font.Height) / 2)
        brush.Dispose()
        e.DrawFocusRectangle()
    End Sub
End Class
