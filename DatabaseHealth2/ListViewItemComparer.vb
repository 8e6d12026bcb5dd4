Imports System.Text.RegularExpressions

''' <summary>
''' Sorts ListView rows by the text of one column. It tries dates, then numbers with size units,
''' then plain string order. An order of 1 reverses the result.
''' </summary>
Class ListViewItemComparer
    Implements IComparer

    Private m_col As Integer = 0
    Private m_order As Integer = 0

    Public Sub New()

    End Sub

    Public Sub New(ByVal column As Integer, ByVal order As Integer)
        m_col = column
        m_order = order
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim result As Integer = 0
        ' m_col must be a valid subitem index in both rows, or SubItems throws.
        Dim sx As String = DirectCast(x, System.Windows.Forms.ListViewItem).SubItems(m_col).Text
        Dim sy As String = DirectCast(y, System.Windows.Forms.ListViewItem).SubItems(m_col).Text

        ' Identical text compares as equal without any parsing.
        If 0 <> StrComp(sx, sy) Then

            ' Note: Someday we might want to canonicalize all numeric inputs to the
            ' same format strings, but this is a semantic difference that makes the sort
            ' difficult and need not be wrested out of the data.  Can you spell silver bullet?
            '
            ' This block of code tries to sort 8/20 and "Sep 20" as dates. It will also 
            ' sort numbers and the like.

            Dim alreadySorted As Boolean = False
            ' Only sx is tested against these patterns, and they are not anchored. Any digit/digit
            ' pair anywhere in the text, such as 8/20, sends the pair down the date branch.
            Dim datePattern1 As String = "(\d?\d\/\d)\.*"
            Dim datePattern2 As String = "([a-zA-Z][a-zA-Z][a-zA-Z]) (\d?\d?) (\d?\d?)\.*"
            Dim r1 As New System.Text.RegularExpressions.Regex(datePattern1, RegexOptions.IgnoreCase)
            Dim r2 As New System.Text.RegularExpressions.Regex(datePattern2, RegexOptions.IgnoreCase)
            Dim m1 As Match = r1.Match(sx)
            Dim m2 As Match = r2.Match(sx)

            If (Not m1.Success) And (Not m2.Success) Then

                ' sort a number or a number with a bandwidth counter at the end (km/sec).  Note, this is not likely
                ' to sort 30 Mb versus 1250 Kb - not attempted here.  I have no pattern to it:

                ' It is more likely to sort a number as the metric Petabytes, Terrabytes, etc for display and then do
                ' the conversion to do the sort. 

                Dim numberPattern As String = "(\-?\d+\.?\d*)\.*"
                Dim r As New System.Text.RegularExpressions.Regex(numberPattern, RegexOptions.IgnoreCase)
                ' Takes the first number in the text, e.g. "1.5" from "1.5 GB". The fraction is
                ' kept through scaling.
                Dim m As Match = r.Match(sx)

                If (m.Success) Then
                    Dim xn As String = m.Groups(1).ToString()
                    m = r.Match(sy)
                    If (m.Success) Then
                        Dim yn As String = m.Groups(1).ToString()

                        Try
                            Dim v1 As Double = CDbl(xn)
                            Dim v2 As Double = CDbl(yn)

                            sx = sx.ToLower

                            ' A lone k anywhere also counts as kilobytes, but only when
                            ' no other unit is found.
                            If InStr(sx, "kb") > 0 Then
                                v1 = v1 * 1024
                            ElseIf InStr(sx, "mb") > 0 Then
                                v1 = v1 * 1024 * 1024
                            ElseIf InStr(sx, "gb") > 0 Then
                                v1 = v1 * 1024 * 1024 * 1024
                            ElseIf InStr(sx, "tb") > 0 Then
                                v1 = v1 * 1024 * 1024 * 1024 * 1024
                            ElseIf InStr(sx, "pb") > 0 Then
                                v1 = v1 * 1024 * 1024 * 1024 * 1024 * 1024
                            ElseIf InStr(sx, "eb") > 0 Then
                                v1 = v1 * 1024 * 1024 * 1024 * 1024 * 1024 * 1024
                            ElseIf InStr(sx, "k") > 0 Then
                                v1 = v1 * 1024
                            End If

                            sy = sy.ToLower

                            If InStr(sy, "kb") > 0 Then
                                v2 = v2 * 1024
                            ElseIf InStr(sy, "mb") > 0 Then
                                v2 = v2 * 1024 * 1024
                            ElseIf InStr(sy, "gb") > 0 Then
                                v2 = v2 * 1024 * 1024 * 1024
                            ElseIf InStr(sy, "tb") > 0 Then
                                v2 = v2 * 1024 * 1024 * 1024 * 1024
                            ElseIf InStr(sy, "pb") > 0 Then
                                v2 = v2 * 1024 * 1024 * 1024 * 1024 * 1024
                            ElseIf InStr(sy, "eb") > 0 Then
                                v2 = v2 * 1024 * 1024 * 1024 * 1024 * 1024 * 1024
                            ElseIf InStr(sy, "k") > 0 Then
                                v2 = v2 * 1024
                            End If

                            If (v1 - v2) < 0 Then
                                result = -1
                            ElseIf (v1 - v2) > 0 Then
                                result = 1
                            Else
                                result = 0
                            End If
                            alreadySorted = True
                        Catch ex As Exception
                            result = 0
                        End Try
                    End If

                End If
            Else
                ' Sort the alpha in the DateTime format in sx and sy

                Try
                    ' Parsing follows the current culture. If either side fails, the string
                    ' comparison below decides.
                    Dim d1 As DateTime = DateTime.Parse(sx)
                    Dim d2 As DateTime = DateTime.Parse(sy)

                    ' Dates sort newest first, the later date getting -1, which is the reverse of
                    ' the numeric branch.
                    If d1 > d2 Then
                        result = -1                 ' Return a value < 0 
                    ElseIf d1 < d2 Then
                        result = 1                  ' Return a value > 0
                    Else
                        result = 0
                    End If
                    alreadySorted = True
                Catch ex As Exception

                End Try

            End If

            ' Fallback for text with no number, unparsable dates or overflow. String.Compare is
            ' culture-sensitive.
            If Not alreadySorted Then
                ' We do not want the integer return value from compare.
                ' For example: 16 Marsh is different than 17 April - OK?
                result = String.Compare(sx, sy)
            End If

            ' An order of 1 means reversed. Any other value keeps the computed order.
            If m_order = 1 Then
                result = -result
            End If

        End If

        Return result

    End Function

End Class
