Imports System.Globalization
Imports System.Threading
Imports Microsoft.Win32

''' <summary>
''' The public helpers of PlainHelperThreadSafe, grouped by what they do.
''' </summary>
Public Class PlainHelperTests

    <Fact>
    Public Sub TextAndNumbers_ConvertInAnyCulture()
        ' de-DE writes one and a half as 1,5, so passing here shows the conversions ignore the
        ' culture; Finally puts the culture back.
        Dim before As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Assert.Equal("900150983CD24FB0D6963F7D28E17F72", PlainHelperThreadSafe.GenerateMD5_HEX("abc"))
            Assert.True(PlainHelperThreadSafe.IsNumberChar("7"c))
            Assert.False(PlainHelperThreadSafe.IsNumberChar("x"c))
            ' Trouble is only ever set to True, never reset, so one flag shared by both parses
            ' would still keep a failure from either of them.
            Dim trouble As Boolean = False
            ' The comma becomes a dot before an invariant parse, so "1,5" reads as 1.5.
            Assert.Equal(1.5, PlainHelperThreadSafe.Str2Double("1,5", trouble))
            Assert.Equal(1.5, PlainHelperThreadSafe.Str2Double("1.5", trouble))
            Assert.False(trouble)
            ' Math.Round to two places gives 3.14, written with a dot whatever the culture.
            Assert.Equal("3.14", PlainHelperThreadSafe.Double2Str(3.14159))
            Assert.Equal("0102FF", PlainHelperThreadSafe.Base64ToHEX("AQL/"))
            Assert.Equal(New Byte() {1, 2, 255}, PlainHelperThreadSafe.Base64ToBA("AQL/"))
            ' The bytes 1, 0 are read big-endian: 0*256+1 = 1, then 1*256+0 = 256.
            Assert.Equal(256L, PlainHelperThreadSafe.Base64ToInteger("AQA="))
        Finally
            Thread.CurrentThread.CurrentCulture = before
        End Try
    End Sub

    <Fact>
    Public Sub TextAndNumbers_BadInputGivesZero()
        Dim trouble As Boolean = False
        Assert.Equal(0.0, PlainHelperThreadSafe.Str2Double("abc", trouble))
        Assert.True(trouble)
        Assert.Equal(0L, PlainHelperThreadSafe.Base64ToInteger("not base64!"))
        Assert.Throws(Of ArgumentNullException)(Sub() PlainHelperThreadSafe.GenerateMD5_HEX(Nothing))
    End Sub

    <Fact>
    Public Sub Registry_WritesAndReadsStringsAndDwords()
        Dim path As String = "HKEY_CURRENT_USER\Software\Selravio\HelperTest\"
        ' False lets the delete pass when the key is absent, so each run starts empty and the
        ' first read finds nothing.
        Registry.CurrentUser.DeleteSubKeyTree("Software\Selravio\HelperTest", False)
        Assert.Equal("", PlainHelperThreadSafe.RegistryRW_STR(path & "Name"))
        PlainHelperThreadSafe.RegistryRW_STR(path & "Name") = "value"
        ' True as the third argument asks for a DWORD: "42" goes through CInt when written, and
        ' CStr on reading gives "42" back.
        PlainHelperThreadSafe.RegistryRW_STR(path & "Count", False, True) = "42"
        Assert.Equal("value", PlainHelperThreadSafe.RegistryRW_STR(path & "Name"))
        Assert.Equal("42", PlainHelperThreadSafe.RegistryRW_STR(path & "Count"))
        Assert.Equal(RegistryValueKind.DWord, Registry.CurrentUser.OpenSubKey("Software\Selravio\HelperTest").GetValueKind("Count"))
        ' Only the five HKEY_ roots are known; any other root is refused before anything is
        ' written.
        Assert.Throws(Of ArgumentException)(Sub() PlainHelperThreadSafe.RegistryRW_STR("HKEY_NOWHERE\Software\Name") = "value")
    End Sub

    <Fact>
    Public Sub EventLog_KeepsWhatTheFilterLetsThrough()
        Dim thread As Integer = Threading.Thread.CurrentThread.ManagedThreadId
        ' A fresh GUID ending each message singles out this run's entries in the Application log.
        Dim mark As String = Guid.NewGuid().ToString()
        PlainHelperThreadSafe.WriteEventLog("plain " & mark, "TSAConfigTest", EventLogEntryType.Warning, 7)
        PlainHelperThreadSafe.WriteEventLog4Solar("low id " & mark, 5)
        PlainHelperThreadSafe.WriteEventLog4Solar("high id " & mark, 1500)
        PlainHelperThreadSafe.WriteEventLog4Solar("Procsessing took 3 s " & mark, 1500)
        PlainHelperThreadSafe.WriteEventLog4Solar("listed id " & mark, 9002)
        Dim entries = New EventLog("Application").Entries.Cast(Of EventLogEntry)().Where(Function(entry) entry.Message.EndsWith(mark)).ToList()
        Dim plain As EventLogEntry = entries.Single(Function(entry) entry.Source = "TSAConfigTest")
        Assert.Equal(thread & ": plain " & mark, plain.Message)
        Assert.Equal(EventLogEntryType.Warning, plain.EntryType)
        Assert.Equal(Process.GetCurrentProcess().Id & ":" & thread & ": low id " & mark, entries.Single(Function(entry) entry.Message.Contains("low id")).Message)
        ' Of the four WriteEventLog4Solar calls, the test expects only the id 1500 call without
        ' the processing text to be left out. Split with limit 2 cuts only at the first ": ", so
        ' "pid:thread: low id mark" leaves "low id mark", and removing " mark" then leaves "low
        ' id".
        Assert.Equal({"low id", "Procsessing took 3 s", "listed id"}, entries.Where(Function(entry) entry.Source = "Selravio").Select(Function(entry) Split(entry.Message, ": ", 2)(1).Replace(" " & mark, "")))
    End Sub

    <Fact>
    Public Sub Logge_AppendsLinesToItsFileAndSkipsBlankText()
        Dim file As String = "c:\log\" & Process.GetCurrentProcess().Id & "_" & Threading.Thread.CurrentThread.ManagedThreadId & "_trace.txt"
        Assert.True(PlainHelperThreadSafe.Logge("first", "trace"))
        PlainHelperThreadSafe.Logge("  ", "trace")
        PlainHelperThreadSafe.Logge("second", "trace")
        ' RemoveEmptyEntries ignores the trailing line break, so exactly two lines mean the blank
        ' text wrote no line.
        Dim lines As String() = IO.File.ReadAllText(file).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal(2, lines.Length)
        Assert.EndsWith(": second", lines(1))
    End Sub

    <Fact>
    Public Sub MachineAndTime_TellTheTruth()
        Assert.Equal(Environment.UserName = "root", PlainHelperThreadSafe.IsElevated)
        Assert.NotEqual(PlainHelperThreadSafe.GUIDstr, PlainHelperThreadSafe.GUIDstr)
        Assert.True(Guid.TryParse(PlainHelperThreadSafe.GUIDstr, Nothing))
        ' Whole seconds come from dividing ticks with \, which drops the fraction, so the property
        ' trails the exact time of day by under a second.
        Assert.InRange(Now.TimeOfDay.TotalSeconds - PlainHelperThreadSafe.SecondsFromMidnight, 0, 2)
        ' MinuteOfDay is Hour*60+Minute: at 13:05:30 it gives 785, against 785.5 total minutes.
        Assert.InRange(Now.TimeOfDay.TotalMinutes - PlainHelperThreadSafe.MinuteOfDay, 0, 2)
        Assert.Equal(Environment.ProcessorCount, PlainHelperThreadSafe.CoreCount)
        ' RandomNumberFromTo(3) calls Next(1, 4), which gives 1 to 3. In 300 draws, one value
        ' stays missing with odds near 3*(2/3)^300.
        Dim drawn = Enumerable.Range(1, 300).Select(Function(i) PlainHelperThreadSafe.RandomNumberFromTo(3)).Distinct().OrderBy(Function(n) n)
        Assert.Equal({1, 2, 3}, drawn)
    End Sub
End Class
