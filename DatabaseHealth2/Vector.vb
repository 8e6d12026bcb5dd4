' Computes the end point of a segment from a start point, a length and an angle in degrees. The
' constructor calculates it at once; the setters do not recalculate, so calculateEndPoint must
' follow them.
Imports System.Math
Public Class Vector
    Private x As Integer = 0
    Private y As Integer = 0
    Private angle As Integer = 0
    Private length As Integer = 0
    Public endX As Integer =0
    Public endY As Integer = 0


    Sub setXY(x As Integer, y As Integer)
        Me.x = x
        Me.y = y
    End Sub
    Sub setAngle(angle As Integer)
        Me.angle = angle
    End Sub
    Sub setLength(length As Integer)
        Me.length = length
    End Sub

    Sub calculateEndPoint()
        Dim theta As Double = PI * angle / 180
        ' Results are rounded to Integer; for example, length 25 at 45 degrees gives 18.
        endX = x + length * cos(theta)
        endY = y + length * sin(theta)
    End Sub

    Public Sub New(x As Integer, y As Integer, length As Integer, angle As Integer)
        Me.x = x
        Me.y = y
        Me.length = length
        Me.angle = angle
        calculateEndPoint()
    End Sub
End Class
