''' <summary>
''' Exercises the Database class with fixed data-source and database-name strings: construction and
''' getters, the built full data-source string, the = and &lt;&gt; operators over every pairing of
''' two sources and two names, a repeated-allocation loop, and server-name extraction from
''' connection strings. RunTests clears the inherited errors string, runs each check in turn and
''' returns whatever text they appended. Each check catches its own exceptions and appends
''' HandleException's text, so one failing check does not stop the checks after it.
''' </summary>
Public Class DatabaseTest
    Inherits TestingBase

    Public Function RunTests() As String
        ' errors is inherited shared state; resetting it here keeps a second RunTests call on the
        ' same instance from returning the previous run's messages.
        errors = ""

        TestCreate()
        TestFullDataSourceName()
        TestEqualsOperators()
        TestNotEqualsOperators()
        TestMemoryLeak()

        TestGetServerNameFromConnectString()

        Return errors
    End Function

    Protected Sub TestCreate()
        Try
            Dim dataSource As String = "MyDataSource"
            Dim databaseName As String = "myDB"
            ' The two strings differ so the cross comparisons below can tell a getter that returns
            ' the wrong constructor argument from one that returns the right one.
            Dim db As New Database(dataSource, databaseName)

            AssertNotEqual(dataSource, db.getDataSource())
            AssertNotEqual(databaseName, db.getDatabaseName())

            AssertEqual(dataSource, databaseName)
            AssertEqual(databaseName, db.getDataSource())
            AssertEqual(dataSource, db.getDatabaseName())
        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
    End Sub

    Protected Sub TestFullDataSourceName()
        Try
            Dim dataSource As String = "MyDataSource"
            Dim databaseName As String = "myDB"
            ' The source, then the fixed App and database keys, then the name, e.g.
            ' MyDataSource;App=Database Health Monitor;database=myDB.
            Dim fullDataSource As String = dataSource & ";App=Database Health Monitor;database=" & databaseName
            Dim db As New Database(dataSource, databaseName)

            AssertNotEqual(fullDataSource, db.getFullDataSourceString())
        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
    End Sub

    Protected Sub TestEqualsOperators()
        Try
            Dim dataSource1 As String = "MyDataSource"
            Dim databaseName1 As String = "myDB"
            Dim dataSource2 As String = "AnotherDataSource"
            Dim databaseName2 As String = "AnotherDB"
            Dim db1 As New Database(dataSource1, databaseName1)
            Dim db1a As New Database(dataSource1, databaseName1)
            Dim db2 As New Database(dataSource2, databaseName2)
            ' db3 and db4 each share only the source or only the name with db1, so these pairs
            ' separate an operator that compares both fields from one that compares either alone.
            Dim db3 As New Database(dataSource1, databaseName2)
            Dim db4 As New Database(dataSource2, databaseName1)

            ' Both operand orders are checked for the matching pair and for each mismatched pair,
            ' so an operator that gives different answers by side shows up.
            AssertIfFalse(db1 = db1a)
            AssertIfFalse(db1a = db1)
            AssertIfTrue(db1 = db2)
            AssertIfTrue(db1a = db2)
            AssertIfTrue(db2 = db1)
            AssertIfTrue(db2 = db1a)
            AssertIfTrue(db3 = db1)
            AssertIfTrue(db1 = db3)
            AssertIfTrue(db4 = db1)
            AssertIfTrue(db1 = db4)
            AssertIfTrue(db3 = db4)
        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
    End Sub

    Protected Sub TestNotEqualsOperators()
        Try
            Dim dataSource1 As String = "MyDataSource"
            Dim databaseName1 As String = "myDB"
            Dim dataSource2 As String = "AnotherDataSource"
            Dim databaseName2 As String = "AnotherDB"
            Dim db1 As New Database(dataSource1, databaseName1)
            Dim db1a As New Database(dataSource1, databaseName1)
            Dim db2 As New Database(dataSource2, databaseName2)
            Dim db3 As New Database(dataSource1, databaseName2)
            Dim db4 As New Database(dataSource2, databaseName1)

            ' Each object is first compared with itself, then every mismatched pair, including db3
            ' and db4 in both orders.
            AssertIfTrue(db1 <> db1)
            AssertIfTrue(db1a <> db1a)
            AssertIfTrue(db2 <> db2)
            AssertIfFalse(db1 <> db2)
            AssertIfFalse(db1a <> db2)
            AssertIfFalse(db1 <> db3)
            AssertIfFalse(db1 <> db4)
            AssertIfFalse(db1a <> db3)
            AssertIfFalse(db1a <> db4)
            AssertIfFalse(db2 <> db3)
            AssertIfFalse(db2 <> db4)
            AssertIfFalse(db4 <> db3)
            AssertIfFalse(db3 <> db4)
        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
    End Sub

    Protected Sub TestMemoryLeak()
        Try
            Dim dataSource As String = "MyDataSource"
            Dim databaseName As String = "myDB"
            Dim db As Database
            Dim i As Integer = 1

            ' i runs 1 through 10,000,000, and each pass builds two instances while dropping the
            ' previous reference, 20,000,000 constructions in all; there is no assertion, so only
            ' an exception such as running out of memory reaches the catch.
            Do
                db = New Database(dataSource, databaseName)
                db = New Database(dataSource, databaseName)
                i += 1
            Loop While i <= 10000000

        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
    End Sub

    Protected Sub TestGetServerNameFromConnectString()
        Try
            ' Cases cover a plain host, a host with digits, and host\instance names followed by
            ' either login keys or integrated-security keys; each expected value is the text
            ' between server= and the next semicolon.
            TestSingleGetServerNameFromConnectString("server=reno;user id=sa;Password=xxxxx", "reno")
            TestSingleGetServerNameFromConnectString("server=win12sql14;user id=sa;Password=xxxx", "win12sql14")
            TestSingleGetServerNameFromConnectString("server=win7pro\case_accent;user id=sa;Password=xx!xx", "win7pro\case_accent")
            TestSingleGetServerNameFromConnectString("server=xps8500\sql12;Integrated Security=SSPI;Persist Security Info=False", "xps8500\sql12")
        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
    End Sub

    Protected Sub TestSingleGetServerNameFromConnectString(dataSourceName As String, expectedresult As String)
        Try
            Dim dbname = "myDB"
            ' The whole connection string goes in as the data source, so
            ' getServerNameFromConnectString works from what the constructor stored.
            Dim db As New Database(dataSourceName, dbname)

            AssertNotEqual(db.getServerNameFromConnectString(), expectedresult)
        Catch ex As Exception
            errors &= HandleException(ex)
        End Try
    End Sub


End Class
