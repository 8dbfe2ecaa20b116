''' <summary>
''' Centred tool strip text box that only accepts characters used in numbers.
''' </summary>
Public Class MyToolStripTextBox
    Inherits System.Windows.Forms.ToolStripTextBox

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        'give the separators back in better readable variables
        'also more suitable to cultures like new zealand when the continental separator swap.  (for numbers greater than 1000
        '.5 <> ,5 while . does not mean the same as ,
        Dim cd As System.Globalization.NumberFormatInfo = System.Globalization.CultureInfo.CurrentCulture.NumberFormat
        'give the separators back in better readable variables
        Dim numberDecimalSeparator As String = cd.NumberDecimalSeparator
        Dim numberGroupSeparator As String = cd.NumberGroupSeparator
        Dim minSign As String = cd.NegativeSign
        ' for us: - sign is allowed also .

        Dim keyInput As String = e.KeyChar.ToString

        ' Setting e.Handled is what blocks a character. Only single characters are checked, not
        ' their position or count, so text such as "1-2.." can still be typed.
        If Char.IsDigit(e.KeyChar) Then
            'digits are OK
        ElseIf keyInput.Equals(numberDecimalSeparator) OrElse keyInput.Equals(numberGroupSeparator) Then
            ' decimal separator or group separator are OK
        ElseIf keyInput.Equals(minSign) Then
            ' minus sign is OK
        ElseIf e.KeyChar = vbBack Then
            'backspace key is OK

        ElseIf e.KeyChar = Chr(13) Then           'Enter Key
            ' Enter is swallowed and becomes TAB, so focus moves to the next control.
            e.Handled = True
            Call SendKeys.Send("{TAB}")    'send TAB

        Else
            'Anything else is cancelled, 
            e.Handled = True
        End If

        'the default which you normally don't need to care about
        MyBase.OnKeyPress(e)

    End Sub

    Public Sub New()
        MyBase.New()
        MyBase.TextBoxTextAlign = Windows.Forms.HorizontalAlignment.Center
    End Sub
End Class
