Imports System.Data.SqlClient

Public Class Query

    ' This does not handle all exceptions, and needs to be better documented but it is
    ' working for now.  Usefully logging what strings set the various app in various
    ' ways (I.E. this is why such and such back fired) should be a goal of this problem.
    Public Function WrapExecuteReader(ByRef c As SqlCommand, Optional ByVal timeoutSeconds As Integer = 90) As SqlDataReader

        ' The timeout applies to this command only, and it is applied before the connection check.
        ' A caller that passes nothing gets 90 seconds.
        c.CommandTimeout = timeoutSeconds
        Dim R As SqlDataReader = Nothing

        Try
            ' With a connection that is not open, the command never runs and Nothing comes back,
            ' so callers must test for Nothing before reading.
            If c.Connection.State <> ConnectionState.Open Then
                Return Nothing
            End If
            R = c.ExecuteReader()
        Catch ex As Exception
            ' Timeouts and fatal connection errors, found by their message text, also return
            ' Nothing. Every other exception propagates.
            Dim loc As Integer = ex.Message.IndexOf("Timeout expired.")

            If loc = -1 Then
                loc = ex.Message.IndexOf("Internal connection fatal error.")
            End If

            If loc > -1 Then
                Return Nothing
            Else
                Throw ex
            End If
        End Try
        Return R

    End Function

    Public Sub setQueryParamVarchar(ByRef command As SqlCommand, ByVal paramName As String, ByVal paramValue As String)
        command.Parameters.Add(paramName, SqlDbType.VarChar)
        command.Parameters.Item(paramName).Value = paramValue
    End Sub

End Class
