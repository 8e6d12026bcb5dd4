''' <summary>
''' Runs no checks: RunTests resets the inherited errors string and returns it empty.
''' </summary>
Public Class FormatterTest
    Inherits TestingBase

    Public Function RunTests() As String
        errors = ""



        Return errors
    End Function
End Class
