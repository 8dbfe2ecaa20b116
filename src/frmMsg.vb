''' <summary>
''' Shows a message dialog whose text and buttons come from the public fields, and stores which
''' button was pressed. A caller sets myMessageString and myMessageType before the form loads,
''' because the Load handler reads them to choose the visible buttons and to size the window around
''' the measured label. The constructor builds the two buttons and the label once. Each button's Tag
''' holds its array index, and the shared click handler maps that index to Yes or No in
''' myMessageAnswer before closing, so the caller reads the answer afterward.
''' </summary>
Public Class frmMsg

    ''' <summary>
    ''' Index 0 is the Ok or Yes button and index 1 is the No button; UBound returns 1, so every
    ''' loop over the array visits both.
    ''' </summary>
    Dim myButton(1) As Button
    Dim myLabel As Label

    Public myMessageString As String
    Public myMessageType As myMsgBoxType
    Public myMessageAnswer As myMsgBoxAnswer

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        
        Dim i As Integer
        For i = 0 To UBound(myButton)
            myButton(i) = New Button
            Me.Controls().Add(myButton(i))
            With myButton(i)
                .Width = 75
                ' The Tag stores the array index so that one click handler can tell the two
                ' buttons apart.
                .Tag = i
                AddHandler myButton(i).Click, AddressOf mybutton_click
            End With
        Next
        myLabel = New Label
        Me.Controls().Add(myLabel)
        With myLabel
            .Font = System.Drawing.SystemFonts.MessageBoxFont
            ' AutoSize lets the label grow to fit its text, and the Load handler relies on that
            ' measured Width and Height to size the dialog.
            .AutoSize = True
        End With
        MinimizeBox = False
        MaximizeBox = False
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog

    End Sub

    Private Sub mybutton_click(ByVal sender As Object, _
                               ByVal e As System.EventArgs)


        ' Tag 0 maps to Yes and Tag 1 to No, so the single Ok button also reports Yes; closing by
        ' the title bar skips this handler and leaves the field at its previous value.
        Select Case CInt(CType(sender, Button).Tag)
            Case 0
                myMessageAnswer = myMsgBoxAnswer.Yes
            Case 1
                myMessageAnswer = myMsgBoxAnswer.No
        End Select
        Me.Close()
    End Sub

    Private Sub frmMsg_Load(ByVal sender As Object, _
                            ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = msgBoxTitle

        Dim buttonCount As Integer
        Dim i As Integer
        Dim clientWidth, clientHeight As Single
        If frmMain.WindowState = FormWindowState.Minimized Then
            frmMain.WindowState = FormWindowState.Normal
        End If

        'Initialization Stuff
        For i = 0 To UBound(myButton)
            ' Both buttons are hidden and blanked first, so only the ones the type select turns on
            ' are shown.
            myButton(i).Text = ""
            myButton(i).Visible = False
        Next

        Select Case myMessageType
            Case myMsgBoxType.Critical
                System.Media.SystemSounds.Asterisk.Play()
                myButton(0).Text = "Ok"
                myButton(0).Visible = True
            Case myMsgBoxType.Ok
                myButton(0).Text = "Ok"
                myButton(0).Visible = True
            Case myMsgBoxType.YesNo
                myButton(0).Text = "Yes"
                myButton(1).Text = "No"
                myButton(0).Visible = True
                myButton(1).Visible = True
        End Select

        'This is to count the number of buttons being shown on the form    
        buttonCount = 0
        ' Counting the visible buttons keeps the layout below in step with the type select; a type
        ' that matches no case leaves the count at 0, and no button is placed.
        For i = 0 To UBound(myButton)
            If myButton(i).Visible = True Then
                buttonCount += 1
            End If
        Next

        myLabel.Text = myMessageString

        clientWidth = myLabel.Width + 20 'Account for some white space
        ' A 120-pixel label gives 140, which is raised to the 200 minimum so that the two 75-pixel
        ' buttons still fit.
        If clientWidth < 200 Then clientWidth = 200
        clientHeight = myLabel.Height + 50
        'Set the display box's width and height based on text
        Me.ClientSize = New Point(clientWidth, clientHeight)
        'Center the label in the window
        myLabel.Location = New Point(Me.ClientSize.Width / 2 - myLabel.Width / 2, 10)
        'Buttons based on type and number of buttons
        Select Case buttonCount
            Case 1
                myButton(0).Location = New Point(Me.ClientSize.Width / 2 - myButton(0).Width / 2, myLabel.Bottom + 10)
            Case 2

                ' Button 0 ends 5 pixels left of center and button 1 starts 10 pixels after it, so
                ' the pair is centered; at width 200 the pair spans 20 to 180.
                myButton(0).Location = New Point(Me.ClientSize.Width / 2 - myButton(0).Width - 5, myLabel.Bottom + 10)
                myButton(1).Location = New Point(myButton(0).Right + 10, myButton(0).Top)
        End Select

        Me.Visible = True

    End Sub

End Class
