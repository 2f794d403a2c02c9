Imports System.IO
Imports ERRCheck
Public Class StartTests
    ''' <summary>
    ''' Each program started by the tests appends its file name and arguments as one line here.
    ''' </summary>
    Friend Shared ReadOnly TraceLog As String = Path.Combine(Application.StartupPath, "StandIn.log")

    Friend Shared Function Traces() As String
        ' Returns an empty string before any program has written, so Contains still works.
        Return If(File.Exists(TraceLog), File.ReadAllText(TraceLog), "")
    End Function

    ' Waits for a stand-in started without waiting, up to 20 seconds when it is expected.
    Friend Shared Function WaitForTrace(trace As String, expected As Boolean) As Boolean
        Dim waited = Stopwatch.StartNew()
        ' Polls every 100 ms; when the trace isn't expected, the loop is skipped entirely.
        While expected AndAlso Not Traces().Contains(trace) AndAlso waited.Elapsed.TotalSeconds < 20
            Threading.Thread.Sleep(100)
        End While
        ' Checked again after the loop, so a trace that arrives just as the deadline passes still
        ' counts.
        Return Traces().Contains(trace)
    End Function

    <Fact>
    Public Sub StartOpensForm2LaidOutFromTheSettingsAndEnablesTimer1()
        Dim form As Form2 = Nothing, timerEnabled As Boolean
        Dim onIdle As EventHandler = Nothing
        ' Run blocks in its message loop, so the checks run on the first Idle; the handler removes
        ' itself to run once, and closing Form2 lets Run return.
        onIdle = Sub()
                     RemoveHandler Application.Idle, onIdle
                     ' Single fails unless exactly one Form2 is open.
                     form = Application.OpenForms.OfType(Of Form2)().Single()
                     timerEnabled = Global.ERRCheck.My.MyProject.Forms.Form1.Timer1.Enabled
                     form.Close()
                 End Sub
        AddHandler Application.Idle, onIdle
        AppSettings.FormText = Nothing ' the start itself must load the settings
        ' Run raises Startup and opens the main form, which is why the settings must already be
        ' loaded by the time Form2 lays itself out.
        Call New Global.ERRCheck.My.MyApplication().Run({})
        Assert.Equal("ERRCheck", form.Text)
        Assert.Equal("Check", form.Button1.Text)
        Assert.Equal(0, form.Icon.ToBitmap().GetPixel(8, 8).A) ' the blank placeholder, not the default icon
        Assert.True(timerEnabled)
    End Sub

    <Fact>
    Public Sub ClosingForm2StartsTheLauncher()
        AppSettings.LoadSettings()
        File.Delete(TraceLog)
        Dim form As New Form2()
        form.Show()
        ' Closing Form2 starts Launcher.exe without waiting for it, so its trace is polled.
        form.Close()
        Assert.True(WaitForTrace("Launcher.exe", True))
    End Sub

    <Fact>
    Public Sub HashesAreHexOfTheText()
        AppSettings.LoadSettings()
        ' Expected digests of "abc" as 64 and 128 lowercase hex characters.
        Assert.Equal("ba7816bf8f01cfea414140de5dae2223b00361a396177a9cb410ff61f20015ad", HashAndCrypto.ComputeSha256Hex("abc"))
        Assert.Equal("ddaf35a193617abacc417349ae20413112e6fa4e89a97ea20a9eeee64b55d39a2192992a274fc1a836ba3c23a3feebbd454d4423643ce80e2a9ac94fa54ca49f", HashAndCrypto.ComputeSha512Hex("abc"))
    End Sub

    <Fact>
    Public Sub AesGivesTheTextBackOrTheFailedText()
        AppSettings.LoadSettings()
        Dim secret As String = HashAndCrypto.EncryptAes("a text to keep", "passphrase")
        Assert.NotEqual("a text to keep", secret)
        Assert.Equal("a text to keep", HashAndCrypto.DecryptAes(secret, "passphrase"))
        ' Input that cannot be decrypted yields this fixed text instead of an exception.
        Assert.Equal("Decryption failed.", HashAndCrypto.DecryptAes("not base64!", "passphrase"))
        ' Non-ASCII characters survive the encrypt and decrypt round trip.
        Assert.Equal("中文 text", HashAndCrypto.DecryptAes(HashAndCrypto.EncryptAes("中文 text", "passphrase"), "passphrase"))
    End Sub
End Class
