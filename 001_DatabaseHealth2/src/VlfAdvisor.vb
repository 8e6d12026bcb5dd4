Public Class VlfAdvisor
    Inherits Form
End Class
