''' <summary>
''' The screen saver (/s), its panes (frmMulti) and its preview (/p). The savers are copies of the
''' built ssPlus.exe, so their /p is a real preview.
''' </summary>
Public Class RunTests

    Private Const GW_CHILD As Integer = 5

    <DllImport("User32", SetLastError:=True)> _
    Private Shared Function GetWindow( _
                        ByVal hWnd As IntPtr, _
                        ByVal uCmd As Integer) As IntPtr
    End Function

    ''' <summary>
    ''' The test assembly's own program is copied as .scr files, so each pane starts this program
    ''' with /p.
    ''' </summary>
    Private Shared ReadOnly Exe As String = GetType(frmMulti).Assembly.Location

    Private Function SaverFolder(ByVal count As Integer) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        For i As Integer = 1 To count
            File.Copy(Exe, Path.Combine(dir, String.Format("saver{0}.scr", i)))
        Next
        Return dir
    End Function

    '' A config for the whole desktop with a saver in each pane:
    Private Function WholeDesktop(ByVal file As String, ByVal dir As String, ByVal divide As DIVIDE_SCREEN_MODE) As clsXmlFile(Of clsConfig)
        ' A file that does not exist yet gives new settings. Index -1 with EveryDisplay False is
        ' the whole-desktop layout, with one saver per pane in name order.
        Dim cnf As New clsXmlFile(Of clsConfig)(file)
        Dim info As New clsDisplayInfo With {.Index = -1, .Divide = divide}
        For Each scr As String In Directory.GetFiles(dir, "*.scr").OrderBy(Function(f) f)
            info.Saver.List.Add(New clsSSInfo With {.FileName = scr})
        Next
        cnf.Item.EveryDisplay = False
        cnf.Item.DisplayList.Add(info)
        Return cnf
    End Function

    '' How many processes have dir in their command line:
    Private Function Running(ByVal dir As String) As Integer
        ' pgrep -f matches against the full command line, and dir is a fresh random folder, so
        ' only savers started from it are counted.
        Dim psi As New ProcessStartInfo("pgrep", "-f " & dir) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            Dim lines As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' pgrep prints one line per match. Empty pieces, such as after the last LF, are
            ' dropped.
            Return lines.Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).Length
        End Using
    End Function

    Private Sub MovePointer(ByVal x As Integer, ByVal y As Integer)
        ' xdotool moves the real pointer, which the program under test sees as mouse input.
        Process.Start("xdotool", String.Format("mousemove {0} {1}", x, y)).WaitForExit()
    End Sub

    <Fact>
    Public Sub PanesRunTheirSaversUntilTheFormCloses()
        Dim dir As String = SaverFolder(4)
        gSetting = WholeDesktop(Path.Combine(dir, "ssPlus.xml"), dir, DIVIDE_SCREEN_MODE.FOUR)
        Dim savers As List(Of clsSSInfo) = gSetting.Item.DisplayList(0).Saver.List

        Dim frm As New frmMulti
        frm.Show()
        Dim pane As PictureBox = frm.Controls.OfType(Of PictureBox)().Single()
        ' The expected locations are the top-left corners of the four quarters, ordered by each
        ' pane's Tag.
        Dim w As Integer = pane.ClientSize.Width \ 2, h As Integer = pane.ClientSize.Height \ 2
        Assert.Equal({New Point(0, 0), New Point(w, 0), New Point(0, h), New Point(w, h)},
                     pane.Controls.OfType(Of PictureBox)().OrderBy(Function(p) CInt(p.Tag)).Select(Function(p) p.Location))
        ' Every saver has put a child window into its pane.
        Assert.All(savers, Sub(s) Assert.True(s.IsWindow()))
        Assert.Equal(4, Running(dir))

        ' Closing the form has to leave none of the four processes running.
        frm.Close()
        Assert.Equal(0, Running(dir))
    End Sub

    <Fact>
    Public Sub PerDisplayPaneCoversItsMonitorWhereverTheFormStarts()
        gSetting = New clsXmlFile(Of clsConfig)(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()))
        gSetting.Item.EveryDisplay = True
        gSetting.Item.DisplayList.Add(New clsDisplayInfo With {.Index = 0, .Divide = DIVIDE_SCREEN_MODE.ONE})

        '' As when the desktop begins left of or above the primary monitor:
        Using frm As New frmMulti With {.FormBorderStyle = FormBorderStyle.None, .StartPosition = FormStartPosition.Manual, .Location = New Point(40, 30)}
            frm.Show()
            Dim pane As PictureBox = frm.Controls.OfType(Of PictureBox)().First(Function(p) CInt(p.Tag) = 0)
            Assert.Equal(Screen.AllScreens(0).Bounds, pane.RectangleToScreen(pane.ClientRectangle))
        End Using
    End Sub

    <Fact>
    Public Sub ScreenSaverEndsWhenThePointerMoves()
        Dim dir As String = SaverFolder(1)
        ' The file goes in dir/ssPlus, and XDG_CONFIG_HOME is set to dir below. On Unix, .NET maps
        ' ApplicationData to that variable, so the started process's gSetting reads this file.
        Assert.True(WholeDesktop(Path.Combine(dir, "ssPlus", "ssPlus.xml"), dir, DIVIDE_SCREEN_MODE.ONE).Save())
        ' The pointer is placed first, so the saver records 100,100 as its start position.
        MovePointer(100, 100)

        Dim psi As New ProcessStartInfo(Exe, "/s") With {.UseShellExecute = False}
        psi.EnvironmentVariables("XDG_CONFIG_HOME") = dir
        Using p As Process = Process.Start(psi)
            '' Its saver starts, then any move from where the pointer stood ends it:
            Dim sw As Stopwatch = Stopwatch.StartNew()
            ' Polls for up to 30 seconds until the saver process appears.
            Do While Running(dir) = 0 AndAlso sw.Elapsed.TotalSeconds < 30
                Threading.Thread.Sleep(200)
            Loop
            Assert.Equal(1, Running(dir))
            For i As Integer = 1 To 30
                ' Odd i moves the pointer to x = 300 and even i back to x = 100. Each step is 200
                ' pixels, far over MOUSE_MOVE_LIMIT, and every step is a real move.
                MovePointer(100 + (i Mod 2) * 200, 100)
                If p.WaitForExit(1000) Then Exit For
            Next
            Assert.True(p.HasExited)
            ' Exit code 0 shows the program closed itself normally.
            Assert.Equal(0, p.ExitCode)
        End Using
        ' Ending /s must also end the saver it launched.
        Assert.Equal(0, Running(dir))
    End Sub

    <Fact>
    Public Sub PreviewShowsInsideTheGivenWindow()
        Using frm As New Form, pic As New PictureBox With {.Dock = DockStyle.Fill}
            frm.Controls.Add(pic)
            frm.Show()
            '' "/x:<n>" in capitals, as Windows may pass it:
            Using p As Process = Process.Start(New ProcessStartInfo(Exe, "/P:" & pic.Handle.ToString()) With {.UseShellExecute = False})
                Dim sw As Stopwatch = Stopwatch.StartNew()
                ' Polls for up to 30 seconds until the preview window appears as a child of the
                ' picture box.
                Do While GetWindow(pic.Handle, GW_CHILD) = IntPtr.Zero AndAlso sw.Elapsed.TotalSeconds < 30
                    Threading.Thread.Sleep(200)
                Loop
                Assert.NotEqual(IntPtr.Zero, GetWindow(pic.Handle, GW_CHILD))
                ' In preview mode keys and mouse do not end the program, so it is killed.
                p.Kill()
                p.WaitForExit()
            End Using
        End Using
    End Sub

End Class
