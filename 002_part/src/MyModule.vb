' Converts the file named by the first command-line argument, read as code page 932, into four
' copies beside it: UTF-8 without and with a byte order mark, code page 51932, and UTF-16. The
' first pass copies line by line, so each line ending becomes CRLF, including after the last line.
' Each pass has its own Try, so a failure in one still lets the other run.
Option Strict On

Imports System.IO
Imports System.Text

Module MyModule
    Sub Main()

        Dim arg() As String = System.Environment.GetCommandLineArgs()

        Console.WriteLine(arg(0))    'プログラムのパスが表示される

        ' arg(0) is the program path, so a length of 1 means no file was given.
        If arg.Length <= 1 Then
            Console.WriteLine("ファイルを指定して下さい")
            Return
        End If

        Try
            Dim sr As StreamReader = New StreamReader(arg(1), Encoding.GetEncoding(932))

            ' The parameterless constructor writes no byte order mark, while True on the next line
            ' makes the writer emit one.
            Dim utf8n As New UTF8Encoding
            Dim utf8y As New UTF8Encoding(True)
            Dim sw As StreamWriter = New StreamWriter(arg(1) + ".utf8n.txt", False, utf8n)
            Dim sw2 As StreamWriter = New StreamWriter(arg(1) + ".utf8.txt", False, utf8y)
            sw.NewLine = vbCrLf
            sw2.NewLine = vbCrLf
            Dim inStr As String = sr.ReadLine
            Do While Not inStr Is Nothing
                sw.WriteLine(inStr)
                sw2.WriteLine(inStr)
                inStr = sr.ReadLine
            Loop
            sw.Close()
            sw2.Close()
            sr.Close()
            sr.Dispose()
            sw.Dispose()
            sw2.Dispose()
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

        Try
            Dim sr As StreamReader = New StreamReader(arg(1), Encoding.GetEncoding(932))

            Dim sw As StreamWriter = New StreamWriter(arg(1) + ".ujis.txt", False, Encoding.GetEncoding(51932))
            Dim sw2 As StreamWriter = New StreamWriter(arg(1) + ".unicode.txt", False, Encoding.Unicode)
            ' ReadToEnd keeps the original line endings, unlike the ReadLine loop above.
            Dim inStr As String = sr.ReadToEnd()
            sw.Write(inStr)
            sw2.Write(inStr)

            sw.Close()
            sw2.Close()
            sr.Close()

            sr.Dispose()
            sw.Dispose()
            sw2.Dispose()
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

    End Sub

End Module
