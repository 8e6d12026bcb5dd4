' Maps names of UI elements and chart series positions to System.Drawing colors for the rest of
' the program. getColors lowercases a key and picks from one of two fixed tables according to
' MainForm.m_colorMode, so every screen that asks for the same key gets the same color in the
' current mode. getPaletteForCharts turns a series index into a fill color, and
' getForegroundPaletteForCharts gives the matching text color. No state is kept here; the only
' shared input is the mode flag, read again on each call.
Imports System.Drawing

Friend NotInheritable Class ColorHelper
    ''' <summary>
    ''' The offset parameter is never read, so text on every chart series is black: offset 0 and
    ''' offset 7 both give Color.Black.
    ''' </summary>
    Public Shared Function getForegroundPaletteForCharts(ByVal chartOffset As Integer) As Color
        Return Color.Black
    End Function

    ''' <summary>
    ''' Offsets 0 to 20 each have a case, and anything outside that range, including negatives,
    ''' falls to Case Else, so offset 21 or -1 gives LightGoldenrodYellow. Offsets 1 and 12 both
    ''' return CornflowerBlue, so two series at those positions share a fill.
    ''' </summary>
    Public Shared Function getPaletteForCharts(ByVal chartOffset As Integer) As Color
        Select Case chartOffset
            Case 0
                Return Color.Aquamarine
            Case 1
                Return Color.CornflowerBlue
            Case 2
                Return Color.MediumSlateBlue
            Case 3
                Return Color.Lime
            Case 4
                Return Color.Cornsilk
            Case 5
                Return Color.Thistle
            Case 6
                Return Color.Salmon
            Case 7
                ' FromArgb with three arguments builds a fully opaque color from red, green and
                ' blue.
                Return Color.FromArgb(255, 193, 204)
            Case 8
                Return Color.Magenta
            Case 9
                Return Color.Lavender
            Case 10
                Return Color.FromArgb(42, 82, 190)
            Case 11
                Return Color.AliceBlue
            Case 12
                Return Color.CornflowerBlue
            Case 13
                Return Color.FromArgb(54, 69, 79)
            Case 14
                Return Color.FromArgb(1, 121, 111)
            Case 15
                Return Color.Crimson
            Case 16
                Return Color.Sienna
            Case 17
                Return Color.Tomato
            Case 18
                Return Color.SkyBlue
            Case 19
                Return Color.YellowGreen
            Case 20
                Return Color.Peru
            Case Else
                Return Color.LightGoldenrodYellow
        End Select
    End Function

    ''' <summary>
    ''' Lookup is by string key, so a misspelled key still compiles and lands on the Pink branch at
    ''' the end of the chain. A Nothing key throws on ToLower before any lookup.
    ''' </summary>
    Public Shared Function getColors(ByVal colorType As String) As Color
        ' colorMode is set to 1 for dark 0 for light
        colorType = colorType.ToLower
        ' Only the value 1 selects the dark table, and 0 or any other value uses the light table.
        ' Example: with m_colorMode = 1, "WindowBackground" returns ARGB (26, 26, 26); with 0 it
        ' returns PaleGoldenrod.
        If MainForm.m_colorMode = 1 Then
            ' dark mode
            If colorType = "windowbackground" Then
                Return Color.FromArgb(26, 26, 26)
            ElseIf colorType = "serverpanelbackground" Then
                Return Color.SlateGray
            ElseIf colorType = "buttoncolor" Then
                Return Color.DarkGray
            ElseIf colorType = "heatmapbackground" Then
                Return Color.Gray
            ElseIf colorType = "horizontalpanelbackground" Then
                Return Color.FromArgb(105, 105, 105)
            ElseIf colorType = "horizontalpanelforeground" Then
                Return Color.White
            ElseIf colorType = "piechartbackground" Then
                Return Color.FromArgb(64, 64, 64)
            ElseIf colorType = "treeviewforeground" Then
                Return Color.White
            ElseIf colorType = "treeviewbackground" Then
                Return Color.FromArgb(64, 64, 64)
            ElseIf colorType = "listviewforeground" Then
                Return Color.White
            ElseIf colorType = "listviewbackground" Then
                Return Color.FromArgb(26, 26, 26)
            ElseIf colorType = "controlforecolor" Then
                Return Color.LightGray

            ElseIf colorType = "helpwindowbackground" Then
                Return Color.FromArgb(26, 26, 26)
            ElseIf colorType = "helpwindowforecolor" Then
                Return Color.LightGray

            ElseIf colorType = "nonefoundmessage" Then
                ' for example the label when no database is selected or when no blocking is occurring
                Return Color.IndianRed
                ' overview page
            ElseIf colorType = "overviewchartbackground" Then
                Return Color.FromArgb(105, 105, 105)
            ElseIf colorType = "chartpositive" Then
                Return Color.IndianRed
            ElseIf colorType = "chartnegative" Then
                Return Color.LightGreen
            ElseIf colorType = "chartneutral" Then
                Return Color.SkyBlue

            ElseIf colorType = "mouseovertext" Then
                Return Color.White

            ElseIf colorType = "databaseloginsquares" Then
                Return Color.SlateGray
            ElseIf colorType = "databaseloginsquaresselected" Then
                Return Color.SteelBlue
            Else
                Return Color.Pink
            End If
        Else
            ' light mode
            If colorType = "windowbackground" Then
                Return Color.PaleGoldenrod
            ElseIf colorType = "serverpanelbackground" Then
                Return Color.FromArgb(240, 180, 0)
            ElseIf colorType = "buttoncolor" Then
                Return Color.LightGray
            ElseIf colorType = "heatmapbackground" Then
                Return Color.White
            ElseIf colorType = "horizontalpanelbackground" Then
                Return Color.White
            ElseIf colorType = "horizontalpanelforeground" Then
                Return Color.Black
            ElseIf colorType = "piechartbackground" Then
                Return Color.White
            ElseIf colorType = "treeviewforeground" Then
                Return Color.Black
            ElseIf colorType = "treeviewbackground" Then
                Return Color.White
            ElseIf colorType = "listviewforeground" Then
                Return Color.Black
            ElseIf colorType = "listviewbackground" Then
                Return Color.White
            ElseIf colorType = "controlforecolor" Then
                Return Color.Black
            ElseIf colorType = "helpwindowbackground" Then
                Return Color.LightGray
            ElseIf colorType = "helpwindowforecolor" Then
                Return Color.Black
            ElseIf colorType = "nonefoundmessage" Then
                ' for example the label when no database is selected or when no blocking is occurring
                Return Color.IndianRed
                ' overview page
            ElseIf colorType = "overviewchartbackground" Then
                Return Color.White
            ElseIf colorType = "chartpositive" Then
                Return Color.IndianRed
            ElseIf colorType = "chartnegative" Then
                Return Color.LightGreen
            ElseIf colorType = "chartneutral" Then
                Return Color.SkyBlue

            ElseIf colorType = "mouseovertext" Then
                Return Color.Black

            ElseIf colorType = "databaseloginsquares" Then
                Return Color.AntiqueWhite
            ElseIf colorType = "databaseloginsquaresselected" Then
                Return Color.LightGreen
            Else
                Return Color.Pink
            End If
        End If
    End Function

End Class
