''' <summary>
''' General tab of an element's dialog: the element's name, position and size, written to the
''' element (by late binding) as they are edited.
''' </summary>
Public Class LMTabGeneral
    Inherits UserControl

    ''' <summary>
    ''' Raised after each name edit, once an element is shown; the new name is already on the
    ''' element by then.
    ''' </summary>
    Public Event ObjectNameChanged()

    Private Const HELP_TOPIC As Integer = 24
    Private m_kernel As CLMKernel
    Private m_obj As Object
    ''' <summary>
    ''' Holds x, y, w and h in that order; all four are 0 until SetDefaultSizeAndPos is called.
    ''' </summary>
    Private m_default(3) As Integer
    Private WithEvents txtName As New TextBox
    Private grpPos As New GroupBox
    Private grpSize As New GroupBox
    ''' <summary>
    ''' All four boxes share num_ValueChanged, which writes all four values together.
    ''' </summary>
    Private WithEvents numX, numY, numW, numH As New NumericUpDown
    Private WithEvents butDefault As New Button

    Public Sub New()
        MyBase.New()
        Controls.Add(New Label With {.Text = "Name:", .Location = New Point(8, 11), .AutoSize = True})
        txtName.Name = "txtName"
        txtName.SetBounds(80, 8, 200, 20)
        grpPos.Text = "Position"
        grpPos.SetBounds(8, 40, 272, 50)
        grpSize.Text = "Size"
        grpSize.SetBounds(8, 96, 272, 50)
        AddNumber(grpPos, numX, "numX", "X:", 8)
        AddNumber(grpPos, numY, "numY", "Y:", 136)
        AddNumber(grpSize, numW, "numW", "Width:", 8)
        AddNumber(grpSize, numH, "numH", "Height:", 136)
        butDefault.Text = "Default size and position"
        butDefault.SetBounds(8, 154, 272, 24)
        Controls.AddRange(New Control() {txtName, grpPos, grpSize, butDefault})
    End Sub

    Private Sub AddNumber(ByVal group As GroupBox, ByVal num As NumericUpDown, ByVal name As String, ByVal caption As String, ByVal left As Integer)
        group.Controls.Add(New Label With {.Text = caption, .Location = New Point(left, 22), .AutoSize = True})
        num.Name = name
        ' A Value outside -10000 to 10000 makes NumericUpDown throw ArgumentOutOfRangeException,
        ' so an element loaded beyond that range fails in SetObjet.
        num.Minimum = -10000
        num.Maximum = 10000
        ' The box sits 56 pixels right of its caption: for left 136 it starts at 192.
        num.SetBounds(left + 56, 20, 64, 20)
        group.Controls.Add(num)
    End Sub

    Public Sub SetKernel(ByVal kernel As CLMKernel)
        m_kernel = kernel
    End Sub

    ''' <summary>Values that the default button gives back to the element.</summary>
    Public Sub SetDefaultSizeAndPos(ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer)
        m_default = New Integer() {x, y, w, h}
    End Sub

    ''' <summary>Shows the element; from then on every edit is written to it.</summary>
    Public Sub SetObjet(ByVal obj As Object, ByVal prefix As String)
        ' Until the last line, m_obj is Nothing, so the change events raised while the boxes are
        ' loaded write nothing; otherwise each box set would write new and old values mixed to the
        ' earlier element.
        m_obj = Nothing
        ' The element is reached by late binding, so a missing ObjectName, x, y, w or h only shows
        ' up at run time as MissingMemberException.
        txtName.Text = obj.ObjectName
        numX.Value = obj.x
        numY.Value = obj.y
        numW.Value = obj.w
        numH.Value = obj.h
        m_obj = obj
    End Sub

    Public Sub ModifyObjectSizeAndPos(ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer)
        ' Each box that changes raises ValueChanged, which writes all four boxes, so the element
        ' holds the four given values once the last one is set.
        numX.Value = x
        numY.Value = y
        numW.Value = w
        numH.Value = h
    End Sub

    ''' <summary>A sound is not seen on the page: no size to show or reset.</summary>
    Public Sub ModifyAspectForSound()
        grpSize.Visible = False
        butDefault.Visible = False
    End Sub

    Public Sub DisableCoordinates()
        ' Disabled groups keep their values shown but take no edits.
        grpPos.Enabled = False
        grpSize.Enabled = False
    End Sub

    Public Sub Help()
        m_kernel.Help(HELP_TOPIC)
    End Sub

    Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtName.TextChanged
        If m_obj Is Nothing Then Return
        m_obj.ObjectName = txtName.Text
        RaiseEvent ObjectNameChanged()
    End Sub

    Private Sub num_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles numX.ValueChanged, numY.ValueChanged, numW.ValueChanged, numH.ValueChanged
        If m_obj Is Nothing Then Return
        ' All four values are written on every change, whichever box moved; the boxes hold whole
        ' numbers, so CInt does not round.
        m_obj.x = CInt(numX.Value)
        m_obj.y = CInt(numY.Value)
        m_obj.w = CInt(numW.Value)
        m_obj.h = CInt(numH.Value)
    End Sub

    Private Sub butDefault_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butDefault.Click
        ' Defaults {10, 20, 100, 30} put the element at 10,20, 100 wide and 30 high, and each
        ' change is written to it through the boxes.
        ModifyObjectSizeAndPos(m_default(0), m_default(1), m_default(2), m_default(3))
    End Sub
End Class
