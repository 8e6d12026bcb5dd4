Public Class BlockingMonitor
    Inherits Form
End Class
