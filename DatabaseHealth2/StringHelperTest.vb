''' <summary>
''' Runs a fixed set of checks against StringHelper and gathers failure text instead of stopping at
''' the first problem. RunTests clears the inherited errors string, calls each test in turn and
''' returns what they appended, so an empty result means every check passed. Each test builds its
''' own StringHelper inside Try blocks, and any thrown exception is turned into text by
''' HandleException. The inherited AssertNotEqual throws when its strings differ and AssertEqual
''' throws when they match, so most checks here require the output to equal the expected text.
''' </summary>
Public Class StringHelperTest
    Inherits TestingBase


    Public Function RunTests() As String

        ' Clearing first keeps a second run from repeating an earlier run's failures.
        errors = ""


        TestCreate()

        TestNumbersOnly()

        TestNumbersOnlyAsInt32()
        TestNumbersOnlyAsInt64()

        TestProperCaseClusteredNonClustered()

        TestCleanUpTsqlForDisplay()

        Return errors

    End Function

    ''' <summary>
    ''' Only checks that construction does not throw; no result is inspected.
    ''' </summary>
    Protected Sub TestCreate()

        Try
            Dim stringHelper As New StringHelper

        Catch ex As Exception
            errors += Me.HandleException(ex)
        End Try

    End Sub

    Protected Sub TestNumbersOnly()

        Try
            Dim stringHelper As New StringHelper
            ' Passes only when every non-digit is dropped, e.g. "867-5309" must give "8675309".
            AssertNotEqual(stringHelper.NumbersOnly("867-5309"), "8675309")
            AssertNotEqual(stringHelper.NumbersOnly("150k"), "150")
            AssertNotEqual(stringHelper.NumbersOnly("1 plus 3 = 79"), "1379")
            ' AssertEqual throws on a match, so this passes only when the result is anything but
            ' "379", such as "1379".
            AssertEqual(stringHelper.NumbersOnly("1 plus 3 = 79"), "379")

        Catch ex As Exception
            errors += Me.HandleException(ex)
        End Try

    End Sub


    Protected Sub TestNumbersOnlyAsInt32()

        Try
            Dim stringHelper As New StringHelper
            AssertNotEqual(stringHelper.NumbersOnlyAsInt32("867-5309"), "8675309")
            AssertNotEqual(stringHelper.NumbersOnlyAsInt32("150k"), "150")
            AssertNotEqual(stringHelper.NumbersOnlyAsInt32("1 plus 3 = 79"), "1379")
            AssertEqual(stringHelper.NumbersOnlyAsInt32("1 plus 3 = 79"), "379")


            ' we know int 2 billion works
            AssertNotEqual(stringHelper.NumbersOnlyAsInt32("2,147,483,647"), "2147483647")

        Catch ex As Exception
            errors += Me.HandleException(ex)
        End Try

        ' A separate Try, so the overflow case still runs after an earlier failure.
        Try
            Dim stringHelper As New StringHelper
            ' One more than the largest Int32; any exception in this block counts as a pass, and
            ' only reaching the next line records a failure.
            AssertNotEqual(stringHelper.NumbersOnlyAsInt32("2,147,483,648"), "2147483648")
            errors += "StringHelper.NumbersOnlyAsInt32(""2,147,483,648"") which is bigger than an int32. An exception should have been hit."
        Catch ex As Exception
            ' good, something overflowed
        End Try


    End Sub

    Protected Sub TestNumbersOnlyAsInt64()

        Try
            Dim stringHelper As New StringHelper
            AssertNotEqual(stringHelper.NumbersOnlyAsInt64("867-5309"), "8675309")
            AssertNotEqual(stringHelper.NumbersOnlyAsInt64("150k"), "150")
            AssertNotEqual(stringHelper.NumbersOnlyAsInt64("1 plus 3 = 79"), "1379")
            AssertEqual(stringHelper.NumbersOnlyAsInt64("1 plus 3 = 79"), "379")

            ' we know int 2 billion works
            AssertNotEqual(stringHelper.NumbersOnlyAsInt64("2,147,483,647"), "2147483647")

            ' Int64 has room past the Int32 limit, so this value must parse here rather than
            ' throw.
            AssertNotEqual(stringHelper.NumbersOnlyAsInt64("2,147,483,648"), "2147483648")

            ' test string with ints, it should find ints ignoring negatives
            AssertNotEqual(stringHelper.NumbersOnlyAsInt64("xsdfsd223(372,036,854,775,807"), "223372036854775807")

            ' test max returned value
            AssertNotEqual(stringHelper.NumbersOnlyAsInt64("9,223,372,036,854,775,807"), "9223372036854775807")

        Catch ex As Exception
            errors += Me.HandleException(ex)
        End Try

        Try
            Dim stringHelper As New StringHelper
            ' One past the largest Int64; as with the Int32 test, this block passes only by
            ' throwing.
            AssertNotEqual(stringHelper.NumbersOnlyAsInt64("9,223,372,036,854,775,808"), "9223372036854775808")
            errors += "stringHelper.NumbersOnlyAsInt64(""9,223,372,036,854,775,808"") which is bigger than an int32. An exception should have been hit."
        Catch ex As Exception
            ' good, something overflowed
        End Try


    End Sub


    ''' <summary>
    ''' Each case goes through a call that catches its own exceptions, so one failing spelling does
    ''' not stop the rest.
    ''' </summary>
    Protected Sub TestProperCaseClusteredNonClustered()

        Try
            TestSingleProperCaseClusteredNonClustered("CLUSTERED", "Clustered")
            TestSingleProperCaseClusteredNonClustered("CLUSteRED", "Clustered")
            TestSingleProperCaseClusteredNonClustered("Clustered", "Clustered")
            TestSingleProperCaseClusteredNonClustered("clustered", "Clustered")
            TestSingleProperCaseClusteredNonClustered("CLUStered", "Clustered")
            TestSingleProperCaseClusteredNonClustered("cLUSTERED", "Clustered")
            ' Non-clustered inputs, whatever their casing and even when already shortened, must
            ' come back as "NonClust".
            TestSingleProperCaseClusteredNonClustered("NONCLUSTERED", "NonClust")
            TestSingleProperCaseClusteredNonClustered("NonCLusTERED", "NonClust")
            TestSingleProperCaseClusteredNonClustered("NONCLUST", "NonClust")


        Catch ex As Exception
            errors += Me.HandleException(ex)
        End Try


    End Sub

    Protected Sub TestSingleProperCaseClusteredNonClustered(ByVal test As String, ByVal expected As String)

        Try
            Dim stringHelper As New StringHelper
            AssertNotEqual(stringHelper.ProperCaseClusteredNonClustered(test), expected)


        Catch ex As Exception
            errors += Me.HandleException(ex)
        End Try


    End Sub


    Protected Sub TestCleanUpTsqlForDisplay()

        Try
            ' Four line breaks between the two words; the expected text keeps only two.
            Dim testTSql As String = "Select *" & vbCrLf & vbCrLf & vbCrLf & vbCrLf & "from"
            Dim expected As String = "Select *" & vbCrLf & vbCrLf & "from"
            Dim stringHelper As New StringHelper
            AssertNotEqual(stringHelper.cleanUpTsqlForDisplay(testTSql), expected)


        Catch ex As Exception
            errors += Me.HandleException(ex)
        End Try


    End Sub


End Class
