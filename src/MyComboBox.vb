''' <summary>
''' An owner-drawn, list-only combo box that ignores mouse wheel changes while it is closed and
''' turns arrow keys into focus moves. OnMouseWheel saves the index when the list is shut, and
''' OnSelectedIndexChanged puts it back. The DropDown and DropDownClosed handlers keep _dropDownFlag
''' up to date, so the wheel and arrow keys work normally while the list is open.
''' </summary>
Public Class MyComboBox
    Inherits System.Windows.Forms.ComboBox

#Region "Declarations"
    Dim _myFormatFlag As System.Windows.Forms.TextFormatFlags
    Dim _selectedIndex As Integer
    Dim _onMouseWheel As Boolean
    Dim _dropDownFlag As Boolean
#End Region

#Region "Events"
    Private Sub MyComboBox_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DropDown
        _dropDownFlag = True
        ' A wheel turn that changed nothing, such as at the last item, leaves the flag set; a pick
        ' from the open list must not be put back.
        _onMouseWheel = False
    End Sub
    Private Sub MyComboBox_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DropDownClosed
        _dropDownFlag = False
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)

        If _dropDownFlag = False Then
            _onMouseWheel = True
            ' The index is saved before the base handler moves the selection, so the next change
            ' can be undone.
            _selectedIndex = SelectedIndex
        Else
            _onMouseWheel = False
        End If
        MyBase.OnMouseWheel(e)
    End Sub

    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As System.EventArgs)
        If _onMouseWheel = True Then
            If SelectedIndex <> _selectedIndex Then
                ' This assignment raises OnSelectedIndexChanged again. The flag is still True, but
                ' the index now matches, so the inner call only clears the flag and passes the
                ' event on.
                SelectedIndex = _selectedIndex
            End If
            _onMouseWheel = False
        End If
        MyBase.OnSelectedIndexChanged(e)
    End Sub
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        If _dropDownFlag = False Then
            If (e.KeyValue = Keys.Down) Or (e.KeyValue = Keys.Up) Or (e.KeyValue = Keys.Left) Or (e.KeyValue = Keys.Right) Then
                e.Handled = True
                ' Tab moves focus to the next control, so every arrow key, Left and Right
                ' included, leaves the closed box instead of changing the item.
                Call System.Windows.Forms.SendKeys.Send("{TAB}")
            Else
                MyBase.OnKeyDown(e)
            End If
        Else
            MyBase.OnKeyDown(e)
        End If

    End Sub
#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()

        _selectedIndex = 0
        _onMouseWheel = False
        _dropDownFlag = False

        ' This makes the control raise DrawItem, handled by MyDrawItem, for each item.
        Me.DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
        _myFormatFlag = Windows.Forms.TextFormatFlags.Default
        Me.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList
        Me.Items.Clear()

    End Sub
#End Region

#Region "MyDrawItem Function"
    Private Sub MyDrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles Me.DrawItem
        e.DrawBackground()
        Dim myStr As String = ""
        ' Index is -1 when there is no item to draw, so an empty string is drawn.
        If e.Index >= 0 Then
            myStr = Items(e.Index).ToString
        End If
        TextRenderer.DrawText(e.Graphics, myStr, e.Font, e.Bounds, e.ForeColor, _myFormatFlag)
        e.DrawFocusRectangle()
    End Sub
#End Region

#Region "MyFormatFlag Property"
    Public Property MyFormatFlag() As System.Windows.Forms.TextFormatFlags
        Get
            MyFormatFlag = _myFormatFlag
        End Get
        Set(ByVal Value As System.Windows.Forms.TextFormatFlags)
            _myFormatFlag = Value
        End Set
    End Property
#End Region

End Class
