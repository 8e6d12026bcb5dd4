''' <summary>
''' Orders ListView rows by the text of one column, padded so that short numbers compare correctly
''' as text.
''' </summary>
Public Class ListViewNumericColumnSorter
    Implements IComparer

    Private ColumnToSort As Integer
    Private OrderOfSort As SortOrder
    Private ObjectCompare As CaseInsensitiveComparer


    Public Sub New()
        ' Initialize the column to '0'.
        ColumnToSort = 0
        ' Initialize the sort order to 'none'.
        OrderOfSort = SortOrder.None
        ' Initialize the CaseInsensitiveComparer object.
        ObjectCompare = New CaseInsensitiveComparer()
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim compareResult As Integer
        Dim listviewX As ListViewItem
        Dim listviewY As ListViewItem

        ' Cast the objects to be compared to ListViewItem objects
        listviewX = CType(x, ListViewItem)
        listviewY = CType(y, ListViewItem)

        ' SortColumn must be a valid sub-item index for every row, or SubItems throws.
        Dim stringX As String = listviewX.SubItems(ColumnToSort).Text
        Dim stringY As String = listviewY.SubItems(ColumnToSort).Text
        ' Left-pads with zeros until there are three digits before the dot, or a length of three
        ' when there is no dot. For example, "5.2" becomes "005.2", "12" becomes "012", and an
        ' empty cell becomes "000". Longer values are left unchanged, so alignment only covers up
        ' to three integer digits.
        While stringX.IndexOf(".") < 3 AndAlso (stringX.IndexOf(".") >= 0 OrElse stringX.Length < 3)
            stringX = "0" & stringX
        End While
        While stringY.IndexOf(".") < 3 AndAlso (stringY.IndexOf(".") >= 0 OrElse stringY.Length < 3)
            stringY = "0" & stringY
        End While
        compareResult = ObjectCompare.Compare(stringX, stringY)
        ' With SortOrder.None, every pair compares equal.
        If OrderOfSort = SortOrder.Ascending Then
            ' Ascending sort is selected,
            ' return normal result of compare operation.
            Compare = compareResult
        ElseIf OrderOfSort = SortOrder.Descending Then
            ' Descending sort is selected,
            ' return negative result of compare operation. 
            Compare = (-compareResult)
        Else
            ' Return '0' to indicate no change made in the order. 
            Compare = 0
        End If

    End Function

    ' Sort Column 
    Public Property SortColumn() As Integer
        Set(ByVal Value As Integer)
            ColumnToSort = Value
        End Set
        Get
            Return ColumnToSort
        End Get

    End Property

    ' Order of sorting
    Public Property Order() As SortOrder
        Set(ByVal Value As SortOrder)
            OrderOfSort = Value
        End Set
        Get
            Return OrderOfSort
        End Get
    End Property


End Class
