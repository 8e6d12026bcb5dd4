Public Class StringHelper
    ''' <summary>
    ''' Keeps only the digits 0 to 9, in order, so "v10.50-a" gives "1050" and any sign or decimal
    ''' point is lost. The digits are stripped first to find every other character, then each of
    ''' those is removed from the input. Empty or Nothing input gives "".
    ''' </summary>
    Public Function NumbersOnly(ByVal inputString As String) As String
        Dim strNums As String = inputString + " "
        Dim valString As String = strNums
        valString = Replace(valString, "1", "")
        valString = Replace(valString, "2", "")
        valString = Replace(valString, "3", "")
        valString = Replace(valString, "4", "")
        valString = Replace(valString, "5", "")
        valString = Replace(valString, "6", "")
        valString = Replace(valString, "7", "")
        valString = Replace(valString, "8", "")
        valString = Replace(valString, "9", "")
        valString = Replace(valString, "0", "")
        If (valString.Length > 0) Then
            For i As Integer = 0 To valString.Length - 1
                strNums = Replace(strNums, valString.Substring(i, 1), "")
            Next
        End If
        Return If(strNums, "")
    End Function
    ''' <summary>
    ''' Throws when no digits remain, since "" cannot be parsed, or when the number is past Int32
    ''' range.
    ''' </summary>
    Public Function NumbersOnlyAsInt32(ByVal inputString As String) As Int32
        Return Convert.ToInt32(NumbersOnly(inputString))
    End Function
    Public Function NumbersOnlyAsInt64(ByVal inputString As String) As Int64
        Return Convert.ToInt64(NumbersOnly(inputString))
    End Function
    ''' <summary>
    ''' Upper-casing first lets any casing match, so "nonclustered" becomes "NonClust".
    ''' </summary>
    Public Function ProperCaseClusteredNonClustered(ByRef strInput As String) As String
        Dim properInput As String = ""
        properInput = strInput.ToString.ToUpper.Replace("CLUSTERED", "Clustered").Replace("NONClustered", "NonClust")
        If properInput.ToUpper = "NONCLUST" Then
            properInput = "NonClust"
        End If
        Return properInput
    End Function
    Public Function cleanUpTsqlForDisplay(ByVal query As String) As String
        'It is impossible to get carraige returns in XML.  Carraige returns are to be replaced by the same 
        'number of line feeds.  However, SQL Server opens the carraige return as necessary, which leaves us with
        'a bunch of extra blank lines.  Also TSQL puts an extra blank line where a carraige return occurs,
        'probably to make the code easier to read.  The extra blank lines are suppressed.
        'I don't trust this function, if you ever look at it again, test it thorougly.
        query = query.Replace(Chr(13) + Chr(10), Chr(13))
        ' Runs after CRLF is folded to CR, so a CRLF does not turn into two breaks.
        query = query.Replace(Chr(10), Chr(13))
        ' Shrinks runs of CRs, so five CRs become three and then two. Long runs can keep more:
        ' forty CRs end as three.
        query = query.Replace(Chr(13) + Chr(13) + Chr(13) + Chr(13), Chr(13) + Chr(13))
        query = query.Replace(Chr(13) + Chr(13) + Chr(13) + Chr(13), Chr(13) + Chr(13))
        query = query.Replace(Chr(13) + Chr(13) + Chr(13) + Chr(13), Chr(13) + Chr(13))
        query = query.Replace(Chr(13) + Chr(13) + Chr(13), Chr(13) + Chr(13))
        query = query.Replace(Chr(13) + Chr(13) + Chr(13), Chr(13) + Chr(13))
        ' Turned back into CRLF for display.
        query = query.Replace(Chr(13), Chr(13) + Chr(10))
        Return query
    End Function
End Class
