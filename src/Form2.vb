Imports System.Security.Cryptography
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Public Class Form2
    Private Sub Form2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Focus()
        My.Forms.Form1.Timer1.Enabled = True
    End Sub
    ''' <summary>
    ''' Runs every check in a fixed order on the UI thread, sharing one WebClient for all downloads.
    ''' Any exception skips all remaining steps, and Finally disposes the client.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.ListBox1.Items.Add(AppSettings.CheckStartText)
        Me.ListBox1.Items.Add(AppSettings.CheckStartText2)
        Dim webClient = New WebClient()
        Try
            ' The remote JSON is fetched and parsed once, before any local check. A download or
            ' parse failure jumps straight to Catch, so no file, version or component check runs.
            Dim response As String = webClient.DownloadString(AppSettings.UpdateInfoUrl)
            Dim jobject = Newtonsoft.Json.Linq.JObject.Parse(response)
            ' The three file checks run only when the data folder exists; otherwise a single
            ' message is logged and control goes on to the version check.
            If My.Computer.FileSystem.DirectoryExists(Environment.GetFolderPath(CType(AppSettings.DataFolderId, Environment.SpecialFolder))) Then
                Me.ListBox1.Items.Add(AppSettings.DataFolderFoundText)
                ' Existence is tested on File1FolderId plus File1Path, while the hash is read from
                ' File1ReadFolderId plus File1ReadPath. The + joins the folder and the path with
                ' no separator added, so the path setting has to supply its own.
                If System.IO.File.Exists(Environment.GetFolderPath(CType(AppSettings.File1FolderId, Environment.SpecialFolder)) + AppSettings.File1Path) Then
                    ' ReadAllText decodes the file as text, so the hash covers the decoded text as
                    ' re-encoded by ComputeSha256Hex. The match is exact, case-sensitive string
                    ' equality, and SelectToken on an absent key yields Nothing, whose ToString
                    ' throws.
                    If HashAndCrypto.ComputeSha256Hex(System.IO.File.ReadAllText(Environment.GetFolderPath(CType(AppSettings.File1ReadFolderId, Environment.SpecialFolder)) + AppSettings.File1ReadPath)) = jobject.SelectToken(AppSettings.File1HashKey).ToString() Then
                        Me.ListBox1.Items.Add(AppSettings.File1OkText)
                    Else
                        Me.ListBox1.Items.Add(AppSettings.File1ChangedText)
                    End If
                Else
                    Me.ListBox1.Items.Add(AppSettings.File1MissingText)
                End If
                ' Setting a ProgressBar value outside Minimum..Maximum throws, which would end the
                ' whole check in Catch.
                Me.ProgressBar1.Value = AppSettings.File1Progress
                If System.IO.File.Exists(Environment.GetFolderPath(CType(AppSettings.File2FolderId, Environment.SpecialFolder)) + AppSettings.File2Path) Then
                    If HashAndCrypto.ComputeSha256Hex(System.IO.File.ReadAllText(Environment.GetFolderPath(CType(AppSettings.File2ReadFolderId, Environment.SpecialFolder)) + AppSettings.File2ReadPath)) = jobject.SelectToken(AppSettings.File2HashKey).ToString() Then
                        Me.ListBox1.Items.Add(AppSettings.File2OkText)
                    Else
                        Me.ListBox1.Items.Add(AppSettings.File2ChangedText)
                    End If
                Else
                    Me.ListBox1.Items.Add(AppSettings.File2MissingText)
                End If
                Me.ProgressBar1.Value = AppSettings.File2Progress
                If System.IO.File.Exists(Environment.GetFolderPath(CType(AppSettings.File3FolderId, Environment.SpecialFolder)) + AppSettings.File3Path) Then
                    If HashAndCrypto.ComputeSha256Hex(System.IO.File.ReadAllText(Environment.GetFolderPath(CType(AppSettings.File3ReadFolderId, Environment.SpecialFolder)) + AppSettings.File3ReadPath)) = jobject.SelectToken(AppSettings.File3HashKey).ToString() Then
                        Me.ListBox1.Items.Add(AppSettings.File3OkText)
                    Else
                        Me.ListBox1.Items.Add(AppSettings.File3ChangedText)
                    End If
                Else
                    Me.ListBox1.Items.Add(AppSettings.File3MissingText)
                End If
                Me.ProgressBar1.Value = AppSettings.File3Progress
            Else
                Me.ListBox1.Items.Add(AppSettings.DataFolderMissingText)
            End If
            Me.ProgressBar1.Value = AppSettings.FilesCheckedProgress
            ' The version and component checks run only when the main program file exists;
            ' otherwise the bar stays at FilesCheckedProgress.
            If My.Computer.FileSystem.FileExists(Application.StartupPath + AppSettings.MainProgramPath) Then
                Dim myFileVersionInfo As FileVersionInfo =
                        FileVersionInfo.GetVersionInfo(Application.StartupPath + AppSettings.MainProgramVersionPath)
                Me.ListBox1.Items.Add(AppSettings.VersionCheckText)
                If New Version(myFileVersionInfo.ProductMajorPart, myFileVersionInfo.ProductMinorPart, myFileVersionInfo.ProductBuildPart, myFileVersionInfo.ProductPrivatePart) < New Version(webClient.DownloadString(AppSettings.LatestVersionUrl).Trim()) Then
                    Me.ListBox1.Items.Add(AppSettings.UpdateAvailableText)
                    If My.Computer.FileSystem.FileExists(Application.StartupPath + AppSettings.UpdaterPath) Then
                        ' Wait is True, so the UI thread blocks until the updater process exits,
                        ' and only then does the check continue.
                        Shell(Application.StartupPath + AppSettings.UpdaterCommand, AppWinStyle.NormalFocus, True)
                    Else
                        MsgBox(AppSettings.UpdaterMissingText)
                    End If
                Else
                    Me.ListBox1.Items.Add(AppSettings.UpToDateText)
                End If
                Me.ProgressBar1.Value = AppSettings.VersionCheckedProgress
                Me.ListBox1.Items.Add(AppSettings.ComponentCheckText)
                myFileVersionInfo = FileVersionInfo.GetVersionInfo(Application.StartupPath + AppSettings.ComponentPath)
                Dim dataHtml = webClient.DownloadString(AppSettings.ComponentPageUrl)
                ' Cuts a fixed-length window starting ComponentVersionOffset characters after the
                ' start marker. For example, a marker at position 40 with an offset of 5 starts
                ' the window at 45. If the marker is absent, InStr gives 0 and the window starts
                ' at the offset itself.
                dataHtml = Mid(dataHtml, InStr(dataHtml, AppSettings.ComponentVersionStartMarker) + AppSettings.ComponentVersionOffset, AppSettings.ComponentVersionLength)
                ' Keeps the text before the end marker. A missing end marker makes InStr return 0,
                ' so the length becomes -1, and Mid throws into Catch.
                dataHtml = Mid(dataHtml, 1, InStr(dataHtml, AppSettings.ComponentVersionEndMarker) - 1)
                ' The local FileVersion string must equal the scraped text exactly; any
                ' difference, even in spacing, launches the installer.
                If myFileVersionInfo.FileVersion = dataHtml Then
                    Me.ListBox1.Items.Add(AppSettings.ComponentUpToDateText)
                Else
                    Me.ListBox1.Items.Add(AppSettings.ComponentOutdatedText)
                    Dim myProcess As Process = New Process()
                    myProcess.StartInfo.FileName = Application.StartupPath + AppSettings.ComponentInstallerPath
                    myProcess.StartInfo.Arguments = AppSettings.ComponentInstallerArguments
                    myProcess.StartInfo.CreateNoWindow = True
                    myProcess.StartInfo.UseShellExecute = False
                    ' The installer is not waited for. Dispose only releases this Process object,
                    ' so the installer keeps running while the progress bar moves on at once.
                    myProcess.Start()
                    myProcess.Dispose()
                End If
                Me.ProgressBar1.Value = AppSettings.ComponentCheckedProgress
            End If
        Catch ex As Exception
            ' Only the message is shown, and the progress bar stays at the last value reached.
            Me.ListBox1.Items.Add(ex.Message)
        Finally
            webClient.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' When the launcher file exists, it is started without waiting and the form closes. Otherwise
    ''' End terminates the whole application at once, so later Closing handlers and Finally blocks
    ''' do not run.
    ''' </summary>
    Private Sub Form2_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If My.Computer.FileSystem.FileExists(Application.StartupPath + AppSettings.LauncherPath) Then
            e.Cancel = False
            Shell(Application.StartupPath + AppSettings.LauncherCommand, AppWinStyle.MinimizedFocus)
        Else
            End
        End If
    End Sub
End Class
Module HashAndCrypto
    ''' <summary>
    ''' 計算輸入資料的 SHA256 雜湊值
    ''' </summary>
    ''' <param name="input">輸入資料</param>
    ''' <returns>雜湊值的字串表示</returns>
    Public Function ComputeSha256Hex(input) As String
        Dim mySHA256 As SHA256 = SHA256Managed.Create()
        ' Calls, by name, the method of Encoding.UTF8 named in Sha256Method with input as its
        ' argument, and takes the result as the bytes to hash.
        Dim Bytes() As Byte = CallByName(Encoding.UTF8, AppSettings.Sha256Method, CallType.Method, input)
        Dim hashedValue() As Byte = mySHA256.ComputeHash(Bytes)
        Dim stringBuilder As New StringBuilder
        For i = 0 To hashedValue.Length - 1
            ' Each of the 32 digest bytes is formatted with HashHexFormatSha256, so the string's
            ' casing and width come from that setting and must match the hashes in the remote
            ' JSON.
            stringBuilder.Append(hashedValue(i).ToString(AppSettings.HashHexFormatSha256))

        Next
        Return stringBuilder.ToString()
    End Function
    ''' <summary>
    ''' Works like ComputeSha256Hex, but its method name and format come from the SHA512 settings,
    ''' and it formats a 64-byte digest.
    ''' </summary>
    Public Function ComputeSha512Hex(input) As String
        Dim mySHA512 As SHA512 = SHA512Managed.Create()
        Dim Bytes() As Byte = CallByName(Encoding.UTF8, AppSettings.Sha512Method, CallType.Method, input)
        Dim hashedValue() As Byte = mySHA512.ComputeHash(Bytes)
        Dim stringBuilder As New StringBuilder
        For i = 0 To hashedValue.Length - 1
            stringBuilder.Append(hashedValue(i).ToString(AppSettings.HashHexFormatSha512))

        Next
        Return stringBuilder.ToString()
    End Function
    Public Function EncryptAes(ByVal strText As String, ByVal strKey As String) As String
        Dim aes As New RijndaelManaged()
        Dim md5 As New MD5CryptoServiceProvider()
        Dim result As String = AppSettings.AesEncryptInitialResult
        Try
            Dim ByKey(AppSettings.AesEncryptKeyLength - 1) As Byte
            ' The MD5 digest of the ASCII key is always 16 bytes. The two copies below place parts
            ' of it into ByKey, and bytes that neither copy writes stay zero.
            Dim key() As Byte = md5.ComputeHash(Encoding.ASCII.GetBytes(strKey))
            Array.Copy(key, 0, ByKey, 0, AppSettings.AesEncryptFirstCopyLength)
            ' A copy length larger than the 16-byte digest, or a ByKey length that is not a valid
            ' AES key size when assigned to aes.Key, throws and returns EncryptionFailedText.
            Array.Copy(key, 0, ByKey, AppSettings.AesEncryptSecondCopyOffset, AppSettings.AesEncryptSecondCopyLength)
            aes.Key = ByKey
            ' ECB uses no IV, so DecryptAes needs only the same key string and the matching
            ' key-layout settings to reverse this.
            aes.Mode = CipherMode.ECB
            Dim ct As ICryptoTransform = aes.CreateEncryptor()
            Dim inputByteArray() As Byte = Encoding.UTF8.GetBytes(strText)
            ' TransformFinalBlock pads the UTF-8 bytes to whole 16-byte blocks using the default
            ' padding, and the cipher text is returned as Base64.
            result = Convert.ToBase64String(ct.TransformFinalBlock(inputByteArray, 0, inputByteArray.Length))
            EncryptAes = result
        Catch ex As Exception
            ' Every failure returns the same sentinel text, which a caller cannot tell apart from
            ' real cipher text equal to it.
            EncryptAes = AppSettings.EncryptionFailedText
        End Try
    End Function
    Public Function DecryptAes(ByVal strText As String, ByVal strKey As String) As String
        Dim aes As New RijndaelManaged()
        Dim md5 As New MD5CryptoServiceProvider()
        Dim result As String = AppSettings.AesDecryptInitialResult
        Try
            Dim ByKey(AppSettings.AesDecryptKeyLength - 1) As Byte
            Dim key() As Byte = md5.ComputeHash(Encoding.ASCII.GetBytes(strKey))
            Array.Copy(key, 0, ByKey, 0, AppSettings.AesDecryptFirstCopyLength)
            Array.Copy(key, 0, ByKey, AppSettings.AesDecryptSecondCopyOffset, AppSettings.AesDecryptSecondCopyLength)
            aes.Key = ByKey
            aes.Mode = CipherMode.ECB
            Dim ct As ICryptoTransform = aes.CreateDecryptor()
            ' Input that is not valid Base64 throws here, and a wrong key usually fails the
            ' padding check in TransformFinalBlock. Both cases return DecryptionFailedText.
            Dim inputByteArray() As Byte = Convert.FromBase64String(strText)
            result = Encoding.UTF8.GetString(ct.TransformFinalBlock(inputByteArray, 0, inputByteArray.Length))
            DecryptAes = result
        Catch ex As Exception
            DecryptAes = AppSettings.DecryptionFailedText
        End Try
    End Function
End Module
