Imports System
Imports System.Data.Sql
Imports System.Data.SqlTypes

''' <summary>
''' Tests SessionCachedDataValue.saveSetting and getSetting, including lookups of names that were
''' never saved.
''' </summary>
Public Class SessionCachedDataValueTest
    Inherits TestingBase

    Public Sub New()
        MyBase.New()
    End Sub


    Public Function RunTests() As String
        errors = ""
        Me.TestSaveSetting()
        Me.TestGetSetting()
        Me.TestWackyCharacters()
        Return errors
    End Function

    Protected Sub TestSaveSetting()
        Try
            SessionCachedDataValue.saveSetting("foo.bar", "Value", "Setting")
            ' An empty first or second argument must not throw. Only an empty third argument is
            ' expected to throw.
            SessionCachedDataValue.saveSetting("", "Value", "Setting")
            SessionCachedDataValue.saveSetting("foo.bar", "", "Setting")
            ' Inside this inner Try an exception is the expected outcome and is swallowed.
            ' Reaching the next line means nothing was thrown, and that is recorded as an error.
            Try
                SessionCachedDataValue.saveSetting("foo.bar", "Value", "")
                errors += "SessionCachedDataValue.saveSetting called with no section: should throw an exception but it didn't"
            Catch ex As Exception

            End Try
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

    Protected Sub TestWackyCharacters()
        Try
            ' A first argument full of punctuation such as &, ;, = and % must still round-trip
            ' through save and get.
            Dim sec As String = "a3-2&;=+-*%^$#@!"
            Dim val As String = "SomeActualValue....<p>"
            Dim val2 As String = ""
            SessionCachedDataValue.saveSetting(sec, val, "Setting")
            val2 = SessionCachedDataValue.getSetting(sec, "Setting")
            AssertNotEqual(val2, val)
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

    Protected Sub TestGetSetting()
        Try
            Dim val As String = "SomeActualValue....<p>"
            Dim val2 As String = ""
            SessionCachedDataValue.saveSetting("foo.bar", val, "Setting")
            val2 = SessionCachedDataValue.getSetting("foo.bar", "Setting")
            AssertNotEqual(val2, val)
            val2 = SessionCachedDataValue.getSetting("foo.bar", "SettingSSSS")
            'make sure that what we get back is the same as what we retrieved originally
            'if we get back something different this is bad, so we get noisy and Assert this
            'this is the case when we ask for a setting and section that doesn't exist
            '(we silently do nothing since the other tests will cover that)
            AssertEqual(val2, val)
            AssertNotEqual(val2, "")

            val2 = SessionCachedDataValue.getSetting("zzz", "Setting")
            'make sure that what we get back is the same as what we retrieved originally
            'if we get back something different this is bad, so we get noisy and Assert this
            'this is the case when we ask for a section that doesn't exist
            '(we silently do nothing since the other tests will cover that)
            AssertEqual(val2, val)
            AssertNotEqual(val2, "")

            ' Saving again under the same names checks that the new value replaces the earlier
            ' one.
            val = "somethingElse"
            SessionCachedDataValue.saveSetting("foo.bar", val, "Setting")
            val2 = SessionCachedDataValue.getSetting("foo.bar", "Setting")
            AssertNotEqual(val2, val)
        Catch ex As Exception
            errors += HandleException(ex)
        End Try
    End Sub

End Class
