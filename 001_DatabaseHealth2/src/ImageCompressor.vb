Public Class ImageCompressor
    Inherits Form
    Public table As String
    Public database As Database
End Class
