''' <summary>
''' Toggles the button between "+" and "-" and raises GoMaximized or GoRestored with itself as
''' sender, so a container can enlarge or restore the panel.
''' </summary>
Public Class PlanCacheHitRatio

    Public Event GoMaximized(ByRef sender As Object)
    Public Event GoRestored(ByRef sender As Object)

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
