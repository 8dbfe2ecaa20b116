''' <summary>
''' Window that opens one of two solenoids while its button is held with the mouse or key 1 or 2 is
''' held. Each change sends both solenoid states through writeDiagnosticMode, but only while the USB
''' driver is loaded and the ECU is online. updateWindow refreshes the RPM readout, enables the
''' solenoid buttons only at 2000 RPM or more, and turns any open solenoid off when RPM falls below
''' that. Firing a solenoid sets its state, colours its button lime and starts its 10-second timer;
''' releasing it, or the timer's tick, clears the state and sends again. keyDownFlag blocks key
''' presses from starting a firing while one is held. Closing the form sends the command to leave
''' diagnostic mode.
''' </summary>
Public Class frmDiagnostics
    Dim solenoidState1 As Boolean
    Dim solenoidState2 As Boolean
    ''' <summary>
    ''' Starts True so no key press can fire a solenoid until setupWindow has finished; setupWindow
    ''' sets it False as its last step.
    ''' </summary>
    Dim keyDownFlag = True

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        setupWindow()
    End Sub

    Private Sub setupWindow()
        ' The centring code divides this 400-pixel width by two, so each control is centred on x =
        ' 200.
        Me.ClientSize = New System.Drawing.Point(400, 300)

        Label1.AutoSize = True
        Label2.AutoSize = True

        Label1.Text = "All stage lockouts are disabled!" & _
                      vbNewLine & vbNewLine & _
                      "Engine RPM must be greater than 2000." & _
                      vbNewLine & vbNewLine & _
                      "The solenoid will open as long as the mouse button or number is held down." & vbNewLine & "(10 second limit)"

        Label1.Location = New Point(10, 20)

        ' AutoSize makes each button's width follow its text, so the centring code reads the real
        ' width.
        Button1.AutoSize = True
        Button2.AutoSize = True
        Button3.AutoSize = True

        Me.solenoidState1 = False
        Me.solenoidState2 = False

        ' Each control is placed below the previous control's Bottom: Button1 below Label1,
        ' Button2 below Button1, then Label2 and Button3 in updateWindow. This call order must be
        ' kept.
        setupButton1()
        setupButton2()
        updateWindow()

        ' 10000 ms is the 10-second limit named in Label1. Firing enables the timer and releasing
        ' disables it, so the timer only ticks when a firing is held for the full time.
        Timer1.Interval = 10000
        Timer2.Interval = 10000

        keyDownFlag = False
    End Sub


    Public Sub updateWindow()
        Label2.Text = "RPM = " & realTimeData.rpm.cal.ToString("F0")
        ' Centring: x = 200 - Width / 2, so a label 80 pixels wide sits at x = 160.
        Label2.Location = New Point(Me.ClientSize.Width / 2 - Label2.Width / 2, Button2.Bottom + 20)

        Button3.Text = "Exit"
        Button3.Location = New Point(Me.ClientSize.Width / 2 - Button3.Width / 2, Label2.Bottom + 20)

        ' At exactly 2000 RPM the Else branch enables both buttons; at 1999 both are disabled.
        If realTimeData.rpm.cal < 2000 Then
            Button1.Enabled = False
            Button2.Enabled = False
            ' The all-off command goes out only when a solenoid was open, so repeated low readings
            ' do not send it again.
            If solenoidState1 Or solenoidState2 Then
                solenoidState1 = False
                solenoidState2 = False
                If usbDriverLoadedFlag And ecuOnline Then
                    writeDiagnosticMode(DIAGNOSTIC_COMMAND_SET_STATES, 0, 0)
                End If
                Button1.BackColor = SystemColors.Control
                Button2.BackColor = SystemColors.Control
            End If

        Else
            Button1.Enabled = True
            Button2.Enabled = True
        End If


    End Sub


    Private Sub setupButton1()

        ' Text is set before Location so that the AutoSize width used for centring matches the new
        ' text.
        Button1.Text = "Solenoid #1 (click or press 1)"
        If solenoidState1 = False Then
            Button1.BackColor = SystemColors.Control
        Else
            Button1.BackColor = Color.Lime
        End If
        Button1.Location = New Point(Me.ClientSize.Width / 2 - Button1.Width / 2, Label1.Bottom + 20)
    End Sub

    Private Sub setupButton2()
        Button2.Text = "Solenoid #2 (click or press 2)"
        If solenoidState2 = False Then
            Button2.BackColor = SystemColors.Control
        Else
            Button2.BackColor = Color.Lime
        End If
        Button2.Location = New Point(Me.ClientSize.Width / 2 - Button2.Width / 2, Button1.Bottom + 20)

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer disables itself, so each firing times out at most once.
        Timer1.Enabled = False
        solenoidState1 = False
        setupButton1()
        sendState()
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False
        solenoidState2 = False
        setupButton2()
        sendState()
    End Sub


    ''' <summary>
    ''' Both states go out in every call, so turning one solenoid on or off also resends the other's
    ''' current state.
    ''' </summary>
    Private Sub sendState()
        If usbDriverLoadedFlag And ecuOnline Then
            writeDiagnosticMode(DIAGNOSTIC_COMMAND_SET_STATES, solenoidState1, solenoidState2)
        End If
    End Sub


    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Me.Close()
    End Sub

    Private Sub frmDiagnostics_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Runs on every close, whether from the Exit button or any other close.
        If usbDriverLoadedFlag And ecuOnline Then
            writeDiagnosticMode(DIAGNOSTIC_COMMAND_EXIT_DIAG_MODE, 0, 0)
        End If
    End Sub


    Private Sub solenoid1Off()
        ' Clearing the flag lets the next key press fire again.
        keyDownFlag = False
        solenoidState1 = False
        setupButton1()
        sendState()
        Timer1.Enabled = False
    End Sub

    Private Sub Solenoid1Fire()
        ' The button is disabled below 2000 RPM, so neither the mouse nor a key can fire then.
        ' keyDownFlag stays False in that case, so a later key press is not blocked.
        If Button1.Enabled Then
            keyDownFlag = True
            solenoidState1 = True
            setupButton1()
            sendState()
            Timer1.Enabled = True
        End If
    End Sub

    Private Sub solenoid2Off()
        keyDownFlag = False
        solenoidState2 = False
        setupButton2()
        sendState()
        Timer2.Enabled = False
    End Sub

    Private Sub Solenoid2Fire()
        If Button2.Enabled Then
            keyDownFlag = True
            solenoidState2 = True
            setupButton2()
            sendState()
            Timer2.Enabled = True
        End If
    End Sub

    Private Sub Button1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button1.MouseDown
        Solenoid1Fire()
    End Sub

    Private Sub Button1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button1.MouseUp
        solenoid1Off()

    End Sub


    Private Sub Button2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button2.MouseDown
        Solenoid2Fire()
    End Sub

    Private Sub Button2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button2.MouseUp
        solenoid2Off()
    End Sub

    ''' <summary>
    ''' All three buttons pass their key events on, so keys 1 and 2 work whichever button has focus.
    ''' </summary>
    Private Sub Button2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Button2.KeyDown
        myKeyDown(e.KeyValue)
    End Sub

    Private Sub Button2_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Button2.KeyUp
        myKeyUp(e.KeyValue)
    End Sub

    Private Sub Button1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Button1.KeyDown
        myKeyDown(e.KeyValue)
    End Sub

    Private Sub Button1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Button1.KeyUp
        myKeyUp(e.KeyValue)
    End Sub

    Private Sub Button3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Button3.KeyDown
        myKeyDown(e.KeyValue)
    End Sub

    Private Sub Button3_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Button3.KeyUp
        myKeyUp(e.KeyValue)
    End Sub

    ''' <summary>
    ''' Acts only after a firing has set keyDownFlag, so a key released without a firing sends
    ''' nothing. While the other solenoid fires, the release is not this firing's, so it is
    ''' ignored.
    ''' </summary>
    Private Sub myKeyUp(ByVal key As System.Windows.Forms.Keys)
        If key = Keys.D2 Or key = Keys.NumPad2 Then
            If keyDownFlag = True And Not solenoidState1 Then
                solenoid2Off()
            End If
        End If
        If key = Keys.D1 Or key = Keys.NumPad1 Then
            If keyDownFlag = True And Not solenoidState2 Then
                solenoid1Off()
            End If
        End If
    End Sub

    Private Sub myKeyDown(ByVal key As System.Windows.Forms.Keys)
        If key = Keys.D2 Or key = Keys.NumPad2 Then
            ' keyDownFlag is True while a firing is held, so auto-repeated KeyDown events for a
            ' held key do not call Solenoid2Fire again. That keeps the command from being resent.
            If keyDownFlag = False Then
                Solenoid2Fire()
            End If
        End If
        If key = Keys.D1 Or key = Keys.NumPad1 Then
            If keyDownFlag = False Then
                Solenoid1Fire()
            End If
        End If
    End Sub
End Class
