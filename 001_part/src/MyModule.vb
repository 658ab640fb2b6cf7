' Converts the image file named by the first command-line argument to PNG, written beside it with
' its extension changed to .png.
Imports System.Drawing
Imports System.Drawing.Imaging

Module MyModule

    Sub Main()
        ' Element 0 is the program's own path, so the file to convert is element 1.
        Dim cmds As String() = Environment.GetCommandLineArgs


        If cmds.Length > 1 Then
            Console.WriteLine(cmds(1))
        Else
            Console.WriteLine("変換するビットマップファイルを指定して下さい")
            Exit Sub
        End If

        Dim bmp As New Bitmap(cmds(1))

        bmp.Save(IO.Path.ChangeExtension(cmds(1), ".png"), ImageFormat.Png)


        bmp.Dispose()

    End Sub

End Module
