''' <summary>
''' Toggles between maximized and restored states, using the button's own text as the state: "+"
''' switches to "-" and raises GoMaximized with this instance; otherwise it reverts and raises
''' GoRestored.
''' </summary>
Public Class CpuLoad

    Public Event GoMaximized(ByRef sender)
    Public Event GoRestored(ByRef sender)

    Private Sub MaxRestoreButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MaxRestoreButton.Click
        If MaxRestoreButton.Text = "+" Then
            MaxRestoreButton.Text = "-"
            RaiseEvent GoMaximized(Me)
        Else
            MaxRestoreButton.Text = "+"
            RaiseEvent GoRestored(Me)
        End If
    End Sub
End Class
