Imports System.IO
Imports System.Runtime.InteropServices
Imports Xunit

''' <summary>The start command and quitting, tried on the built program in a process of its own.</summary>
Public Class ProcessTests
    Private Shared Function Launch() As Process
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppPath(), "TeaShoot2.exe") & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim game As Process = Process.Start(info)
        Dim credits As New List(Of String)
        Do While credits.Count < 9
            credits.Add(game.StandardOutput.ReadLine())
        Loop
        Assert.Equal({"MAKE:PRINOTIX", "MEMBER:TANUKI", "SPECIALTHANKS", "PRIRILIX", "MICROSOFT FOR VISUALSTUDIO",
                      "MICROSOFT FOR EXCEL", "MICROSOFT FOR WINDOWS", "MICROSOFT FOR VISUALBASIC.NET",
                      "HTTP://LANLALIA.EXAMPLE/aa.html"}, credits)
        ' Still running: it has read its data and waits on the title menu.
        Assert.False(game.WaitForExit(4000))
        Return game
    End Function

    ''' <summary>Ends with the pointer off the game's windows, so that none of this process's sees it.</summary>
    Private Shared Sub Xdotool(arguments As String)
        Process.Start("xdotool", arguments & " mousemove 1000 700").WaitForExit()
    End Sub

    <Fact>
    Public Sub StartPrintsTheCreditsReadsItsDataAndDeletesTheOldErrorReport()
        Dim report As String = Path.Combine(AppPath(), "ErrorReport.log")
        File.WriteAllText(report, "from the last run")
        Using game As Process = Launch()
            ' Deleted at the start; the running game may have begun a new one since.
            Assert.False(File.Exists(report) AndAlso File.ReadAllText(report).Contains("from the last run"))
            game.Kill()
        End Using
    End Sub

    <Fact>
    Public Sub QuitButtonEndsTheProgram()
        Using game As Process = Launch()
            Xdotool("mousemove 310 405 sleep 0.3 mousedown 1 sleep 0.3 mouseup 1")
            Assert.True(game.WaitForExit(10000))
            Assert.Equal(0, game.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingTheWindowDuringAGameFinishesItsRecording()
        Dim before As String() = Directory.GetFiles(DataPath("Replay"), "Replay*.dat")
        Dim windows As List(Of IntPtr) = TopWindows()
        Using game As Process = Launch()
            ' Keys go to the window under the pointer, whichever window of this process had the focus.
            Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
            XSetInputFocus(display, New IntPtr(1), 1, IntPtr.Zero)
            XCloseDisplay(display)
            Xdotool("mousemove 290 308 sleep 0.3 mousedown 1 sleep 0.3 mouseup 1 sleep 1 keydown space sleep 0.3 keyup space sleep 12")
            CloseWindows(TopWindows().Except(windows))
            Assert.True(game.WaitForExit(10000), "closed")
        End Using
        Dim recording As String = Directory.GetFiles(DataPath("Replay"), "Replay*.dat").Except(before).Single()
        Dim lines As String() = File.ReadAllLines(recording)
        File.Delete(recording)
        Assert.True(lines.Length > 100, lines.Length & " lines")
        Assert.Matches("^(\.|-?\d+,-?\d+,(True|False),\d+)$", lines.Last())
    End Sub

    Private Declare Function XOpenDisplay Lib "libX11.so.6" (name As IntPtr) As IntPtr
    Private Declare Function XDefaultRootWindow Lib "libX11.so.6" (display As IntPtr) As IntPtr
    Private Declare Function XQueryTree Lib "libX11.so.6" (display As IntPtr, window As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef count As Integer) As Integer
    Private Declare Function XInternAtom Lib "libX11.so.6" (display As IntPtr, name As String, onlyIfExists As Boolean) As IntPtr
    Private Declare Function XSendEvent Lib "libX11.so.6" (display As IntPtr, window As IntPtr, propagate As Boolean, mask As IntPtr, xEvent As Long()) As Integer
    Private Declare Function XSetInputFocus Lib "libX11.so.6" (display As IntPtr, focus As IntPtr, revertTo As Integer, time As IntPtr) As Integer
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (display As IntPtr) As Integer

    Private Shared Function TopWindows() As List(Of IntPtr)
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        Dim root, parent, children As IntPtr, count As Integer
        XQueryTree(display, XDefaultRootWindow(display), root, parent, children, count)
        Dim windows(count - 1) As IntPtr
        If count > 0 Then Marshal.Copy(children, windows, 0, count)
        XCloseDisplay(display)
        Return windows.ToList()
    End Function

    ''' <summary>Sends WM_DELETE_WINDOW, as a window manager does when a window is closed.</summary>
    Private Shared Sub CloseWindows(windows As IEnumerable(Of IntPtr))
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        For Each window As IntPtr In windows
            ' An XClientMessageEvent: type ClientMessage, serial, send_event, display, window,
            ' message_type, format and data, each in an 8-byte slot of the 192-byte XEvent.
            Dim message(23) As Long
            message(0) = 33
            message(2) = 1
            message(3) = display.ToInt64()
            message(4) = window.ToInt64()
            message(5) = XInternAtom(display, "WM_PROTOCOLS", False).ToInt64()
            message(6) = 32
            message(7) = XInternAtom(display, "WM_DELETE_WINDOW", False).ToInt64()
            XSendEvent(display, window, False, IntPtr.Zero, message)
        Next
        XCloseDisplay(display)
    End Sub
End Class
