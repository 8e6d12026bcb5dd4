Public Class TempDBFilesAdvisor
    Inherits Form
    Public connectString As String
End Class
