''' <summary>
''' Test base that keeps a reference to the dialog showing the tests.
''' </summary>
Public Class TestingUI
    Inherits TestingBase

    Protected displayTestsDialog As DisplayTestsDialog

    Public Sub setParentDialog(ByRef displayTestsDialog As DisplayTestsDialog)
        Me.displayTestsDialog = displayTestsDialog
    End Sub

    ''' <summary>
    ''' Sleeps in 100 ms steps while pumping window messages, keeping the form responsive.
    ''' </summary>
    Public Sub delay(ByVal PauseMilliseconds As Integer)

        Dim time As Integer = Environment.TickCount
        While ((time + PauseMilliseconds) > Environment.TickCount)
            Application.DoEvents()
            System.Threading.Thread.Sleep(100)
        End While

    End Sub

    
End Class
