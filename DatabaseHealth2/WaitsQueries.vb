Public Class WaitsQueries

    Public Event GoMaximized(ByRef sender As Object)
    Public Event GoRestored(ByRef sender As Object)

    ''' <summary>
    ''' As in its sibling tiles, the button text holds the state: "+" means restored, "-" maximised.
    ''' Listeners do the resizing.
    ''' </summary>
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
