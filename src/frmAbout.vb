''' <summary>
''' Help > About: the program's title and version, closed with Ok.
''' </summary>
Public Class frmAbout
    Inherits System.Windows.Forms.Form

    Private okButton As Button

    Public Sub New()

        Dim myLabel As New Label

        Me.Text = "About"
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent

        With myLabel
            .AutoSize = True
            .Text = msgBoxTitle & vbCrLf & vbCrLf & "Version " & versionString
            .Location = New Point(20, 20)
        End With
        Me.Controls.Add(myLabel)

        okButton = New Button
        With okButton
            .Text = "Ok"
            .DialogResult = DialogResult.OK
            .Location = New Point(20, myLabel.Bottom + 20)
        End With
        Me.Controls.Add(okButton)
        Me.AcceptButton = okButton

        ' The width is the label's right edge plus a 20-pixel margin, but never under 200; the
        ' height leaves 20 pixels under the button.
        Me.ClientSize = New Size(Math.Max(200, myLabel.Right + 20), okButton.Bottom + 20)
        ' The / gives a Double that is rounded on assignment, so a 200-pixel client and a 75-pixel
        ' button give 62.5, set as 62.
        okButton.Left = (Me.ClientSize.Width - okButton.Width) / 2

    End Sub

End Class
