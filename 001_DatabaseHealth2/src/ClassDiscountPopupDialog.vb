Public Class ClassDiscountPopupDialog
    Inherits Form
End Class
