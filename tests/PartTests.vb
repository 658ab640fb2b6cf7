Imports System.Drawing
Imports System.IO
Imports System.Text
Imports Xunit

Public Class PartTests
    ' Kanji, half-width katakana, a CRLF, a lone LF and no line break at the end.
    Private Const Sample As String = "漢字ｶﾀｶﾅ" & vbCrLf & "二行目" & vbLf & "終わり"

    ' The App.exe that a part builds, in the same configuration as the tests.
    Private Shared Function Exe(part As String) As String
        ' Swaps the "tests\bin" segment of the test output folder for "<part>\src\bin", so
        ' "...\tests\bin\Debug\" becomes "...\002_part\src\bin\Debug\" and the part must be built
        ' in the same configuration.
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory.Replace(Path.Combine("tests", "bin"), Path.Combine(part, "src", "bin")), "App.exe")
    End Function

    ' Starts a part as its user does and returns what it prints.
    Private Shared Function Run(part As String, Optional input As String = "") As String
        ' Quoting keeps a path with spaces as one argument, while an empty input passes no
        ' argument at all.
        Dim info As New ProcessStartInfo(Exe(part), If(input = "", "", """" & input & """")) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Encoding.UTF8}
        Using p = Process.Start(info)
            ' Reading all output before waiting keeps a full output pipe from stalling the child;
            ' every run, even one without a usable file, must exit with 0.
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
            Return output
        End Using
    End Function

    Private Shared Function TempDir() As String
        ' A random name gives each call its own empty folder, so tests never see each other's
        ' files.
        Dim dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ' Writes the sample in Shift-JIS, converts it with 002_part and returns the input's path.
    Private Shared Function ConvertSample(ByRef output As String) As String
        Dim input = Path.Combine(TempDir(), "text.txt")
        File.WriteAllBytes(input, Encoding.GetEncoding(932).GetBytes(Sample))
        output = Run("002_part", input)
        Return input
    End Function

    <Fact>
    Sub ImageBecomesPngBesideIt()
        Dim input = Path.Combine(TempDir(), "picture.bmp")
        Dim colours = {Color.Red, Color.Lime, Color.Blue, Color.White}
        Using bmp As New Bitmap(2, 2)
            ' The index walks the 2×2 grid row by row: 0 is (0,0) red, 1 is (1,0) lime, 2 is (0,1)
            ' blue and 3 is (1,1) white.
            For i = 0 To 3 : bmp.SetPixel(i Mod 2, i \ 2, colours(i)) : Next
            bmp.Save(input, Imaging.ImageFormat.Bmp)
        End Using
        Run("001_part", input)
        Using png As New Bitmap(Path.ChangeExtension(input, ".png"))
            ' Compares the decoded format, not just the extension, then every pixel exactly.
            Assert.Equal(Imaging.ImageFormat.Png.Guid, png.RawFormat.Guid)
            For i = 0 To 3 : Assert.Equal(colours(i).ToArgb(), png.GetPixel(i Mod 2, i \ 2).ToArgb()) : Next
        End Using
    End Sub

    <Fact>
    Sub ShiftJisBecomesEucJpAndUtf16KeepingLineEndings()
        Dim output As String = Nothing
        Dim input = ConvertSample(output)
        ' The part is expected to print only its own executable path.
        Assert.Equal(Exe("002_part"), output.TrimEnd())
        ' EUC-JP output has no BOM and keeps the sample's mixed line endings byte for byte.
        Assert.Equal(Encoding.GetEncoding(51932).GetBytes(Sample), File.ReadAllBytes(input & ".ujis.txt"))
        Assert.Equal(Encoding.Unicode.GetPreamble().Concat(Encoding.Unicode.GetBytes(Sample)), File.ReadAllBytes(input & ".unicode.txt"))
    End Sub

    <Fact>
    Sub Utf8CopiesEndEveryLineWithCrLf()
        Dim input = ConvertSample(Nothing)
        ' CRLF goes to LF first so the second replace cannot double it: "A\r\nB\nC" becomes
        ' "A\r\nB\r\nC\r\n".
        Dim utf8 = Encoding.UTF8.GetBytes(Sample.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf) & vbCrLf)
        Assert.Equal(utf8, File.ReadAllBytes(input & ".utf8n.txt"))
        Assert.Equal(Encoding.UTF8.GetPreamble().Concat(utf8), File.ReadAllBytes(input & ".utf8.txt"))
    End Sub

    <Fact>
    Sub WithoutUsableFileEachPrintsItsPromptAndWritesNothing()
        Assert.Equal("変換するビットマップファイルを指定して下さい", Run("001_part").TrimEnd())
        ' Only the last printed line is checked as 002_part's prompt.
        Assert.EndsWith(vbLf & "ファイルを指定して下さい", Run("002_part").TrimEnd())
        Dim dir = TempDir()
        Run("002_part", Path.Combine(dir, "missing.txt"))
        ' A missing input must leave the folder empty.
        Assert.Empty(Directory.GetFiles(dir))
    End Sub
End Class
