''' <summary>
''' Runs the built FileSizeCheck.exe as the README starts it (mono, MONO_IOMAP=all, the KERNEL32
''' stand-in preloaded, on the display that xvfb-run gives) in a temporary copy of its output
''' folder, with the test's own INI, and reads the log it leaves as Shift_JIS.
''' </summary>
Public Class JobTests
    Implements IDisposable
    Private Shared ReadOnly TestOut As String = AppContext.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)
    ''' <summary>
    ''' Four levels up from the test output folder, e.g. from tests/bin/Debug/net8.0 to the folder
    ''' that holds both tests and src.
    ''' </summary>
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(TestOut, "..", "..", "..", ".."))
    ''' <summary>
    ''' Takes the configuration name from the test output path, so ".../tests/bin/Debug/net8.0"
    ''' looks in src/bin/Debug/net48.
    ''' </summary>
    Private Shared ReadOnly ExeDir As String = Path.Combine(Root, "src", "bin", Path.GetFileName(Path.GetDirectoryName(TestOut)), "net48")
    Private Shared ReadOnly Stub As String = Path.Combine(Root, "stubs", "kernel32", "libkernel32.so")

    ''' <summary>
    ''' Each test instance gets its own temporary folder. This initializer runs before the
    ''' constructor body, so the folder already exists when the files are copied into it.
    ''' </summary>
    Private ReadOnly WorkDir As String = Directory.CreateTempSubdirectory("FileSizeCheck").FullName

    Public Sub New()
        ' Copies only the top-level files of the output folder; subfolders are not copied.
        For Each strFile In Directory.GetFiles(ExeDir)
            File.Copy(strFile, Path.Combine(WorkDir, Path.GetFileName(strFile)))
        Next
    End Sub

    ''' <summary>Starts the program on an INI with these values, waits until it ends by itself,
    ''' and returns the messages of its log, without their timestamps.</summary>
    Private Function RunProgram(rename As String, checkFile As String, limitSize As Long) As String()
        ' Rewritten on every run, so a second run in the same test sees only the new values.
        File.WriteAllText(Path.Combine(WorkDir, "FileSizeCheck.ini"),
            "[common]" & vbLf & "logfile=test.log" & vbLf & "rename=" & rename & vbLf & "title=容量監視" & vbLf &
            "[file]" & vbLf & "checkfile=" & checkFile & vbLf & "limitsize=" & limitSize & vbLf)

        Dim info As New ProcessStartInfo("mono", Path.Combine(WorkDir, "FileSizeCheck.exe"))
        info.Environment("MONO_IOMAP") = "all"
        info.Environment("LD_PRELOAD") = Stub
        Using proc = Process.Start(info)
            ' WaitForExit returns False if the process is still running after 60 seconds, and the
            ' assertion then fails the test.
            Assert.True(proc.WaitForExit(60000), "the program did not end by itself")
        End Using

        ' Shift_JIS is not available on .NET Core unless the code-pages provider is registered
        ' first.
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim lines = File.ReadAllLines(Path.Combine(WorkDir, "test.log"), Encoding.GetEncoding("shift_jis"))
        ' Deleting the log means a later run in the same test reads only its own lines.
        File.Delete(Path.Combine(WorkDir, "test.log"))
        ' Keeps the text after the first tab, so "timestamp<TAB>終了" becomes "終了". A line with no
        ' tab would make this index throw.
        Return lines.Select(Function(line) line.Split(vbTab(0), 2)(1)).ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(WorkDir, True)
    End Sub

    Private Function MakeFile(name As String, size As Integer) As String
        Dim strPath = Path.Combine(WorkDir, name)
        ' Byte(size - 1) holds exactly size zero bytes.
        File.WriteAllBytes(strPath, New Byte(size - 1) {})
        Return strPath
    End Function

    <Fact>
    Public Sub SizeCheckOnly_LogsSizesAndLeavesTheFile()
        Dim check = MakeFile("app.log", 2000)

        Dim log = RunProgram("0", check, 1000)

        Assert.StartsWith("開始 ---", log(0))
        ' 2000 / 1024 = 1.953, which the log shows as 1.95KB.
        Assert.Equal({
            "ファイルサイズチェック (Ver 1.0) - 容量監視",
            check,
            "リミットファイルサイズ：            1,000 byte (    1000B)",
            "現在のファイルサイズ  ：            2,000 byte (   1.95KB)",
            "サイズチェックのみ。",
            "終了"}, log.Skip(1))
        Assert.Equal(2000, New FileInfo(check).Length)
    End Sub

    <Fact>
    Public Sub Rename_RenamesAFileAtTheLimitAndLeavesOneBelowIt()
        Dim check = MakeFile("app.log", 1024)

        Dim log = RunProgram("1", check, 1024)

        Assert.False(File.Exists(check))
        ' Also proves the rename made exactly one backup.
        Dim renamed = Assert.Single(Directory.GetFiles(WorkDir, "app_BK*.log"))
        ' The twelve digits match the yyMMddHHmmss pattern used by the conflict test below.
        Assert.Matches("^app_BK\d{12}\.log$", Path.GetFileName(renamed))
        ' Skip(5) passes the start, title, path, limit and current-size lines.
        Assert.Equal({"リネームします。", renamed, "終了"}, log.Skip(5))

        check = MakeFile("app.log", 1023)
        log = RunProgram("1", check, 1024)

        Assert.True(File.Exists(check))
        Assert.Equal({"リネームしない。", "終了"}, log.Skip(5))
    End Sub

    <Fact>
    Public Sub MissingCheckFile_LogsItAndEnds()
        Dim log = RunProgram("1", Path.Combine(WorkDir, "none.log"), 1024)

        ' Only four lines are skipped because no current-size line is logged when the file is
        ' missing.
        Assert.Equal({"チェックするファイルがありません。", "終了"}, log.Skip(4))
    End Sub

    <Fact>
    Public Sub Rename_WhenTheTargetNameIsTaken_LogsTheFailureAndStillEnds()
        Dim check = MakeFile("app.log", 2048)
        ' The target name holds the second of the rename, so every name of the next minute is taken.
        For i = 0 To 60
            ' Creates 61 files, covering now through 60 seconds ahead.
            MakeFile("app_BK" & Now.AddSeconds(i).ToString("yyMMddHHmmss") & ".log", 1)
        Next

        Dim log = RunProgram("1", check, 1024)

        Assert.True(File.Exists(check))
        Assert.Equal("リネームできませんでした。", log(6))
        ' Only checks that the line after the failure is not empty, not what it says.
        Assert.NotEmpty(log(7))
        Assert.Equal("終了", log(8))
    End Sub

    <Fact>
    Public Sub LimitLine_ConvertsAtEachPowerOf1024()
        Dim expected As New Dictionary(Of Long, String) From {
            {1023, "1023B"}, {1024, "1.00KB"}, {1572864, "1.50MB"},
            {1073741824, "1.00GB"}, {1099511627776, "1.00TB"}}

        For Each pair In expected
            ' The check file is missing, yet the limit line at index 3 is still logged.
            Dim log = RunProgram("0", Path.Combine(WorkDir, "none.log"), pair.Key)

            ' The unit text sits right-aligned in nine characters, as in "(    1000B)". For
            ' example, 1572864 = 1.5 × 1024² gives "1.50MB".
            Assert.EndsWith(" byte (" & pair.Value.PadLeft(9) & ")", log(3))
        Next
    End Sub
End Class
