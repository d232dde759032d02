Imports System.IO
Imports System.Threading
Imports DxLibDLL
Imports Xunit

''' <summary>Music, the developer console and the error report.</summary>
Public Class ServiceTests
    <Fact>
    Public Sub LoadMusicDecodesTheTrackPlaysItLoopingStopsTheLastAndDeletesTheBuffer()
        ' A two-byte track file. The assertions expect each loaded byte to be 255 minus the
        ' written one: 0 gives 255 and 200 gives 55.
        File.WriteAllBytes(DataPath("Sound", "test.dat"), {0, 200})
        Try
            ' Loading stage1 first leaves a track playing, so the next load can be checked for
            ' stopping it and clearing its buffer slot.
            Run("LoadMusic", "stage1")
            Dim before As Integer = GetValue(Of Integer)("soundmem")
            Run("LoadMusic", "test")
            Dim track As Integer = GetValue(Of Integer)("soundmem")
            Dim playing As Dictionary(Of Integer, Integer) = StandIn(Of Dictionary(Of Integer, Integer))("playing")
            Assert.Equal(DX.DX_PLAYTYPE_LOOP, playing(track))
            Assert.False(playing.ContainsKey(before))
            Assert.Null(StandIn(Of List(Of Byte()))("sounds")(before))
            Assert.Equal({CByte(255), CByte(55)}, StandIn(Of List(Of Byte()))("sounds")(track))
            ' No buf.mp3 may be left in the Sound folder once loading returns.
            Assert.False(File.Exists(DataPath("Sound", "buf.mp3")))
        Finally
            File.Delete(DataPath("Sound", "test.dat"))
        End Try
    End Sub

    Private Shared Sub Console(command As String)
        ' The answering thread starts before DeveloperStage so it can type the command and press
        ' OK while that call runs. The join fails the test if no such dialog was answered in time.
        Dim dialog As Thread = Answer("OK", command)
        Run("DeveloperStage")
        Assert.True(dialog.Join(10000))
    End Sub

    <Fact>
    Public Sub DeveloperConsoleCommandsSetTheGame()
        NewField()
        SetValue("ThisIsDeveloper", True)
        Try
            Console("php=100")
            Console("pfight=50")
            Console("px=40")
            Console("py=60")
            Console("noload=true")
            Assert.Equal({100, 50}, {Php, Pfight})
            Assert.Equal({40.0F, 60.0F}, {Px, Py})
            Assert.True(FPS.NoLoad)
            AddDrawing(1, 0, 5)
            ' Clearing enemies removes the row-1 drawing but keeps the player drawing that
            ' NewField added for row 0.
            Console("enemyclear")
            Assert.Empty(Slots(1))
            Assert.Single(Slots(0))
            Console("mapnumber=3")
            Console("mapreload")
            Assert.Equal(46, GetValue(Of Integer)("Mx"))
            Console("loadx=7")
            Assert.Equal(7, FPS.LoadX)
            Console("drawingnum=600")
            ' Resizing to 600 slots keeps the drawings already in use.
            Assert.Equal(600, UBound(DrawingOn))
            Assert.Single(Slots(0))
            Console("allclear")
            Assert.Empty(Slots(0))
        Finally
            SetValue("ThisIsDeveloper", False)
            ' DrawingNum goes back to 500 and the arrays are rebuilt, so later tests do not start
            ' with 600 slots.
            DrawingNum = 500
            SetDrawingNum()
        End Try
    End Sub

    <Fact>
    Public Sub DeveloperConsoleLogsBadCommandsValuesAndPasswords()
        NewField()
        SetValue("ThisIsDeveloper", True)
        Try
            Console("fly=1")
            Console("php=lots")
            SetValue("ThisIsDeveloper", False)
            ' With the flag off, DeveloperStage returns with no dialog answered here and logs only
            ' the wrong-password warning, the third entry.
            Run("DeveloperStage")
            Assert.Equal(3, ErrorList.Count)
            Assert.Equal("Warning3:ThisCommandIsInvalid", ErrorList(0))
            Assert.StartsWith("Error2:", ErrorList(1))
            Assert.Equal("Warning2:PassWordIsWrong!!", ErrorList(2))
        Finally
            SetValue("ThisIsDeveloper", False)
        End Try
    End Sub

    <Fact>
    Public Sub MessagesShowForOneFrameAndAreAppendedToTheErrorReport()
        NewField()
        Dim report As String = Path.Combine(AppPath(), "ErrorReport.log")
        ' Deleting the report first leaves only this test's lines in it.
        File.Delete(report)
        ErrorList.Add("Error9:first")
        Frames(1)
        Assert.DoesNotContain("Error9:first", ErrorList)
        ErrorList.Add("Error9:second")
        ' Two frames after the second message still give one report line for it, because a message
        ' leaves ErrorList after the frame that shows it.
        Frames(2)
        Dim lines As String() = File.ReadAllLines(report).Where(Function(l) l.Contains("Error9")).ToArray()
        Assert.Equal(2, lines.Length)
        Assert.EndsWith("Message:Error9:first", lines(0))
        Assert.EndsWith("Message:Error9:second", lines(1))
    End Sub
End Class
