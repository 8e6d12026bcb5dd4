''' <summary>
''' Base for the test classes, holding the shared errors text and assertion helpers that signal
''' failure by throwing, which callers catch and turn into text.
''' </summary>
Public Class TestingBase

    Protected errors As String = ""

    ''' <summary>
    ''' Throws when the strings differ, so a call passes only on equal text.
    ''' </summary>
    Protected Sub AssertNotEqual(ByVal param1 As String, ByVal param2 As String)
        If (param1 <> param2) Then
            Throw New System.Exception("AssertNotEqual : " + param1 + "<>" + param2)
        End If
    End Sub

    ''' <summary>
    ''' Throws when the strings match.
    ''' </summary>
    Protected Sub AssertEqual(ByVal param1 As String, ByVal param2 As String)
        If (param1 = param2) Then
            Throw New System.Exception("AssertEqual : " + param1 + "<>" + param2)
        End If
    End Sub

    Protected Sub AssertIfFalse(ByVal booleanToCheck As Boolean)
        If (Not booleanToCheck) Then
            Throw New System.Exception("AssertIfFalse")
        End If
    End Sub

    Protected Sub AssertIfTrue(ByVal booleanToCheck As Boolean)
        If (booleanToCheck) Then
            Throw New System.Exception("AssertIfTrue")
        End If
    End Sub

    ''' <summary>
    ''' Adds blank lines after the message and stack trace so appended failures stay apart.
    ''' </summary>
    Protected Function HandleException(ByRef exception As Exception) As String

        Return "" & exception.Message _
          & vbCrLf & vbCrLf & exception.StackTrace _
          & vbCrLf & vbCrLf

    End Function

End Class
