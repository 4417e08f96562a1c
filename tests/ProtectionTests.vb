Imports Project1

' The copy protection's start-up bookkeeping and registration-code rules, through
' RegKeys and the registry stand-in.
Public Class ProtectionTests
    ''' <summary>
    ''' Trial holds the readable counters; Record holds the encoded copy in Registration0.
    ''' </summary>
    Private Const Trial As String = "Software\lanriBex\0.71"
    Private Const Record As String = "Software\C07d5D\0.71"
    ''' <summary>
    ''' Today's OLE Automation day number, the form in which the stored dates are written.
    ''' </summary>
    Private ReadOnly today As Long = CLng(Now.ToOADate)

    Public Sub New()
        Environment.SetEnvironmentVariable("STUB_REGISTRY", Ui.NewFolder())
        ' Set in every constructor because the registration code depends on the product, and one
        ' test changes it.
        Protection.Protection_Product = "lanriBex bpmToMidi"
    End Sub

    Private Shared Function Value(ByVal key As String, ByVal name As String) As String
        Return RegKeys.GetKeyValue(RegKeys.HKEY_LOCAL_MACHINE, key, name)
    End Function

    Private Shared Sub Store(ByVal key As String, ByVal name As String, ByVal data As String)
        Assert.True(RegKeys.UpdateKey(RegKeys.HKEY_LOCAL_MACHINE, key, name, data))
    End Sub

    Private Shared Function RecordOf(ByVal firstDate As Long, ByVal lastDate As Long, ByVal days As Integer, ByVal install As Integer) As String
        ' Four six-digit fields joined by "-" make 27 characters. Days and install are stored as
        ' 37316 minus the count, so 3 days gives "037313".
        Return Format(firstDate, "000000") & "-" & Format(lastDate, "000000") & "-" & Format(37316 - days, "000000") & "-" & Format(37316 - install, "000000")
    End Function

    <Fact>
    Public Sub FirstStartWritesTheTrialRecordAndTheNextStartCountsIt()
        Protection.Protection_BETA()

        Assert.Equal(CStr(today), Value(Trial, "FirstDate"))
        Assert.Equal(CStr(today), Value(Trial, "LastDate"))
        Assert.Equal("0", Value(Trial, "Days"))
        ' TimesUsed is written with a leading space, as Str does for positive numbers, while the
        ' fresh Days is a plain "0".
        Assert.Equal(" 1", Value(Trial, "TimesUsed"))
        Assert.Equal(RecordOf(today, today, 0, 0), Value(Record, "Registration0"))
        Assert.Equal(27, Value(Record, "Registration0").Length)

        ' A second start on the same day raises TimesUsed but adds no day.
        Protection.Protection_BETA()
        Assert.Equal(" 2", Value(Trial, "TimesUsed"))
        Assert.Equal("0", Value(Trial, "Days"))
    End Sub

    <Fact>
    Public Sub DaysAreCountedOnceADay()
        ' The last use was yesterday, so this start counts one more day: 2 becomes 3.
        Store(Trial, "FirstDate", CStr(today - 3))
        Store(Trial, "LastDate", CStr(today - 1))
        Store(Trial, "Days", "2")

        Protection.Protection_BETA()
        Assert.Equal(" 3", Value(Trial, "Days"))
        Assert.Equal(CStr(today), Value(Trial, "LastDate"))
        Assert.Equal(RecordOf(today - 3, today, 3, 0), Value(Record, "Registration0"))

        Protection.Protection_BETA()
        ' The second start falls on the same day as the recorded LastDate, so Days stays at 3.
        Assert.Equal(" 3", Value(Trial, "Days"))
    End Sub

    <Fact>
    Public Sub AStoredRecordOfTheSameInstallIsMergedAndOneOfAnotherIsNot()
        Store(Trial, "FirstDate", CStr(today - 20))
        ' The record's install field is 1 while this start's is 0, so the record is ignored and
        ' the trial keys keep their own values.
        Store(Record, "Registration0", RecordOf(today - 10, today, 5, 1))
        Protection.Protection_BETA()
        Assert.Equal(CStr(today - 20), Value(Trial, "FirstDate"))
        Assert.Equal("0", Value(Trial, "Days"))

        ' With a matching install field the record wins: FirstDate and Days are taken from it.
        ' Days is written without the leading space that counted days get.
        Store(Record, "Registration0", RecordOf(today - 10, today, 5, 0))
        Protection.Protection_BETA()
        Assert.Equal(CStr(today - 10), Value(Trial, "FirstDate"))
        Assert.Equal("5", Value(Trial, "Days"))
    End Sub

    <Fact>
    Public Sub TheCodeDependsOnTheEMailWhateverItsCaseAndOnTheProduct()
        Dim code As String = Protection.Protection_GenerateRegistrationCode("someone@example.org")
        Assert.Matches("^[a-zA-Z0-9]{10}$", code)
        ' The e-mail is trimmed and compared without regard to case before the code is derived.
        Assert.Equal(code, Protection.Protection_GenerateRegistrationCode("  SomeOne@Example.ORG "))
        Assert.NotEqual(code, Protection.Protection_GenerateRegistrationCode("other@example.org"))

        Protection.Protection_Product = "lanriBex"
        Assert.NotEqual(code, Protection.Protection_GenerateRegistrationCode("someone@example.org"))
    End Sub

    <Fact>
    Public Sub CheckRegistrationCodeRefusesAndStoresNothing()
        Dim email As String = "someone@example.org"
        ' A well-formed code, used here only to build inputs that are too short (9 characters) and
        ' too long (10 + 20 = 30).
        Dim start As String = Protection.Protection_GenerateRegistrationCode(email)
        Protection.Protection_SharewareMode = True

        Assert.False(Protection.Protection_CheckRegistrationCode("", email))
        Assert.False(Protection.Protection_CheckRegistrationCode(start.Substring(0, 9), email))
        Assert.False(Protection.Protection_CheckRegistrationCode(New String("a"c, 30), email))
        Assert.False(Protection.Protection_CheckRegistrationCode(start & "abcdefghijABCDEFGHIJ", email))

        ' A refusal leaves shareware mode on and writes neither the e-mail nor the code under the
        ' product's key.
        Assert.True(Protection.Protection_SharewareMode)
        Assert.Null(Value("Software\lanriBex bpmToMidi\0.71", "EMail"))
        Assert.Null(Value("Software\lanriBex bpmToMidi\0.71", "RegistrationCode"))
    End Sub
End Class
