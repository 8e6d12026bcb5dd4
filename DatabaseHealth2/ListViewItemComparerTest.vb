' Tests ListViewItemComparer by building two ListViewItems whose Text and SubItems line up column
' by column, then comparing every column in both sort orders. Each Test method fills its two items
' and loops over the column indexes. It hands each pair to tryCompare, which builds a fresh
' comparer for that column and order and passes the result and the expected value, as strings, to
' AssertNotEqual. Failures are caught per comparison and per test and added to the inherited
' errors string, which RunTests clears first and returns, so one failing column does not stop the
' rest.
Imports System
Imports System.Data.Sql
Imports System.Data.SqlTypes
Imports System.Collections.Generic
Imports System.Windows.Forms

Public Class ListViewItemComparerTest
    Inherits TestingBase

    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>
    ''' Runs the six cases in a fixed order; each builds its own items, so the order only changes
    ''' the sequence of messages in the returned string.
    ''' </summary>
    Public Function RunTests() As String
        errors = ""
        Me.TestNumbersEqual()
        Me.TestNumbersNotEqual()
        Me.TestStringsEqual()
        Me.TestStringsNotEqual()
        Me.TestBytesEqual()
        Me.TestBytesNotEqual()

        Return errors
    End Function

    ''' <summary>
    ''' Order codes passed to the ListViewItemComparer constructor: 0 means ascending and 1 means
    ''' descending.
    ''' </summary>
    Private ASC As Integer = 0
    Private DESC As Integer = 1

    Protected Sub TestNumbersEqual()
        Try
            Dim item1 As New ListViewItem()
            Dim item2 As New ListViewItem()
            With item1
                .Text = "1"
                .SubItems.Add("2")
                .SubItems.Add("3")
                .SubItems.Add("4")
                .SubItems.Add("5")
            End With
            With item2
                .Text = "1"
                .SubItems.Add("2")
                .SubItems.Add("3")
                .SubItems.Add("4")
                .SubItems.Add("5")
            End With

            ' Column 0 is the item's Text and 1 to 4 are the four added SubItems, so the loop
            ' covers every column; identical values must give 0 whichever order is used.
            For i = 0 To 4
                tryCompare(item1, item2, i, DESC, 0)
                tryCompare(item1, item2, i, ASC, 0)
            Next
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

    Protected Sub TestNumbersNotEqual()
        Try
            Dim item1 As New ListViewItem()
            Dim item2 As New ListViewItem()
            With item1
                .Text = "1"
                .SubItems.Add("2")
                .SubItems.Add("3")
                .SubItems.Add("4")
                .SubItems.Add("5")
                .SubItems.Add("1")
            End With
            With item2
                .Text = "2"
                .SubItems.Add("3")
                .SubItems.Add("4")
                .SubItems.Add("5")
                .SubItems.Add("6")
                .SubItems.Add("10")
            End With

            ' item1 is smaller in every column, so descending must give 1 and ascending -1; for
            ' example, column 0 compares 1 with 2, and column 5 compares 1 with 10, which is
            ' smaller both as a number and as text.
            For i = 0 To 5
                tryCompare(item1, item2, i, DESC, 1)
                tryCompare(item1, item2, i, ASC, 0 - 1)
            Next
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub
    Protected Sub TestStringsEqual()
        Try
            Dim item1 As New ListViewItem()
            Dim item2 As New ListViewItem()
            With item1
                .Text = "dog"
                .SubItems.Add("fish")
                .SubItems.Add("cow")
                .SubItems.Add("chicken")
                .SubItems.Add("pig")
            End With
            With item2
                .Text = "dog"
                .SubItems.Add("fish")
                .SubItems.Add("cow")
                .SubItems.Add("chicken")
                .SubItems.Add("pig")
            End With

            For i = 0 To 4
                tryCompare(item1, item2, i, DESC, 0)
                tryCompare(item1, item2, i, ASC, 0)
            Next
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

    Protected Sub TestStringsNotEqual()
        Try
            Dim item1 As New ListViewItem()
            Dim item2 As New ListViewItem()
            With item1
                .Text = "apple"
                .SubItems.Add("dog")
                ' Only the trailing R differs, so the shorter string must sort first.
                .SubItems.Add("abcdefghijklmnopQ")
                .SubItems.Add("abc")
                ' A digit against a word: the test expects 5 to sort before five.
                .SubItems.Add("5")
                .SubItems.Add("1")
            End With
            With item2
                .Text = "banana"
                .SubItems.Add("fish")
                .SubItems.Add("abcdefghijklmnopQR")
                .SubItems.Add("abcd")
                .SubItems.Add("five")
                ' 1 against 99 is smaller both as a number and as text, so either kind of
                ' comparison must put item1 first.
                .SubItems.Add("99")
            End With

            For i = 0 To 5
                tryCompare(item1, item2, i, DESC, 1)
                tryCompare(item1, item2, i, ASC, 0 - 1)
            Next
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each column pairs two spellings of one size, with 1024 as the step between units: 1kb
    ''' against 1024b, 1mb against 1024k, and 1048576b against 1mb because 1048576 is 1024 times
    ''' 1024. The expected 0 means the comparer must read the units rather than compare the text.
    ''' </summary>
    Protected Sub TestBytesEqual()
        Try
            Dim item1 As New ListViewItem()
            Dim item2 As New ListViewItem()
            With item1
                .Text = "1kb"
                .SubItems.Add("1mb")
                .SubItems.Add("1gb")
                .SubItems.Add("1tb")
                .SubItems.Add("1pb")
                .SubItems.Add("1eb")
                .SubItems.Add("1048576b")
                .SubItems.Add("1048576kb")
                .SubItems.Add("1048576mb")
            End With
            With item2
                .Text = "1024b"
                .SubItems.Add("1024k")
                .SubItems.Add("1024mb")
                .SubItems.Add("1024gb")
                .SubItems.Add("1024tb")
                .SubItems.Add("1024pb")
                ' The last three columns cross two units at once: 1048576kb is 1gb and 1048576mb
                ' is 1tb.
                .SubItems.Add("1mb")
                .SubItems.Add("1gb")
                .SubItems.Add("1tb")
            End With

            For i = 0 To 8
                tryCompare(item1, item2, i, DESC, 0)
                tryCompare(item1, item2, i, ASC, 0)
            Next
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same item1 as TestBytesEqual, with each item2 column just above it, for example 2kb
    ''' over 1kb, 1025k over 1mb (1024k), and 2mb over 1048576b; item1 is therefore smaller in every
    ''' column.
    ''' </summary>
    Protected Sub TestBytesNotEqual()
        Try
            Dim item1 As New ListViewItem()
            Dim item2 As New ListViewItem()
            With item1
                .Text = "1kb"
                .SubItems.Add("1mb")
                .SubItems.Add("1gb")
                .SubItems.Add("1tb")
                .SubItems.Add("1pb")
                .SubItems.Add("1eb")
                .SubItems.Add("1048576b")
                .SubItems.Add("1048576kb")
                .SubItems.Add("1048576mb")
            End With
            With item2
                .Text = "2kb"
                .SubItems.Add("1025k")
                .SubItems.Add("1025mb")
                .SubItems.Add("1025gb")
                .SubItems.Add("1025tb")
                .SubItems.Add("1025pb")
                .SubItems.Add("2mb")
                .SubItems.Add("2gb")
                .SubItems.Add("2tb")
            End With

            For i = 0 To 8
                tryCompare(item1, item2, i, DESC, 1)
                tryCompare(item1, item2, i, ASC, 0 - 1)
            Next
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new comparer on each call, so column and order never carry over between checks;
    ''' CStr turns both integers into strings before AssertNotEqual receives them.
    ''' </summary>
    Private Sub tryCompare(ByRef item1 As ListViewItem, ByRef item2 As ListViewItem, ByVal column As Integer, ByVal order As Integer, ByVal expected As Integer)
        Try
            Dim comparer As New ListViewItemComparer(column, order)
            Dim returned As Integer = comparer.Compare(item1, item2)
            AssertNotEqual(CStr(returned), CStr(expected))
        Catch ex As Exception
            ' On failure, the column's text from both items is added to the message. If column is
            ' past the last SubItem, these reads throw again inside the Catch, and that exception
            ' goes to the calling test's own Catch.
            Dim s1 As String = item1.SubItems(column).Text
            Dim s2 As String = item2.SubItems(column).Text
            errors += "error comparing " + s1 + " to " + s2
            errors += HandleException(ex)
        End Try
    End Sub

End Class
