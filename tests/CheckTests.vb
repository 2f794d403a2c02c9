Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports ERRCheck
' Check runs through Form2 as the program creates it, with the settings loaded from the resource, then
' pointed at this test's own files: the data folder (ApplicationData is $XDG_CONFIG_HOME under Mono) and
' file:// URLs in place of the update server. The stand-ins lie beside the runner (StartTests.TraceLog).
Public Class CheckTests
    Implements IDisposable
    ''' <summary>
    ''' Each test gets its own random temp folder, because xUnit builds a new instance per test;
    ''' Dispose deletes it.
    ''' </summary>
    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' Kept in a field so Dispose can free it and tests can read ProgressBar1 after Check returns.
    ''' </summary>
    Private form As Form2

    Public Sub New()
        ' Settings load first, so the assignments below override the loaded values instead of
        ' being overwritten by them.
        AppSettings.LoadSettings()
        ' ERRCheck under the work folder is the data folder the check looks for.
        Directory.CreateDirectory(Path.Combine(work, "ERRCheck"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", work)
        ' Clears earlier starts, so the process traces seen later come only from this test.
        File.Delete(StartTests.TraceLog)
        ' file1 expects the hash of "one", file2 the hash of "two", and file3 an empty hash.
        AppSettings.UpdateInfoUrl = Serve("update.json", "{""file1"": """ & HexOfSha256("one") & """, ""file2"": """ & HexOfSha256("two") & """, ""file3"": """"}")
    End Sub

    Private Function Serve(name As String, text As String) As String
        File.WriteAllText(Path.Combine(work, name), text)
        Return "file://" & Path.Combine(work, name)
    End Function

    ''' <summary>
    ''' Two lowercase hex digits per byte, 64 characters in all, the same form ComputeSha256Hex
    ''' returns.
    ''' </summary>
    Private Shared Function HexOfSha256(text As String) As String
        Return String.Concat(SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(text)).Select(Function(b) b.ToString("x2")))
    End Function

    ''' <summary>
    ''' Items are read right after PerformClick, so the check must list its lines before the click
    ''' returns.
    ''' </summary>
    Private Function Check() As String()
        form = New Form2()
        form.Show()
        form.Button1.PerformClick()
        Return form.ListBox1.Items.Cast(Of String)().ToArray()
    End Function

    <Fact>
    Public Sub DataFilesAreReportedOkChangedOrMissing()
        ' data1 "one" matches, data2 "changed" differs from "two", and data3 is never written,
        ' giving ok, changed and missing after the three opening lines.
        File.WriteAllText(Path.Combine(work, "ERRCheck", "data1.txt"), "one")
        File.WriteAllText(Path.Combine(work, "ERRCheck", "data2.txt"), "changed")
        Dim lines As String() = Check()
        Assert.Equal({AppSettings.CheckStartText, AppSettings.CheckStartText2, AppSettings.DataFolderFoundText, AppSettings.File1OkText, AppSettings.File2ChangedText, AppSettings.File3MissingText}, lines.Take(6))
    End Sub

    <Fact>
    Public Sub MissingDataFolderIsReported()
        ' The absent folder is never created; the folder message is item 2, and no per-file
        ' missing text follows.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(work, "absent"))
        Dim lines As String() = Check()
        Assert.Equal(AppSettings.DataFolderMissingText, lines(2))
        Assert.DoesNotContain(AppSettings.File1MissingText, lines)
    End Sub

    <Fact>
    Public Sub AFailedCheckIsReported()
        File.WriteAllText(Path.Combine(work, "ERRCheck", "data1.txt"), "one")
        File.WriteAllText(Path.Combine(work, "ERRCheck", "data2.txt"), "two")
        ' Only file1 has a hash, so checking file2 fails, and the exception's message appears as
        ' item 4 instead of being thrown.
        AppSettings.UpdateInfoUrl = Serve("update.json", "{""file1"": """ & HexOfSha256("one") & """}")
        Dim lines As String() = Check()
        Assert.Equal(AppSettings.File1OkText, lines(3))
        Assert.StartsWith("Object reference not set", lines(4)) ' file2's hash key is missing
    End Sub

    <Theory>
    <InlineData("9.9.9.9", "0.0.0.1", True, "MainProgram.exe")>
    <InlineData("1.0.0.0", "1.0.0.0", False, "MainProgram.exe")>
    <InlineData("9.0.0.0", "1.0.0.0", False, "Newtonsoft.Json.dll")>
    Public Sub OlderVersionsRunTheUpdaterAndTheInstaller(latest As String, componentOnPage As String, older As Boolean, versionOf As String)
        AppSettings.MainProgramVersionPath = "/" & versionOf ' Newtonsoft.Json is 13.0.4: a two-digit part
        AppSettings.LatestVersionUrl = Serve("version.txt", latest & vbLf)
        ' The component version sits in the span with id "version".
        AppSettings.ComponentPageUrl = Serve("component.html", "<p>Version: <span id=""version"">" & componentOnPage & "</span></p>")
        Dim lines As String() = Check()
        Assert.Contains(If(older, AppSettings.UpdateAvailableText, AppSettings.UpToDateText), lines)
        Assert.Contains(If(older, AppSettings.ComponentOutdatedText, AppSettings.ComponentUpToDateText), lines)
        ' The progress bar ends at the same value whether or not the versions are older.
        Assert.Equal(AppSettings.ComponentCheckedProgress, form.ProgressBar1.Value)
        ' This trace is read without waiting, so it must be logged before the click returns; the
        ' installer's trace is polled instead.
        Assert.Equal(older, StartTests.Traces().Contains("Updater.exe"))
        ' When nothing is expected, WaitForTrace checks once and returns without polling.
        Assert.Equal(older, StartTests.WaitForTrace("ComponentSetup.exe " & AppSettings.ComponentInstallerArguments, older))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form?.Dispose()
        ' Deletes the folder recursively, taking the served files and data folder with it.
        Directory.Delete(work, True)
    End Sub
End Class
