Public Class MyFrameBox
    Inherits GroupBox

#Region "Declarations"
    Dim _borderColor As Color
#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()

        _borderColor = Color.Black
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)

    End Sub
#End Region

#Region "BorderColor Property"
    Public Property BorderColor() As Color
        Get
            BorderColor = _borderColor
        End Get
        Set(ByVal Value As Color)
            _borderColor = Value
        End Set
    End Property

#End Region
#Region "OnPaint"
    ''' <summary>
    ''' The base OnPaint is not called, so only the border and caption drawn here appear.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)

        ' Get the size of the caption.
        Dim text_size As Size = TextRenderer.MeasureText(Me.Text, Me.Font)

        ' Make the rectangle for the line.
        Dim rect As Rectangle = ClientRectangle
        Dim myPen As Pen
        myPen = New Pen(_borderColor)
        myPen.Alignment = Drawing2D.PenAlignment.Inset
        myPen.LineJoin = Drawing2D.LineJoin.Round


        ' The line runs through the middle of the caption. With a caption 14 high, the top is at 7
        ' and the height shrinks by 8, so the bottom edge stays inside the client area.
        rect.Y = CInt(rect.Y + text_size.Height / 2)
        rect.Height = CInt(rect.Height - text_size.Height / 2 - 1)
        rect.Width -= 1

        ' Draw the rectangle.
        e.Graphics.DrawRectangle(myPen, rect)
        myPen.Dispose()

        'Set the back color the same as text.  Calling drawrectangle 
        'above causes automatic titles to not appear.
        ' Draw the text.
        Dim rectText As Rectangle = ClientRectangle
        rectText.X += 6
        rectText.Width = CInt(text_size.Width)
        rectText.Height = CInt(text_size.Height)

        ' The caption area is filled with BackColor first so the border line behind the text is
        ' hidden. The caption starts 6 pixels from the left.
        Using backBrush As New SolidBrush(BackColor), textBrush As New SolidBrush(ForeColor)
            e.Graphics.FillRectangle(backBrush, rectText)
            e.Graphics.DrawString(Text, Font, textBrush, rectText)
        End Using
    End Sub
#End Region

End Class
