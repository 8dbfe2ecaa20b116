''' <summary>
''' Free-text box. Up, Down and Enter move focus forward with TAB.
''' </summary>
Public Class MyStringBox
    Inherits System.Windows.Forms.TextBox

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        If (e.KeyValue = Keys.Down) Or (e.KeyValue = Keys.Up) Then
            e.Handled = True
            Call SendKeys.Send("{TAB}")    'send TAB
        Else
            MyBase.OnKeyDown(e)
        End If

    End Sub
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If e.KeyChar = Chr(13) Then           'Enter Key
            e.Handled = True
            Call SendKeys.Send("{TAB}")    'send TAB
        ElseIf e.KeyChar = "," Then
            e.Handled = True
        End If
        'the default which you normally don't need to care about
        MyBase.OnKeyPress(e)

    End Sub
End Class
