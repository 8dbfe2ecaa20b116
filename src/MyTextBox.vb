''' <summary>
''' Numeric text box holding a Single kept between myMinValue and myMaxValue, by default 0 to 100
''' shown as "F1".
''' </summary>
Public Class MyTextBox
    Inherits System.Windows.Forms.TextBox

    Dim _myMaxValue As Single
    Dim _myMinValue As Single
    Dim _myValue As Single
    Dim _myFormat As String
    Dim SpaceOK As Boolean

    Public Sub New()
        MyBase.New()
        SpaceOK = False
        _myMaxValue = 100
        _myMinValue = 0
        _myValue = 0
        _myFormat = "F1"
    End Sub
    Public Property myMaxValue() As Single
        Get
            myMaxValue = _myMaxValue
        End Get
        Set(ByVal Value As Single)
            _myMaxValue = Value
        End Set
    End Property
    Public Property myMinValue() As Single
        Get
            myMinValue = _myMinValue
        End Get
        Set(ByVal Value As Single)
            _myMinValue = Value
        End Set
    End Property
    Public Property myValue() As Single
        Get
            myValue = _myValue
        End Get
        Set(ByVal Value As Single)
            _myValue = Value
        End Set
    End Property
    Public Property myFormat() As String
        Get
            myFormat = _myFormat
        End Get
        Set(ByVal Value As String)
            _myFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Down sends TAB, Up sends SHIFT+TAB.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        If (e.KeyValue = Keys.Down) Or (e.KeyValue = Keys.Up) Then
            e.Handled = True
            If e.KeyValue = Keys.Down Then
                SendKeys.Send("{TAB}")     'send TAB
            Else
                SendKeys.Send("+{TAB}")     'send SHFIT+TAB
            End If
        Else
            MyBase.OnKeyDown(e)
        End If
    End Sub
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim cd As System.Globalization.NumberFormatInfo = System.Globalization.CultureInfo.CurrentCulture.NumberFormat
        'give the separators back in better readable variables
        'also more suitable to cultures like new zealand when the continental separator swap.  (for numbers greater than 1000
        '.5 <> ,5 while . does not mean the same as ,
        Dim numberDecimalSeparator As String = cd.NumberDecimalSeparator
        Dim numberGroupSeparator As String = cd.NumberGroupSeparator
        Dim minSign As String = cd.NegativeSign
        ' for us: - sign is allowed also .

        Dim keyInput As String = e.KeyChar.ToString

        If Char.IsDigit(e.KeyChar) Then
            'digits are OK
        ElseIf keyInput.Equals(numberDecimalSeparator) OrElse keyInput.Equals(numberGroupSeparator) Then
            ' decimal separator or group separator are OK
        ElseIf keyInput.Equals(minSign) Then
            ' minus sign is OK
        ElseIf e.KeyChar = vbBack Then
            'backspace key is OK

        ElseIf e.KeyChar = Chr(27) Then           'escape Key
            ' Escape restores the text from the last committed myValue and drops the edit, e.g.
            ' 12.5 with "F1" shows "12.5". The key is not marked handled.
            Me.Text = Format(myValue, myFormat)
        ElseIf e.KeyChar = Chr(13) Then           'Enter Key
            e.Handled = True
            Call SendKeys.Send("{TAB}")    'send TAB

        Else
            'Anything else is cancelled, 
            e.Handled = True
        End If

        'the default which you normally don't need to care about
        MyBase.OnKeyPress(e)

    End Sub
    ''' <summary>
    ''' myValue only follows the text when focus leaves. Until then it keeps the old value.
    ''' </summary>
    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        UpdateValue()
        MyBase.OnLostFocus(e)

    End Sub
#Region "Update Value"
    Private Sub UpdateValue()
        'Convert Text into myValue
        Dim tmp As Single
        Try
            ' Text that does not parse, including empty text, becomes 0 and is then clamped. With
            ' myMinValue 5 it ends up as 5.
            tmp = Single.Parse(Text)
        Catch
            tmp = 0
        End Try

        ' Clamp to the range, e.g. 250 with max 100 becomes 100. The myValue setter itself does
        ' not check the range.
        If tmp > myMaxValue Then
            myValue = myMaxValue
        ElseIf tmp < myMinValue Then
            myValue = myMinValue
        Else
            myValue = tmp
        End If

        ' Rewrite the text in myFormat so the display matches the stored value.
        Me.Text = Format(_myValue, _myFormat)
    End Sub
#End Region

#Region "IntValue"
    Public ReadOnly Property IntValue() As Integer
        Get
            ' Parses the raw text, not myValue, so text like "12.5" or empty text throws.
            IntValue = Integer.Parse(Text)
        End Get
    End Property
#End Region
#Region "SingleValue"
    Public ReadOnly Property SingleValue() As Decimal
        Get
            ' Goes through Single, so only about 7 significant digits survive. Empty text throws.
            SingleValue = CDec(Single.Parse(Text))
        End Get
    End Property
#End Region


End Class
