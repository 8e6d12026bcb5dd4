<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class EnhancedListView
    Inherits System.Windows.Forms.ListView

End Class
