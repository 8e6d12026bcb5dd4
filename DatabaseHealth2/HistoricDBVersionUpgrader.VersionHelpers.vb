Imports System.Data.SqlClient
Imports System.Security.Cryptography

Partial Public Class HistoricDBVersionUpgrader
    ''' <summary>
    ''' Set only by the constructor. The helpers below each work on the open connection they are
    ''' given.
    ''' </summary>
    Private m_connectionString As String = ""
    ''' <summary>
    ''' Returns a row only when dbo.dbHealthDbVersion exists in the connection's current database.
    ''' </summary>
    Private m_tsqlCheckTableExists As String = "SELECT TABLE_NAME   FROM INFORMATION_SCHEMA.TABLES  WHERE TABLE_SCHEMA = 'dbo'    AND TABLE_NAME = 'dbHealthDbVersion'; -- DatabaseHealth "
    ''' <summary>
    ''' The wID identity column numbers rows in insertion order, and the latest-version query uses
    ''' that order to pick the newest row.
    ''' </summary>
    Private m_tsqlCreateHistoryTable As String = "CREATE TABLE dbo.dbHealthDbVersion (  [wID] [int] IDENTITY(1,1) NOT NULL,  Version varchar(30) NOT NULL,  InstallDate datetime NULL )  ON [PRIMARY]; -- DatabaseHealth"
    Private m_tsqlAddVersion As String = "INSERT INTO [dbo].[dbHealthDbVersion]  ([Version],[InstallDate]) VALUES (@VersionParam, GetDate()); -- DatabaseHealth "
    ''' <summary>
    ''' Reads the Version of the newest row (highest wID), always from the DBHealthHistory database,
    ''' whatever the connection's current database is.
    ''' </summary>
    Private m_tsqlLatestVersion As String = "SELECT top 1 [Version]   FROM [DBHealthHistory].[dbo].[dbHealthDbVersion]  ORDER BY wID desc; -- DatabaseHealth"
    ''' <summary>
    ''' Takes the first two characters of the product version and removes any dot, so "15.0.2000.5"
    ''' gives 15 and "9.00.1399" gives "9." and then 9.
    ''' </summary>
    Private m_tsqlGetSqlVersion As String = "SELECT CAST(REPLACE(SUBSTRING(CAST(SERVERPROPERTY('productversion') AS VARCHAR(1000)), 1, 2), '.', '') AS INTEGER) as Ver;"


    ''' <summary>
    ''' Turns CREATE into ALTER by replacing the exact uppercase phrase with its trailing space;
    ''' other spellings or spacing run unchanged. Exceptions go to the caller.
    ''' </summary>
    Public Sub upgradeSproc(ByRef hDBConnection As SqlConnection, strSprocIn As String)

        Dim newSproc As String = strSprocIn
        newSproc = newSproc.Replace("CREATE PROCEDURE ", "ALTER PROCEDURE ")
        newSproc = newSproc.Replace("CREATE FUNCTION ", "ALTER FUNCTION ")

        ' Allows up to 180 seconds, longer than the 30-second SqlCommand default.
        Dim cmd2 As New SqlCommand(newSproc, hDBConnection) With {
            .CommandTimeout = 180
        }
        cmd2.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Runs the script as given first. Any failure, such as the object already existing, is retried
    ''' in ALTER form, and errors from that retry reach the caller.
    ''' </summary>
    Public Sub createSproc(ByRef hDBConnection As SqlConnection, strSprocIn As String)
        Try
            Dim cmd2 As New SqlCommand(strSprocIn, hDBConnection)
            cmd2.ExecuteNonQuery()
        Catch ex As Exception
            upgradeSproc(hDBConnection, strSprocIn)
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 when the query fails or returns no row. DoEvents lets the UI process messages
    ''' around the blocking read.
    ''' </summary>
    Public Function getSqlServerVersion(ByRef hDBConnection As SqlConnection) As Integer
        Dim returnValue As Integer = 0
        Try
            Application.DoEvents()
            Dim cmd As New SqlCommand(m_tsqlGetSqlVersion, hDBConnection)
            Dim xrow As SqlDataReader = cmd.ExecuteReader()
            If xrow.Read() Then
                returnValue = CInt(xrow.Item("Ver"))
            End If
            xrow.Close()
            Application.DoEvents()
        Catch ex As Exception
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Returns "" when the table or database is missing, the query fails, or the table is empty.
    ''' </summary>
    Public Function getCurrentVersion(ByRef hDBConnection As SqlConnection) As String
        Dim returnValue As String = ""
        Try
            Application.DoEvents()
            Dim cmd As New SqlCommand(m_tsqlLatestVersion, hDBConnection)
            Dim xrow As SqlDataReader = cmd.ExecuteReader()
            If xrow.Read() Then
                returnValue = xrow.Item("Version")
            End If
            xrow.Close()
            Application.DoEvents()
        Catch ex As Exception
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Empty or non-numeric version text becomes 0; for example "" gives 0 and "12" gives 12.
    ''' </summary>
    Public Function getCurrentVersionInteger(ByRef hDBConnection As SqlConnection) As Integer
        Dim strVersion As String = getCurrentVersion(hDBConnection)
        Dim retval As Integer = 0

        Try
            retval = Convert.ToInt32(strVersion)
        Catch ex As Exception

        End Try

        Return retval

    End Function

    ''' <summary>
    ''' The row gets the server's current date. It goes into dbo.dbHealthDbVersion of the
    ''' connection's current database.
    ''' </summary>
    Public Sub insertAnotherVersion(ByRef hDBConnection As SqlClient.SqlConnection, strVersion As String)
        Dim cmd4 As New SqlClient.SqlCommand(m_tsqlAddVersion, hDBConnection)
        cmd4.Parameters.Add("@VersionParam", SqlDbType.VarChar)
        cmd4.Parameters("@VersionParam").Value = strVersion
        cmd4.ExecuteNonQuery()
    End Sub

    Public Sub New(connectString As String)
        MyBase.New()
        m_connectionString = connectString
    End Sub
End Class
