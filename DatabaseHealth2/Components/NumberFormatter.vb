Namespace Global.DatabaseHealthComponents

    ''' <summary>
    ''' Turns byte counts, second counts and large numbers into short texts for lists and charts.
    ''' </summary>
    Public Class NumberFormatter

        Private Shared ReadOnly byteUnits() As String = {"bytes", "KB", "MB", "GB", "TB", "PB"}

        ''' <summary>
        ''' 1536 gives "1.5 KB"; values under 1024 stay in bytes.
        ''' </summary>
        Public Shared Function BytesAsString(ByVal bytes As Long) As String
            Dim value As Double = bytes
            Dim unit As Integer = 0
            While Math.Abs(value) >= 1024 And unit < byteUnits.Length - 1
                value = value / 1024
                unit += 1
            End While
            If unit = 0 Then Return bytes.ToString() & " " & byteUnits(0)
            Return value.ToString("0.##") & " " & byteUnits(unit)
        End Function

        ''' <summary>
        ''' The largest two parts: 90061 gives "1d 1h", 3700 gives "1h 1m", 65 gives "1m 5s".
        ''' </summary>
        Public Shared Function SecondsAsAbbreviatedString(ByVal seconds As Long) As String
            Dim t As TimeSpan = TimeSpan.FromSeconds(seconds)
            If t.Days > 0 Then Return String.Format("{0}d {1}h", t.Days, t.Hours)
            If t.Hours > 0 Then Return String.Format("{0}h {1}m", t.Hours, t.Minutes)
            If t.Minutes > 0 Then Return String.Format("{0}m {1}s", t.Minutes, t.Seconds)
            Return String.Format("{0}s", t.Seconds)
        End Function

        ''' <summary>
        ''' 90061 gives "1 day, 1 hour, 1 minute"; parts that are zero are left out.
        ''' </summary>
        Public Shared Function SecondsAsString(ByVal seconds As Long) As String
            Dim t As TimeSpan = TimeSpan.FromSeconds(seconds)
            Dim parts As New List(Of String)
            If t.Days > 0 Then parts.Add(Plural(t.Days, "day"))
            If t.Hours > 0 Then parts.Add(Plural(t.Hours, "hour"))
            If t.Minutes > 0 Then parts.Add(Plural(t.Minutes, "minute"))
            If parts.Count = 0 Then parts.Add(Plural(t.Seconds, "second"))
            Return String.Join(", ", parts)
        End Function

        ''' <summary>
        ''' 3725 gives "1:02:05", 125 gives "2:05", and a day or more is prefixed with "Nd ".
        ''' </summary>
        Public Shared Function SecondsAsShortPreciseString(ByVal seconds As Long) As String
            Dim t As TimeSpan = TimeSpan.FromSeconds(seconds)
            Dim text As String
            If t.Hours > 0 Or t.Days > 0 Then
                text = String.Format("{0}:{1:00}:{2:00}", t.Hours, t.Minutes, t.Seconds)
            Else
                text = String.Format("{0}:{1:00}", t.Minutes, t.Seconds)
            End If
            If t.Days > 0 Then text = t.Days.ToString() & "d " & text
            Return text
        End Function

        ''' <summary>
        ''' As SecondsAsShortPreciseString, keeping hundredths: 125.5 gives "2:05.50".
        ''' </summary>
        Public Shared Function SecondsAsShortPreciseStringDecimal(ByVal seconds As Decimal) As String
            Dim whole As Long = CLng(Math.Floor(seconds))
            Return SecondsAsShortPreciseString(whole) & (seconds - whole).ToString(".00")
        End Function

        ''' <summary>
        ''' 1500 gives "1.5K", 2000000 gives "2M"; under 1000 the number itself.
        ''' </summary>
        Public Shared Function NumberAsAbbreviated(ByVal number As Long) As String
            Dim suffixes() As String = {"", "K", "M", "B", "T"}
            Dim value As Double = number
            Dim i As Integer = 0
            While Math.Abs(value) >= 1000 And i < suffixes.Length - 1
                value = value / 1000
                i += 1
            End While
            Return value.ToString("0.#") & suffixes(i)
        End Function

        Private Shared Function Plural(ByVal count As Integer, ByVal word As String) As String
            Return count.ToString() & " " & word & If(count = 1, "", "s")
        End Function

    End Class

End Namespace
