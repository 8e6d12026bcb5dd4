' Reads and writes name/value rows in a Settings table over a connection the caller passes in; the
' connection is never opened or closed here, so it must already be open. GetValue returns the
' first matching row's Value, or the default when there is no row or an error occurs. SetValue
' uses that default to decide between INSERT and UPDATE, and GetValueAsInt converts the stored
' text to an Int32, with 0 for empty.
Imports System.Data.SqlClient

Public Class HistoricSettings
    Private m_sharedHistoryConnection As SqlConnection

    Sub New(ByRef historyConnection As SqlConnection)

        m_sharedHistoryConnection = historyConnection

    End Sub
    Public Sub SetValue(ByVal SettingName As String, ByVal SettingValue As String)
        Try
            ' GetValue returns this marker only when no row was read, so SetValue inserts in that
            ' case. A failed read also returns it and leads to an INSERT, and so does a stored
            ' value equal to the marker.
            Dim testValue = "-----TestValue------"
            Dim checkValue As String = Me.GetValue(SettingName, testValue)
            Dim sqlcommand As String
            If testValue = checkValue Then
                sqlcommand = "INSERT INTO [dbo].[Settings] ([Name], [Value]) values(@SettingName, @SettingValue);"
            Else
                sqlcommand = "UPDATE [dbo].[Settings] SET [Value] = @SettingValue WHERE [Name] = @SettingName;"
            End If
            Dim SettingCMD As New SqlCommand(sqlcommand, m_sharedHistoryConnection)
            SettingCMD.Parameters.Add("@SettingName", SqlDbType.VarChar)
            SettingCMD.Parameters("@SettingName").Value = SettingName



            SettingCMD.Parameters.Add("@SettingValue", SqlDbType.VarChar)
            SettingCMD.Parameters("@SettingValue").Value = SettingValue
            ' Failures, including a closed connection or a missing Settings table, are shown to
            ' the user.
            SettingCMD.ExecuteNonQuery()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Function GetValue(ByVal SettingName As String, Optional theDefault As String = "") As String
        Dim returnValue As String = theDefault
        Try
            Dim sqlcommand As String = "SELECT [Value] FROM [dbo].[Settings] WHERE [Name] = @SettingName;"
            Dim SettingCMD As New SqlCommand(sqlcommand, m_sharedHistoryConnection)
            SettingCMD.Parameters.Add("@SettingName", SqlDbType.VarChar)
            SettingCMD.Parameters("@SettingName").Value = SettingName
            ' The reader must be closed before the shared connection runs another command, because
            ' SetValue issues its INSERT or UPDATE on the same connection right after calling
            ' GetValue.
            Dim reader As SqlDataReader = SettingCMD.ExecuteReader
            If reader.Read Then
                returnValue = reader(0).ToString
            End If
            reader.Close()
        Catch ex As Exception

        End Try
        Return returnValue
    End Function

    Public Function GetValueAsInt(ByVal SettingName As String) As Integer
        Dim returnValue As Integer = 0
        Dim value As String = Me.GetValue(SettingName)
        If (Not value Is Nothing) AndAlso (value.Length > 0) Then
            ' Convert.ToInt32 throws on non-numeric text, and that exception is not caught here;
            ' only Nothing or "" map to 0.
            returnValue = System.Convert.ToInt32(value)
        End If
        Return returnValue
    End Function
End Class
