Imports System.IO
Imports System.Threading
Imports DxLibDLL
Imports Xunit

''' <summary>RunGame itself, run on its own thread and played through the stand-in's keys and mouse.</summary>
Public Class FlowTests
    ''' <summary>
    ''' The intro slides stay up on their own. Only Space moves on to map 1.
    ''' </summary>
    <Fact>
    Public Sub IntroSlidesHoldUntilSpaceJumpsToTheGameSetup()
        SetValue("MapNumber", 0)
        Using game As New GameRun()
            ' NoDrawHP being true marks the title menu.
            Assert.True(Until(Function() GetValue(Of Boolean)("NoDrawHP")), "title menu")
            Assert.True(Click(285, 305, Function() Not GetValue(Of Boolean)("NoDrawHP")), "menu left")
            ' Each slide handle must be other than −1, the value DX.LoadGraph returns when a file
            ' can't be read.
            Assert.All({"Slide1", "Slide2", "Slide3", "Slide4"}, Sub(slide) Assert.NotEqual(-1, GetValue(Of Integer)(slide)))
            Thread.Sleep(2500)
            ' After 2.5 s with no key held, MapNumber is still 0.
            Assert.Equal(0, GetValue(Of Integer)("MapNumber"))
            Hold(DX.KEY_INPUT_SPACE)
            Assert.True(Until(Function() GetValue(Of Integer)("MapNumber") = 1, 3))
        End Using
    End Sub

    <Fact>
    Public Sub CalibrationEndsWithinTheTargetRateAndStageOneStartsWithItsMusic()
        Using game As New GameRun()
            game.ToStage()
            Dim rate As Integer = FPS.FPSnum
            ' After calibration, FPSnum must lie within 40 of MaxFPS, and WaitNum is back at
            ' DefaultWaitNum.
            Assert.InRange(rate, GetValue(Of Integer)("MaxFPS") - 40, GetValue(Of Integer)("MaxFPS") + 40)
            Assert.Equal(FPS.WaitNum, GetValue(Of Integer)("DefaultWaitNum"))
            Assert.Empty(Slots(8))
            ' DX keeps a private table from sound handle to play type. The stage track must appear
            ' there, and with the loop type 3.
            Assert.True(Until(Function() StandIn(Of Dictionary(Of Integer, Integer))("playing").ContainsKey(GetValue(Of Integer)("soundmem"))))
            Assert.Equal(DX.DX_PLAYTYPE_LOOP, StandIn(Of Dictionary(Of Integer, Integer))("playing")(GetValue(Of Integer)("soundmem")))
        End Using
    End Sub

    <Fact>
    Public Sub StagePlayMovesShootsAndFightsWithTheKeys()
        Using game As New GameRun()
            game.ToStage()
            Hold(DX.KEY_INPUT_RIGHT)
            Hold(DX.KEY_INPUT_DOWN)
            ' Holding right and down moves the player past 100 on both axes.
            Assert.True(Until(Function() Px > 100 AndAlso Py > 100, 5))
            Release(DX.KEY_INPUT_RIGHT)
            Release(DX.KEY_INPUT_DOWN)
            ' Held against the edge, the player stops within one step of it.
            Hold(DX.KEY_INPUT_LEFT)
            Assert.True(Until(Function() Px <= 0, 10))
            Thread.Sleep(300)
            ' After another 300 ms against the left edge, Px is still between −2 and 0.
            Assert.InRange(Px, -2, 0)
            Release(DX.KEY_INPUT_LEFT)
            Hold(DX.KEY_INPUT_SPACE)
            ' Space fires row-7 shots.
            Assert.True(Until(Function() Slots(7).Count > 0, 5))
            Hold(DX.KEY_INPUT_F)
            ' F lowers Pfight below 200. After Pfight is set to 1, Pnotfight must pass 900.
            Assert.True(Until(Function() Pfight < 200, 5))
            Pfight = 1
            Assert.True(Until(Function() Pnotfight > 900, 5))
            Slots(7).ForEach(Sub(s) DrawingOn(s) = False)
            Thread.Sleep(500)
            ' Half a second after the shots are switched off, none is listed under row 7.
            Assert.Empty(Slots(7))
            ' The map's columns scroll in and spawn their enemies.
            Assert.True(Until(Function() Slots(1).Count > 0, 10))
        End Using
    End Sub

    <Fact>
    Public Sub LeavingAStageLoadsTheNextWithItsTrackAndLeavingTheEndingReturnsToTheTitle()
        Using game As New GameRun()
            game.ToStage()
            ' Stage one's sound handle is kept to check that its track stops.
            Dim stageOne As Integer = GetValue(Of Integer)("soundmem")
            ' Setting LoadX to the map width Mx ends the stage at once.
            FPS.LoadX = GetValue(Of Integer)("Mx")
            Assert.True(Until(Function() GetValue(Of Integer)("MapNumber") = 2))
            Dim playing As Dictionary(Of Integer, Integer) = StandIn(Of Dictionary(Of Integer, Integer))("playing")
            ' The new stage's track is playing, and stage one's is gone from the table, as
            ' StopSoundMem removes it.
            Assert.True(Until(Function() playing.ContainsKey(GetValue(Of Integer)("soundmem")) AndAlso Not playing.ContainsKey(stageOne)))
            SetValue("MapNumber", 7)
            ' After the jump to map 7, the game waits until Px passes 90 before that stage is
            ' ended.
            Assert.True(Until(Function() Px > 90))
            FPS.LoadX = GetValue(Of Integer)("Mx")
            Assert.True(Until(Function() GetValue(Of Integer)("MapNumber") = 8))
            ' The ending, map 8, draws in black: GetColor(0, 0, 0).
            Assert.Equal(DX.GetColor(0, 0, 0), GetValue(Of UInteger)("FontColor"))
            Assert.True(Until(Function() Slots(98).Count = 1 AndAlso DrawingX(Slots(98)(0)) = 462))
            Thread.Sleep(300)
            ' The row-98 drawing stops at x 462 and is still there 300 ms later.
            Assert.Equal(462.0F, DrawingX(Slots(98)(0)))
            FPS.LoadX = GetValue(Of Integer)("Mx")
            ' Ending map 8 returns to the title: NoDrawHP is set and one row-118 drawing is shown.
            Assert.True(Until(Function() GetValue(Of Boolean)("NoDrawHP") AndAlso Slots(118).Count = 1))
        End Using
    End Sub

    <Fact>
    Public Sub SixLostLivesShowTheGameOverScreenAndRetryRestarts()
        Dim before As String() = Directory.GetFiles(DataPath("Replay"), "Replay*.dat")
        Using game As New GameRun()
            game.ToStage()
            ' Starting a stage adds exactly one new Replay*.dat file.
            Dim recording As String = Directory.GetFiles(DataPath("Replay"), "Replay*.dat").Except(before).Single()
            ' Lives 4 down to −1 means six losses.
            For lives As Integer = 4 To -1 Step -1
                Php = 0
                ' The lambda gets a copy of this pass's count. On the last loss, left < 0, no
                ' refill is expected.
                Dim left As Integer = lives
                ' Each loss refills Php and starts the recovery.
                Assert.True(Until(Function() GetValue(Of Integer)("RetryNum") = left AndAlso (left < 0 OrElse (Php = 255 AndAlso FPS.LibertyNum3 > 0))))
            Next
            ' Game over shows one row-125 and one row-127 drawing. Clicking (290, 305) removes the
            ' former, and the game restarts at the title.
            Assert.True(Until(Function() Slots(125).Count = 1 AndAlso Slots(127).Count = 1))
            Assert.True(Click(290, 305, Function() Slots(125).Count = 0))
            Assert.True(Until(Function() Slots(118).Count = 1 AndAlso GetValue(Of Boolean)("NoDrawHP")))
            ' The restart closed the game's recording: nothing holds the file open any more.
            File.Open(recording, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
            File.Delete(recording)
        End Using
    End Sub

    <Fact>
    Public Sub EverySettingInGameConfigTakesEffect()
        Dim settings As String = DataPath("GameConfig.dat")
        ' The shipped settings are kept and written back in Finally, whatever the test does.
        Dim shipped As String = File.ReadAllText(settings)
        ' Each line is Key/Value. "Volume/unknown", the empty line and the second MaxFPS line with
        ' a non-number are there to be ignored: MaxFPS must still read 300.
        File.WriteAllText(settings, String.Join(vbCrLf, "RandomSeed/77", "DisplayMagnification/1.5", "FullScreenScalingMode/2", "DefaultWaitNum/26",
            "MaxFPS/300", "DrawingNum/300", "WindowMode/0", "DeveloperPassWord/11851192", "AlwaysMiniDraw/1", "VelvetyScreen/1",
            "AlwaysRunFlag/1", "Randoming/1", "Volume/unknown", "", "MaxFPS/unread"))
        Try
            Using game As New GameRun()
                Assert.True(Until(Function() GetValue(Of Boolean)("NoDrawHP")))
                Assert.Equal(77, RandomSeed)
                ' DisplayMagnification ends up as DX's window scale rate.
                Assert.Equal(1.5, StandIn(Of Double)("rate"))
                Assert.Equal(2, StandIn(Of Integer)("scalingMode"))
                Assert.Equal(26, GetValue(Of Integer)("DefaultWaitNum"))
                Assert.Equal(300, GetValue(Of Integer)("MaxFPS"))
                ' DrawingNum sets the upper bound of the drawing arrays.
                Assert.Equal(300, UBound(DrawingOn))
                Assert.Equal(0, StandIn(Of Integer)("windowMode"))
                ' The password line turns on ThisIsDeveloper.
                Assert.True(GetValue(Of Boolean)("ThisIsDeveloper"))
                Assert.True(GetValue(Of Boolean)("VelvetyScreen"))
                Assert.Equal(-0.3, CDbl(Config(5, 1)), 3)
                Assert.NotEqual(0, StandIn(Of Integer)("alwaysRun"))
                Assert.True(GetValue(Of Boolean)("Randoming"))
                ' Both flags are logged to ErrorReport.log, which the game may be writing meanwhile.
                Dim report As String = Path.Combine(AppPath(), "ErrorReport.log")
                Assert.True(Until(Function()
                                      If Not File.Exists(report) Then Return False
                                      ' Opening with FileShare.ReadWrite lets the log be read
                                      ' while the game still holds it open for writing.
                                      Using log As New StreamReader(New FileStream(report, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                                          Dim text As String = log.ReadToEnd()
                                          Return text.Contains("Warning5:RandomingIsNotRecommendation") AndAlso text.Contains("Warning6:")
                                      End Using
                                  End Function, 5))
                ' AlwaysMiniDraw sets MiniDraw; the FPS tuning may clear it again within MaxFPS ± 10.
                Assert.True(GetValue(Of Boolean)("MiniDraw") OrElse Math.Abs(FPS.FPSnum - 300) <= 10)
            End Using
        Finally
            ' DX's fields are Shared, and these flags outlive the game. The settings file, flags,
            ' DrawingNum and window rate are reset so later tests start from defaults.
            File.WriteAllText(settings, shipped)
            For Each flag As String In {"ThisIsDeveloper", "VelvetyScreen", "Randoming", "MiniDraw"}
                SetValue(flag, False)
            Next
            DrawingNum = 500
            DX.SetWindowSizeExtendRate(1)
        End Try
    End Sub

    <Fact>
    Public Sub ReplayButtonPlaysTheChosenRecordingBackAndItsEndReturnsToTheTitle()
        NewField()
        Dim recording As New ReplayFile(False, "")
        ' 400 frames, each with the player at (123, 321) and Pfight 200, give a recording the
        ' playback can be checked against.
        For frame As Integer = 1 To 400
            recording.NextFrame(123, 321, False, 200)
        Next
        recording.Finish()
        ' The newest Replay*.dat is the one just finished.
        Dim name As String = Path.GetFileName(Directory.GetFiles(DataPath("Replay"), "Replay*.dat").OrderBy(Function(f) File.GetLastWriteTime(f)).Last())
        Try
            Using game As New GameRun()
                Assert.True(Until(Function() GetValue(Of Boolean)("NoDrawHP")))
                ' A thread answers the "Open" dialog with the recording's name. It must end within
                ' 5 s of the click on the replay button.
                Dim dialog As Thread = Answer("Open", name)
                Assert.True(Click(300, 355, Function() Not GetValue(Of Boolean)("NoDrawHP")))
                Assert.True(dialog.Join(5000))
                Hold(DX.KEY_INPUT_SPACE)
                ' Playback must restore the recorded position and Pfight.
                Assert.True(Until(Function() Px = 123 AndAlso Py = 321 AndAlso Pfight = 200, 60))
                Assert.True(Until(Function() GetValue(Of ReplayFile)("replay").ReadFinish))
                ' When the recording has been read to its end, the game returns to the title.
                Assert.True(Until(Function() GetValue(Of Boolean)("NoDrawHP") AndAlso Slots(118).Count = 1))
            End Using
        Finally
            ' The recording is deleted even if an assertion failed.
            File.Delete(DataPath("Replay", name))
        End Try
    End Sub
End Class
