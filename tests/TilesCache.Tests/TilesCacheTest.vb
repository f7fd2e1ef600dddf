Imports System.Diagnostics
Imports System.IO
Imports System.Threading
Imports Xunit

' The program started beside a Tiles folder, on its own Xvfb display, with MONO_IOMAP=all as the README
' starts it. A click on Start moves each tile of zoom above 3 found directly in Tiles/<folder>/ into its quadrant
' subfolders, leaves every other file, and the program ends by itself.
Public Class TilesCacheTest

    <Fact>
    Public Sub StartMovesTilesIntoQuadrantFoldersAndEnds()
        ' A fresh folder per run under the temp path, so runs never share files; the Finally block
        ' deletes it.
        Dim root As String = Path.Combine(Path.GetTempPath(), "TilesCache" & Guid.NewGuid().ToString("N"))
        Dim tiles As String = Path.Combine(root, "Tiles")
        Directory.CreateDirectory(Path.Combine(tiles, "A"))
        Directory.CreateDirectory(Path.Combine(tiles, "B"))
        ' Copies the program and the System.* assemblies beside it, so the program runs from root
        ' with Tiles next to it.
        For Each f As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            Dim name As String = Path.GetFileName(f)
            If name.StartsWith("TilesCache.exe") OrElse name.StartsWith("System.") Then File.Copy(f, Path.Combine(root, name))
        Next
        ' Per the assertion below, the zoom 4 tile gains one folder level, zoom 5 two and zoom 6
        ' three, while the zoom 2 tile and notes.txt stay put.
        For Each f As String In {"A/L5X40Y10.png", "A/L4X3Y20.jpg", "A/L6X1Y100.png", "B/L2X1Y1.png", "B/notes.txt"}
            File.WriteAllText(Path.Combine(tiles, f), f)
        Next

        ' With -displayfd 1, Xvfb picks a free display number and writes it to standard output,
        ' where the next lines read it.
        Dim xvfb As Process = Start("Xvfb", "-displayfd 1 -screen 0 1024x768x24", Nothing, root)
        Dim program As Process = Nothing
        Try
            Dim display As String = ":" & xvfb.StandardOutput.ReadLine()
            program = Start("mono", "TilesCache.exe", display, root)
            Dim window As String = ""
            ' Polls up to 60 times, 500 ms apart (about 30 seconds), because xdotool prints
            ' nothing until the window is mapped.
            For i As Integer = 1 To 60
                window = XDoTool("search --onlyvisible --name ""Tiles Cache Reorganizer""", display).Trim()
                If window <> "" Then Exit For
                Thread.Sleep(500)
            Next
            Assert.NotEqual("", window)

            ' The Start button's centre in the designer's 389 x 127 form, scaled to the window's size.
            Dim size As String() = XDoTool("getwindowgeometry " & window, display).Split(New Char() {" "c, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            ' The token after "Geometry:" reads as WxH.
            Dim wh As String() = size(Array.IndexOf(size, "Geometry:") + 1).Split("x"c)
            ' Integer division, so a 778x254 window gives x = 344 * 778 \ 389 = 688 and y = 103 *
            ' 254 \ 127 = 206.
            Dim x As Integer = (316 + 28) * CInt(wh(0)) \ 389
            Dim y As Integer = (92 + 11) * CInt(wh(1)) \ 127
            XDoTool("mousemove --window " & window & " " & x & " " & y & " click 1", display)
            Assert.True(program.WaitForExit(30000), "the program did not end after Start")

            Dim found As New List(Of String)
            For Each f As String In Directory.GetFiles(tiles, "*", SearchOption.AllDirectories)
                ' Paths become relative with forward slashes, and the ordinal sort puts
                ' "A/2/2/..." before "A/2/L..." to match the expected array.
                found.Add(f.Substring(tiles.Length + 1).Replace(Path.DirectorySeparatorChar, "/"c))
            Next
            found.Sort(StringComparer.Ordinal)
            Assert.Equal({"A/1/0/L5X40Y10.png", "A/2/2/0/L6X1Y100.png", "A/2/L4X3Y20.jpg", "B/L2X1Y1.png", "B/notes.txt"}, found)
        Finally
            ' The processes are killed before the folder is deleted, since the program may still
            ' have files open in it.
            If program IsNot Nothing AndAlso Not program.HasExited Then program.Kill()
            xvfb.Kill()
            Directory.Delete(root, True)
        End Try
    End Sub

    Private Shared Function Start(ByVal file As String, ByVal args As String, ByVal display As String, ByVal dir As String) As Process
        Dim info As New ProcessStartInfo(file, args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.WorkingDirectory = dir
        ' DISPLAY and MONO_IOMAP are set only for the program and xdotool, not for Xvfb itself.
        If display IsNot Nothing Then
            info.EnvironmentVariables("DISPLAY") = display
            info.EnvironmentVariables("MONO_IOMAP") = "all"
        End If
        Return Process.Start(info)
    End Function

    Private Shared Function XDoTool(ByVal args As String, ByVal display As String) As String
        Dim p As Process = Start("xdotool", args, display, Path.GetTempPath())
        ' Output is read to the end before WaitForExit, so a full pipe cannot stall xdotool.
        Dim output As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return output
    End Function

End Class
