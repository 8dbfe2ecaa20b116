''' <summary>
''' Window that shows the five engineData.siExtraS values in MyTextBox fields and writes a value
''' back when its box loses focus with a changed number. Position, size, window state and open flag
''' live in saveWindow slot frmExtraWindowNumber: setupWindow restores them, and ResizeEnd and
''' FormClosing store them. setupFlag stays True until the constructor ends, so focus events raised
''' while the controls are built write nothing. While overrideDisposeFlag is set, closing only hides
''' the form, so setupWindow can show the same instance again.
''' </summary>
Public Class frmExtra
    Private windowNumber As Integer
    Private setupFlag As Boolean = True
    ''' <summary>
    ''' An upper bound of 4 gives five elements, indices 0 to 4. setupForm and loadData both loop to
    ''' UBound, so resizing these arrays affects both.
    ''' </summary>
    Private myLabel(4) As Label
    Private myText(4) As MyTextBox

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        Me.Text = "Extra"
        ' Slot in saveWindow. It matches the windowWithFocus value set on activation.
        windowNumber = frmExtraWindowNumber
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.Manual

        setupForm()

        setupFlag = False
    End Sub

    Private Sub setupForm()
        Dim i As Integer

        For i = 0 To UBound(myLabel)
            myLabel(i) = New Label
            Me.Controls.Add(myLabel(i))
            With myLabel(i)
                .AutoSize = True
                .Text = "Extra " & i
                ' Rows are 30 pixels apart: row 3 sits at y = 10 + 90 = 100.
                .Location = New Point(10, 10 + 30 * i)
            End With

            myText(i) = New MyTextBox
            Me.Controls.Add(myText(i))
            With myText(i)
                .myFormat = "F0"
                .myMinValue = -30000
                .myMaxValue = 30000
                .TextAlign = HorizontalAlignment.Center
                .Width = 70
                .Location = New Point(80, myLabel(i).Top - 2)
                ' The row index in Tag tells myTextLostFocus which siExtraS element the box edits.
                .Tag = i
                AddHandler .LostFocus, AddressOf myTextLostFocus
            End With
        Next
    End Sub


    Private Sub frmExtra_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = frmExtraWindowNumber
    End Sub

    Private Sub frmExtra_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = frmMainWindowNumber
    End Sub


    Private Sub frmExtra_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close records the window as closed; any other close reason leaves the open
        ' flag True.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState

        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub setupWindow()
        saveWindow(windowNumber).open = True

        ' SaveFormPosition stores bounds only in the Normal state, so the saved values are always
        ' Normal bounds.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If

        Me.WindowState = saveWindow(windowNumber).windowState

        loadData()

        Me.Visible = True
    End Sub

    Public Sub loadData()
        Dim i As Integer

        Debug.Print("frmExtra loadData")

        For i = 0 To UBound(myText)
            myText(i).myValue = engineData.siExtraS(i)
            ' The value is shown in the box's own format, so 1234 is shown as "1234".
            myText(i).Text = myText(i).myValue.ToString(myText(i).myFormat)
        Next
    End Sub


    Private Sub frmExtra_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        Debug.Print(Me.Size.ToString)
        SaveFormPosition()
    End Sub

    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub


    Private Sub myTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tempValue As Single = CType(sender, MyTextBox).myValue
        Dim i As Integer = CInt(CType(sender, MyTextBox).Tag)
        ' CShort rounds halves to even (12.5 gives 12) and throws OverflowException outside -32768
        ' to 32767.
        Dim newValue As Short = CShort(tempValue)

        If setupFlag = False Then
            ' Leaving a box without changing its number writes nothing. A changed value is stored,
            ' all boxes are refreshed from engineData, and only then is writeExtra called.
            If engineData.siExtraS(i) <> newValue Then
                engineData.siExtraS(i) = newValue
                loadData()
                writeExtra()
            End If
        End If
    End Sub

End Class
