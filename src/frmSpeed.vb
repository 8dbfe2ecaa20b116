''' <summary>
''' Guides a one-mile calibration run and reports how many speed pulses arrive between pressing
''' Start and pressing Stop. Start records realTimeData.speedCounter as the baseline and enables a
''' 100 ms timer. Each tick rereads the counter and shows the difference. Stop only disables the
''' timer, so the last count stays on screen.
''' </summary>
Public Class frmSpeed
    Dim countStart, countCurrent As UInt16
    Dim countDiff As UInt16
    Dim timeStart, timeCurrent As Double

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Speed Calibration"

        Label1.Text = "Follow these steps in order to calibrate speed." & ControlChars.NewLine & _
                      "1) Press the start button" & ControlChars.NewLine & _
                      "2) Drive 1 mile" & ControlChars.NewLine & _
                      "3) Press the stop button" & ControlChars.NewLine & _
                      "4) Enter the pulse count in the pusles per mile box on the previous page."
        Label1.Location = New Point(10, 10)
        Label2.Text = "Pulse Count: 0"
        Label2.Location = New Point(10, Label1.Bottom + 10)
        Button1.Text = "Start"
        Button1.Location = New Point(10, Label2.Bottom + 10)

        ' The client size follows the stacked label and button layout, using the instruction
        ' label's width plus a 10-pixel margin on each side.
        Me.ClientSize = New Point(Label1.Width + 20, Button1.Bottom + 10)

        Timer1.Enabled = False

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Button1.Text = "Start" Then
            Button1.Text = "Stop"
            ' Snapshot of the running counter; the ticks measure against this baseline instead of
            ' resetting the counter.
            countStart = realTimeData.speedCounter
            Debug.Print("Start " & CStr(countStart))
            Timer1.Interval = 100
            Timer1.Enabled = True
        Else
            Button1.Text = "Start"
            Timer1.Enabled = False
        End If


    End Sub

    Public Sub updateForm()

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim countDiff As UInt16
        countCurrent = realTimeData.speedCounter
        ' The 16-bit counter wraps to 0 after 65535, so a lower reading is treated as one wrap:
        ' with a start of 65530 and a reading of 4, the difference is 65536 - 65530 + 4 = 10.
        If countCurrent < countStart Then
            countDiff = 65536 - countStart + countCurrent
        Else
            countDiff = countCurrent - countStart
        End If
        Label2.Text = "Count " & CStr(countDiff)
    End Sub
End Class
