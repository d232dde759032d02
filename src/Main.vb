' Runs a complete side-scrolling shooting game on DxLib, from reading settings and data tables
' through a mouse-driven title menu, slides, frame-rate calibration, stage play, game over and
' replay end, looping back to the start through the Restart label. Every on-screen object lives in
' a numbered slot spread across the parallel Drawing* arrays. AddDrawing claims a free slot and
' places it by its config row's start rule. DrawDrawing is called once per frame to draw, fire,
' move, collide and retire every live slot, using DrawingHit for overlaps and DieEvents for
' deaths. The shared FPS object carries frame timing together with flags that pass between these
' calls, and Config must be loaded, Rng seeded and DxLib initialised before the first AddDrawing
' or drawing call.
Imports System.IO
Imports System.Text
Imports System.Math
Imports DxLibDLL
Imports DxLibDLL.DX
Module Main

    ''' <summary>
    ''' Seeded from RandomSeed once the settings file has been read. The module's Rnd wrapper draws
    ''' from it, so a given seed and the same sequence of calls give the same spawn positions and
    ''' speeds.
    ''' </summary>
    Public Rng As Random
    ''' <summary>
    ''' Scratch copies of the current slot's position and config row columns. DrawDrawing refills
    ''' them at the top of each slot iteration and reads them throughout that slot's drawing, firing
    ''' and movement, so they are only meaningful inside that loop body.
    ''' </summary>
    Private x As Integer
    Private y As Integer
    Private drawConfig As Integer
    Private num As Integer
    Private st As String
    Private height As Integer
    Private width As Integer
    Private move As Integer
    Private moveTypeX As String
    Private moveTypeY As String
    Private damege As Integer
    Private shell As Integer
    Private hp As Integer
    Private start As Integer
    Private hit As Integer
    Private drawFine As Fine
    ''' <summary>
    ''' Column indices into Config. Each line of Data\Config.dat is split on backslashes into
    ''' columns 0 to 11 in this order, and a row's index is the configNum that AddDrawing receives.
    ''' </summary>
    Public Const ConfigNumber As Integer = 0
    Public Const ConfigText As Integer = 1
    Public Const ConfigHeight As Integer = 2
    Public Const ConfigWidth = 3
    Public Const ConfigMove = 4
    Public Const ConfigTypeX = 5
    Public Const ConfigTypeY = 6
    Public Const ConfigDamege = 7
    Public Const ConfigShell = 8
    Public Const ConfigHP = 9
    Public Const ConfigStart = 10
    Public Const ConfigHit = 11

    ''' <summary>
    ''' AnimePattern values. With AnimeFlash, a slot whose AnimeNum is 2 is hidden on the next logic
    ''' tick (2 Mod 2 = 0), shown on the tick after (1 Mod 2 = 1), and then stops flashing once
    ''' AnimeNum reaches 0.
    ''' </summary>
    Public Const AnimeNo = 0

    Public Const AnimeFlash = 1

    ''' <summary>
    ''' Px and Py are the player's top-left position in screen pixels. PX2 and PY2 are another
    ''' player's position; in this module only MSGprocess writes them, and they are read by start
    ''' type -6 and by row number -2.
    ''' </summary>
    Public Px As Single
    Public Py As Single
    Public PX2 As Single
    Public PY2 As Single
    Private PHP2 As Integer
    Private PFIGHT2 As Integer
    Private PID2 As Integer
    Private Pwidth As Integer
    Private Pheight As Integer
    Private Pnum As Integer
    Private Pst As String
    Private Pinterval As Integer
    Private Pmove As Single
    ''' <summary>
    ''' Php is normally capped at 255 and reaches up to 1020 once OrangeGauge is on; the HUD divides
    ''' it by 4 in that state so the bar keeps its 255-pixel width. Pfight is energy from 0 to 255
    ''' drained by holding F, and Pnotfight is the lockout countdown that begins when that energy
    ''' runs out.
    ''' </summary>
    Public Php As Integer
    Public Pfight As Integer
    Public Pnotfight As Integer

    ''' <summary>
    ''' Upper bound of the column dimension, giving 12 columns numbered 0 to 11.
    ''' </summary>
    Private Const ConfigArr = 11
    Public ConstConfig() As String
    ''' <summary>
    ''' Columns come first and rows second because ReDim Preserve can only grow the last dimension,
    ''' and rows are added one at a time while Config.dat is read.
    ''' </summary>
    Public Config(ConfigArr, 0) As String
    ''' <summary>
    ''' Upper bound shared by all six slot arrays. AddDrawing only hands out slots 1 to DrawingNum,
    ''' and every array must be resized together through SetDrawingNum, because loops over one array
    ''' use another's bound.
    ''' </summary>
    Public DrawingNum As Integer = 500
    Public DrawingConfig(DrawingNum) As Integer
    Public DrawingOn(DrawingNum) As Boolean
    Public DrawingX(DrawingNum) As Single
    Public DrawingY(DrawingNum) As Single
    Public DrawingFine(DrawingNum) As Fine
    Public DrawingHP(DrawingNum) As Integer
    ''' <summary>
    ''' Map is indexed by row and then column, both starting at 1, with column 0 left as zeros. My
    ''' is the row count, Mx is the column count, and each cell holds a config row number or 0 for
    ''' empty.
    ''' </summary>
    Private Map(,) As Integer
    Private Mx As Integer
    Private My As Integer
    Private MapNumber As Integer
    Private PlayNum As Integer
    Private Sound12 As Integer
    Private AssemblerTea As Integer
    Private MaxDrawing As Integer
    Private DrawingTime As Long
    Private bufTime As Long
    ''' <summary>
    ''' Divisor applied when VelvetyScreen is on. Speeds are divided by 5 as rows and spawns are
    ''' created, and FPS.DrawDraw is divided by 5 as well, so objects move in smaller steps on more
    ''' frequent logic ticks.
    ''' </summary>
    Private Const Vsc As Integer = 5
    Public FPS As New Fine
    ''' <summary>
    ''' Target frame rate. Calibration accepts a reading within ±40 of it, and DrawDrawing stops
    ''' adjusting the wait once a reading falls within ±10.
    ''' </summary>
    Private MaxFPS As Integer = 320
    Private FontColor As UInteger
    ''' <summary>
    ''' NyanCat receives the A1 to A9 bitmaps at Configstart, while IMAGE1 drawing uses
    ''' NyanCatPicture, which receives B1 to B9. Element 0 of both arrays is never loaded.
    ''' </summary>
    Private NyanCat(9) As Integer

    ''' <summary>
    ''' Messages are queued from anywhere and consumed by the next DrawDrawing call, which shows
    ''' them for that single frame, appends them to ErrorReport.log and then empties the list.
    ''' </summary>
    Public ErrorList As New List(Of String)
    ''' <summary>
    ''' The ending sequence uses GoalEvent to mark that it has begun, GoalEvent_Append to make sure
    ''' its object is added only once, and GoalEvent_ID to hold that object's slot.
    ''' </summary>
    Private GoalEvent As Boolean
    Private GoalEvent_Append As Boolean
    Private GoalEvent_ID As Integer
    Private Tan As Integer
    Private TeaShoot2 As Integer
    Private GameOver As Integer
    Private NoDrawHP As Boolean
    ''' <summary>
    ''' Slot of the mouse cursor object while a menu is shown. DrawingHit type 5 reads this slot's
    ''' Stage4BossFlag as "mouse button down", so the flag must be refreshed every menu frame.
    ''' </summary>
    Private cursor As Integer
    ''' <summary>
    ''' Remaining lives. A death with RetryNum already at 0 takes it below zero and triggers the
    ''' game over screen.
    ''' </summary>
    Private RetryNum As Integer
    Private ComeBackStart As Boolean
    ''' <summary>
    ''' Set by the type 6 pickup in DrawingHit and cleared on every restart. It switches the HP cap
    ''' to 1020, recolours the HP bar and player text, and shortens the shot interval from 30 to 22.
    ''' </summary>
    Private OrangeGauge As Boolean
    Private Slide1 As Integer
    Private Slide2 As Integer
    Private Slide3 As Integer
    Private Slide4 As Integer
    Private CursorPicture As Integer
    ''' <summary>
    ''' Built after StartMenu from replayBoolean and replayPath. replayBoolean becomes True only
    ''' when SelectReplay accepts a file, and EndApp calls Finish only when it is False.
    ''' </summary>
    Private replay As ReplayFile
    Private replayBoolean As Boolean
    Private replayPath As String
    Private ShotBoolean As Boolean
    Private soundmem As Integer
    ''' <summary>
    ''' Turned on only by the DeveloperPassWord setting. It enables the debug overlay in DrawDrawing
    ''' and the F4 command box.
    ''' </summary>
    Private ThisIsDeveloper As Boolean = False
    ''' <summary>
    ''' Initial frame wait, replaced after calibration by the calibrated value. DrawDrawing falls
    ''' back to it whenever the measured FPS exceeds MaxFPS + 100.
    ''' </summary>
    Private DefaultWaitNum As Integer = 0
    Private MiniDraw As Boolean = False
    Private VelvetyScreen As Boolean = False
    ''' <summary>
    ''' When set, AddDrawing picks slots at random instead of taking the lowest free one.
    ''' </summary>
    Private Randoming As Boolean = False
    Private NyanCatPicture(9) As Integer
    Public RandomSeed As Integer = 1000
    ''' <summary>
    ''' Never returns except by End. Each pass through Restart reloads every data file, replays the
    ''' title flow, calibrates timing and then runs stage frames until replay.ReadFinish, a game
    ''' over or the end of map 8 jumps back. Each frame, DrawDrawing is called before player input
    ''' and scrolling changes state, and FPS.Num throttles WaitTimer to one call every six frames.
    ''' </summary>
    <STAThread>
    Sub RunGame()
' Reached on first entry, after a game over, after the ending map, and after a replay finishes.
' Any replay object from the previous run is finished before the flags it depends on are reset.
Restart:
        If replay IsNot Nothing Then
            replay.Finish()
        End If
        replayBoolean = False
        GoalEvent = False
        GoalEvent_Append = False
        FPS = New Fine
        SetBackgroundColor(0, 0, 0)
        FontColor = GetColor(255, 255, 255)
        ' Removing the log here means ErrorReport.log only holds messages from the current run.
        File.Delete(AppPath() + "\ErrorReport.log")
        Console.WriteLine("MAKE:PRINOTIX")
        Console.WriteLine("MEMBER:TANUKI")
        Console.WriteLine("SPECIALTHANKS")
        Console.WriteLine("PRIRILIX")
        Console.WriteLine("MICROSOFT FOR VISUALSTUDIO")
        Console.WriteLine("MICROSOFT FOR EXCEL")
        Console.WriteLine("MICROSOFT FOR WINDOWS")
        Console.WriteLine("MICROSOFT FOR VISUALBASIC.NET")
        Console.WriteLine("HTTP://LANLALIA.EXAMPLE/aa.html")
        ' Each line has the form Key/Value, and values are converted implicitly to each target's
        ' type. Reading stops at the first empty line or at the end of the file, because ReadLine
        ' then returns Nothing, which compares equal to "". Unknown keys are ignored, and the flag
        ' keys count as on only when the value equals 1.
        Using sr As New StreamReader(AppPath() + "\Data\GameConfig.dat")
            Dim str = sr.ReadLine
            Do While str <> ""
                Dim text() As String = str.Split("/")
                Select Case text(0)
                    Case "RandomSeed"
                        RandomSeed = text(1)
                    Case "DisplayMagnification"
                        SetWindowSizeExtendRate(text(1))
                    Case "FullScreenScalingMode"
                        SetFullScreenScalingMode(text(1))
                    Case "DefaultWaitNum"
                        DefaultWaitNum = text(1)
                        FPS.WaitNum = DefaultWaitNum
                    Case "MaxFPS"
                        MaxFPS = text(1)
                    ' SetDrawingNum resizes without preserving contents, which is safe here
                    ' because no slot is in use yet. The loop at 178 then fills every slot with a
                    ' Fine object.
                    Case "DrawingNum"
                        DrawingNum = text(1)
                        SetDrawingNum()
                    Case "WindowMode"
                        ChangeWindowMode(text(1))
                    ' A matching value turns on developer mode and queues a warning so the mode is
                    ' visible on screen and in the log.
                    Case "DeveloperPassWord"
                        Dim value As String = text(1)
                        If value = "11851192" Then
                            ThisIsDeveloper = True
                            ErrorList.Add("Warning6:""ThisIsDeveloper""IsTrue")
                        End If
                    Case "AlwaysMiniDraw"
                        MiniDraw = text(1) = 1
                    Case "VelvetyScreen"
                        VelvetyScreen = text(1) = 1
                    Case "AlwaysRunFlag"
                        SetAlwaysRunFlag(text(1) = 1)
                    Case "Randoming"
                        Randoming = text(1) = 1
                        ErrorList.Add("Warning5:RandomingIsNotRecommendation")
                End Select
                str = sr.ReadLine
            Loop
        End Using
        ' Created only after the settings loop, so a RandomSeed line anywhere in the file takes
        ' effect for the whole run.
        Rng = New Random(RandomSeed)
        For i As Integer = 0 To DrawingNum
            DrawingFine(i) = New Fine
        Next
        SetPosition(0, 0)
        ' Must succeed before any graphic, font or sound call. On failure the process ends
        ' immediately after the message box.
        If DxLib_Init() = -1 Then
            MsgBox("DXライブラリを初期化することができませんでした。" & vbCrLf & "DXライブラリを使用しているアプリを停止させる必要があります。")
            ErrorList.Add("Error3:CAN NOT INIT THE DXLIB.")
            End
        End If
        FontColor = GetColor(255, 255, 255)
        ' Pure green becomes transparent in bitmaps loaded afterwards, so this has to come before
        ' the LoadGraph calls.
        SetTransColor(0, 255, 0)
        SetWindowText("お茶シューティング2")
        For i As Integer = 1 To 9
            NyanCatPicture(i) = LoadGraph(AppPath() + "\Data\Picture\B" & i & ".bmp")
        Next
        SetFontSize(15)
        ChangeFont("MS UI Gothic")
        ' Each line becomes one row, with 12 backslash-separated fields and the literal text
        ' VBCRLF turned into a line break. A line with fewer than 12 fields throws. Row numbers
        ' follow file order starting at 0, and row 0 is used as the player.
        Using sr As New StreamReader(AppPath() + "\Data\Config.dat", Encoding.GetEncoding("shift_jis"))
            Dim str As String = sr.ReadLine
            Dim i As Integer = -1

            Do While str <> ""
                i += 1
                ReDim Preserve Config(ConfigArr, i)
                Dim fields() As String = str.Split("\")

                For ii As Integer = 0 To ConfigArr
                    Config(ii, UBound(Config, 2)) = fields(ii).Replace("VBCRLF", vbCrLf)

                Next
                ' Start types 4 and 7 keep their TypeX and TypeY columns as "~"-separated lists,
                ' so they are left untouched. Every other row has its speeds divided by 5 and
                ' stored back as text; for example, a TypeX of -2 becomes -0.4.
                If VelvetyScreen Then
                    Select Case Config(ConfigStart, UBound(Config, 2))
                        Case 4, 7

                        Case Else
                            Config(ConfigTypeX, UBound(Config, 2)) = CSng(Config(ConfigTypeX, UBound(Config, 2)) / Vsc)
                            Config(ConfigTypeY, UBound(Config, 2)) = CSng(Config(ConfigTypeY, UBound(Config, 2)) / Vsc)
                    End Select
                End If
                str = sr.ReadLine
            Loop
        End Using

        ' Read in the same way as Config.dat, one string per line with VBCRLF expanded, growing
        ' the array until the first empty line.
        Using sr As New StreamReader(AppPath() + "\Data\ConstConfig.dat", Encoding.GetEncoding("shift_jis"))
            Dim str As String = sr.ReadLine
            Dim i As Integer = -1

            Do While str <> ""
                i += 1
                ReDim Preserve ConstConfig(i)
                ConstConfig(i) = str.Replace("VBCRLF", vbCrLf)
                str = sr.ReadLine
            Loop
        End Using
        OrangeGauge = False

        Tan = LoadGraph(AppPath() + "\Data\Picture\旦.bmp")
        TeaShoot2 = LoadGraph(AppPath() + "\Data\Picture\TeaShoot2.bmp")
        GameOver = LoadGraph(AppPath() + "\Data\Picture\GameOver.bmp")
        Slide1 = LoadGraph(AppPath() + "\Data\Picture\001.bmp")
        Slide2 = LoadGraph(AppPath() + "\Data\Picture\002.bmp")
        Slide3 = LoadGraph(AppPath() + "\Data\Picture\003.bmp")
        Slide4 = LoadGraph(AppPath() + "\Data\Picture\004.bmp")
        CursorPicture = LoadGraph(AppPath() + "\Data\Picture\cursor.bmp")
        ' Blocks until a menu choice sets FPS.LibertyBoolean1. Choosing a replay there sets
        ' replayBoolean and replayPath, which is why ReplayFile is created only after this call.
        StartMenu()
        replay = New ReplayFile(replayBoolean, replayPath)
        ' Intro sequence. The current screen is captured, then darkened 40 times by 25 brightness
        ' steps at 20 ms intervals, about 0.8 s, before a slide is held for 300 × 10 ms, about 3
        ' s. The slides run in the order 2, 1, 3, 4. Space at any point jumps to Configstart, so
        ' the capture handle is still live on arrival.
        Dim copy As Integer = MakeGraph(640, 480)
        GetDrawScreenGraph(0, 0, 640, 480, copy)
        For i As Integer = 1 To 40
            ClearDrawScreen()
            ' The filter changes the copied image in place, so each pass darkens the result of the
            ' previous one rather than the original capture.
            GraphFilter(copy, DX_GRAPH_FILTER_HSB, 0, 0, 0, -25)
            DrawGraph(0, 0, copy, 0)
            WaitTimer(20)

            Select Case CheckHitKey(KEY_INPUT_SPACE)
                Case 1
                    GoTo Configstart
            End Select
        Next
        DrawGraph(0, 0, Slide2, 0)
        For i As Integer = 1 To 300
            Select Case CheckHitKey(KEY_INPUT_SPACE)
                Case 1
                    GoTo Configstart
            End Select
            WaitTimer(10)
        Next

        DeleteGraph(copy)
        copy = MakeGraph(640, 480)
        GetDrawScreenGraph(0, 0, 640, 480, copy)
        For i As Integer = 1 To 40
            ClearDrawScreen()
            GraphFilter(copy, DX_GRAPH_FILTER_HSB, 0, 0, 0, -25)
            DrawGraph(0, 0, copy, 0)
            WaitTimer(20)

            Select Case CheckHitKey(KEY_INPUT_SPACE)
                Case 1
                    GoTo Configstart
            End Select
        Next
        DrawGraph(0, 0, Slide1, 0)
        For i As Integer = 1 To 300
            Select Case CheckHitKey(KEY_INPUT_SPACE)
                Case 1
                    GoTo Configstart
            End Select
            WaitTimer(10)
        Next
        DeleteGraph(copy)
        copy = MakeGraph(640, 480)
        GetDrawScreenGraph(0, 0, 640, 480, copy)
        For i As Integer = 1 To 40
            ClearDrawScreen()
            GraphFilter(copy, DX_GRAPH_FILTER_HSB, 0, 0, 0, -25)
            DrawGraph(0, 0, copy, 0)
            WaitTimer(20)

            Select Case CheckHitKey(KEY_INPUT_SPACE)
                Case 1
                    GoTo Configstart
            End Select
        Next
        DrawGraph(0, 0, Slide3, 0)
        For i As Integer = 1 To 300
            Select Case CheckHitKey(KEY_INPUT_SPACE)
                Case 1
                    GoTo Configstart
            End Select
            WaitTimer(10)
        Next
        DeleteGraph(copy)
        copy = MakeGraph(640, 480)
        GetDrawScreenGraph(0, 0, 640, 480, copy)
        For i As Integer = 1 To 40
            ClearDrawScreen()
            GraphFilter(copy, DX_GRAPH_FILTER_HSB, 0, 0, 0, -25)
            DrawGraph(0, 0, copy, 0)
            WaitTimer(20)

            Select Case CheckHitKey(KEY_INPUT_SPACE)
                Case 1
                    GoTo Configstart
            End Select
        Next
        DrawGraph(0, 0, Slide4, 0)
        For i As Integer = 1 To 300
            Select Case CheckHitKey(KEY_INPUT_SPACE)
                Case 1
                    GoTo Configstart
            End Select
            WaitTimer(10)
        Next
        DeleteGraph(copy)
        copy = MakeGraph(640, 480)
        GetDrawScreenGraph(0, 0, 640, 480, copy)
        For i As Integer = 1 To 40
            ClearDrawScreen()
            GraphFilter(copy, DX_GRAPH_FILTER_HSB, 0, 0, 0, -25)
            DrawGraph(0, 0, copy, 0)
            WaitTimer(20)

            Select Case CheckHitKey(KEY_INPUT_SPACE)
                Case 1
                    ' The last fade leaves its loop on Space instead of jumping, because
                    ' Configstart follows directly anyway.
                    Exit For
            End Select
        Next


Configstart:
        ' Every path into this label arrives with a live capture handle, so it is released here
        ' exactly once.
        DeleteGraph(copy)
        MapNumber = 1
        ' LoadMap clears all slots and adds the player before the first map is read. The player's
        ' text and size are then taken from config row 0, which the movement bounds checks depend
        ' on.
        LoadMap("Map" & MapNumber & ".dat")
        Pst = Config(ConfigText, 0)
        Pheight = CInt(Config(ConfigHeight, 0))
        Pwidth = CInt(Config(ConfigWidth, 0))
        Php = 255
        Pfight = 255
        ' One hundred copies of row 8 serve as a drawing load while the frame wait is calibrated,
        ' and they are removed once calibration ends.
        For i As Integer = 1 To 100
            AddDrawing(8)

        Next
        SetTransColor(0, 255, 0)
        For i As Integer = 1 To 9
            NyanCat(i) = LoadGraph(AppPath() & "\Data\Picture\A" & i & ".bmp")
        Next
        ' Logic runs in DrawDrawing only when FPS.DrawNum has reached DrawDraw, and DrawNum is
        ' reset once it reaches twice DrawDraw. With 5, calls 1 to 4 only draw and calls 5 to 10
        ' also fire, move and collide. With VelvetyScreen, CInt(5 / 5) = 1, so every call runs
        ' logic.
        FPS.DrawDraw = 5
        If VelvetyScreen Then
            FPS.DrawDraw = CInt(FPS.DrawDraw / Vsc)
        End If
        ' DrawDrawing adjusts FPS.WaitNum by ±2 whenever a new FPS reading is outside ±10 of
        ' MaxFPS. This loop keeps calling it until a reading lands within ±40; with MaxFPS 320 it
        ' stops on any reading from 280 to 360.
        Do
            EndApp()
            DrawDrawing()

            ClearDrawScreen()

            DrawString(0, 0, "FPSを調整中です。" & vbCrLf & FPS.FPSnum & "fps" & vbCrLf & FPS.WaitNum & "wait", GetColor(255, 255, 255))

            FPS.Num += 1
            If FPS.Num > 5 Then
                FPS.Num = 0
                WaitTimer(FPS.WaitNum)
            End If
        Loop Until FPS.FPSnum <= MaxFPS + 40 And FPS.FPSnum >= MaxFPS - 40
        ' The calibrated wait becomes the value DrawDrawing falls back to when FPS overshoots.
        DefaultWaitNum = FPS.WaitNum
        ' Clears the load objects from slot 1 upward and then adds the player back, so stage play
        ' starts with only the player on screen.
        For i As Integer = 1 To DrawingNum
            DrawingOn(i) = False
        Next
        AddDrawing(0)
        FPS.LoadX = 0
        RetryNum = 5
        WaitScreen()
        LoadMusic("stage1")
        Do
            EndApp()
            ' On each death a life is spent, HP is refilled, and LibertyNum3 is set to 600. It
            ' drops by 2 per frame, so HP stays pinned at the current cap for 300 frames. A death
            ' with no lives left shows the game over screen and restarts.
            If Php <= 0 Then
                RetryNum -= 1
                Php = 255
                FPS.LibertyNum3 = 600
                If RetryNum < 0 Then
                    GameOverScreen()
                    ComeBackStart = True
                End If
            End If
            If FPS.LibertyNum3 > 0 Then
                If OrangeGauge Then
                    Php = 1020
                Else
                    Php = 255
                End If

                FPS.LibertyNum3 -= 2
            End If
            If ComeBackStart Then
                ComeBackStart = False
                GoTo Restart
            End If
            ' Map 8 is the ending map, where HP is held at 255.
            If MapNumber = 8 Then
                Php = 255
            End If
            ' Under MiniDraw the screen is cleared only on logic calls. DrawDrawing also skips
            ' drawing on the other calls, so the last full frame stays visible in between.
            If MiniDraw = False Or ((MiniDraw = True) And FPS.DrawNum >= FPS.DrawDraw) Then ClearDrawScreen()
            DrawDrawing()

            ' While FPS.NoLoad is off, one map column is spawned every 101 frames, since ScrollNum
            ' is reset once it passes 100. Start types for bosses set NoLoad, which holds the map
            ' at its current column until the boss's death handling clears it.
            If FPS.NoLoad = False Then
                FPS.ScrollNum += 1
                If FPS.ScrollNum > 100 Then
                    FPS.ScrollNum = 0
                    FPS.LoadX += 1
                    ' Stage change. The player is first nudged left by about 5 px, then pushed
                    ' right with a growing step over about 400 frames, while every non-player slot
                    ' is shifted left by the same amount. HP refills by 1 per frame up to 255, and
                    ' the next map and its music are then loaded.
                    If FPS.LoadX > Mx Then
                        For itt As Double = 0 To 1 Step 0.05
                            ClearDrawScreen()
                            DrawDrawing()
                            EndApp()
                            AddPx(-itt / 2)
                            FPS.Num += 1
                            If FPS.Num > 5 Then
                                FPS.Num = 0
                                WaitTimer(FPS.WaitNum)
                            End If
                        Next
                        For iii As Double = 0 To 20 Step 0.05
                            ClearDrawScreen()
                            DrawDrawing()
                            EndApp()
                            AddPx(iii / 2)
                            FPS.Num += 1
                            If FPS.Num > 5 Then
                                FPS.Num = 0
                                WaitTimer(FPS.WaitNum)
                            End If
                            ' The loop variable is the module field x, so its value changes during
                            ' this loop. A ConfigNumber of -1 marks the player's row, which is
                            ' excluded from the shift.
                            For x = 0 To DrawingNum
                                If Config(ConfigNumber, DrawingConfig(x)) <> -1 Then
                                    DrawingX(x) -= iii / 2
                                End If

                            Next
                            If Php < 255 Then
                                Php += 1
                            End If


                        Next
                        FPS.LoadX = 0


                        ' Maps 1 to 7 are stages with music stageN. Map 8 is the ending, with
                        ' black text and an ending8 track, and reaching 9 restarts the game.
                        MapNumber += 1
                        If MapNumber = 9 Then
                            GoTo Restart
                        End If
                        If MapNumber > 7 Then
                            FontColor = GetColor(0, 0, 0)
                            AddDrawing(0)
                            GoalEvent = True
                            LoadMusic("ending" & CStr(MapNumber))
                        End If
                        If MapNumber <= 7 Then
                            LoadMusic("stage" & CStr(MapNumber))
                        End If
                        LoadMap("Map" & MapNumber & ".dat")
                        ' The player re-enters from x = -100 and walks right 1 px per frame for
                        ' 201 frames, finishing at x = 101, y = 230.
                        SetPX(-100)
                        SetPY(230)
                        For i2 As Integer = 0 To 200
                            EndApp()
                            ClearDrawScreen()
                            DrawDrawing()
                            AddPx(1)
                            FPS.Num += 1
                            If FPS.Num > 5 Then
                                FPS.Num = 0
                                WaitTimer(FPS.WaitNum)
                            End If
                        Next

                    End If
                    ' Every nonzero cell in the current column spawns that config row with y set
                    ' to the map row. Start type 0 turns row 1 into y = 0 and row 5 into y = 80.
                    ' After a stage change LoadX is 0 and column 0 holds only zeros, so nothing
                    ' spawns on that step.
                    For i As Integer = 1 To UBound(Map, 1)
                        If Map(i, FPS.LoadX) <> 0 Then AddDrawing(Map(i, FPS.LoadX), 0, i)
                    Next
                End If
            End If
            If GoalEvent Then
                If Not GoalEvent_Append Then
                    ' Adds row 98 at (640, 176) with a Movex of -1, passed in the seventh argument
                    ' position. Its motion is cleared when its x is exactly 462, after 178 steps
                    ' of 1 px.
                    GoalEvent_ID = AddDrawing(98, 640, 176, , , , -1)
                    GoalEvent_Append = True
                End If
                If DrawingX(GoalEvent_ID) = 462 Then
                    DrawingFine(GoalEvent_ID).Movex = 0
                End If
            End If
            ' Holding Z halves the step from 2 px to 1 px. Each direction is blocked once the
            ' player's box touches the 640×480 screen edge, using the width and height from row 0.
            If CheckHitKey(KEY_INPUT_Z) Then
                Pmove = 1
            Else
                Pmove = 2
            End If
            If VelvetyScreen Then Pmove /= Vsc
            If CheckHitKey(KEY_INPUT_UP) And (Py > 0) Then AddPy(-Pmove)
            If CheckHitKey(KEY_INPUT_DOWN) And (Py + Pheight < 480) Then AddPy(Pmove)
            If CheckHitKey(KEY_INPUT_RIGHT) And (Px + Pwidth < 640) Then AddPx(Pmove)
            If CheckHitKey(KEY_INPUT_LEFT) And (Px > 0) Then AddPx(-Pmove)
            If CheckHitKey(KEY_INPUT_F4) Then
                DeveloperStage()
            End If


            ' Holding F with energy left drains 1 per frame and adds 10 to Pinterval, so shots
            ' come faster. Running dry starts a 1000-frame lockout during which neither shooting
            ' nor regeneration happens. Otherwise energy regenerates by 1 whenever FPS.FrameCount
            ' is a multiple of 10.
            If Pnotfight <= 0 Then

                If (CheckHitKey(KEY_INPUT_F) And (Pfight > 0)) Then

                    Pfight -= 1
                    Pinterval += 10

                    If Pfight <= 0 Then
                        Pnotfight = 1000
                    End If
                Else
                    Select Case FPS.FrameCount Mod 10
                        Case 0
                            If Pfight < 255 Then
                                Pfight += 1
                            End If
                    End Select
                End If
                Pinterval += 1
                ' A shot needs Pinterval above 30, or above 22 with OrangeGauge. Normal play
                ' therefore fires every 31 frames, while holding F adds 11 per frame and fires
                ' after 3. Which row is fired depends on FPS.FacingRight, which boss movement type
                ' 4 sets.
                If CheckHitKey(KEY_INPUT_SPACE) And Pinterval > IIf(OrangeGauge, 22, 30) Then
                    ShotBoolean = True
                    If Not FPS.FacingRight Then
                        AddDrawing(7)
                    Else
                        AddDrawing(19)
                    End If
                    Pinterval = 0
                End If
            Else
                Pnotfight -= 1
            End If
            FPS.Num += 1
            If FPS.Num > 5 Then
                FPS.Num = 0
                WaitTimer(FPS.WaitNum)
            End If
            ' Each frame the replay object receives the rounded player position, whether a shot
            ' was fired this frame, and the fight energy. ShotBoolean is cleared afterwards so
            ' each shot is reported on one frame only.
            replay.NextFrame(CInt(Px), CInt(Py), ShotBoolean, Pfight)
            ShotBoolean = False
        Loop Until replay.ReadFinish
        ClearDrawScreen()
        ' Shown after the main loop ends because replay.ReadFinish became True, followed by a wait
        ' for Space and a return to Restart.
        DrawString(0, 0, "リプレイ再生が終わりました。" & vbCrLf & "タイトルにSpaceキーを押してください。" & vbCrLf & "書き込み時刻:" & replay.Time, FontColor)
        Do
            EndApp()
            Select Case CheckHitKey(KEY_INPUT_SPACE)
                Case 1
                    Exit Do
            End Select
            WaitTimer(10)
        Loop
        WaitScreen()
        GoTo Restart
    End Sub
    ''' <summary>
    ''' Every track passes through the one file Data\Sound\buf.mp3. It is written, loaded into a
    ''' sound handle and deleted again, so LoadSoundMem has to run between decode and delete.
    ''' soundmem keeps only the newest handle, so the playing track is stopped and deleted before
    ''' the handle is replaced.
    ''' </summary>
    Private Sub LoadMusic(loadst As String)
        StopSoundMem(soundmem)
        DeleteSoundMem(soundmem)
        DatToMusic(AppPath() + "\Data\Sound\" + loadst + ".dat")
        soundmem = LoadSoundMem(AppPath() + "\Data\Sound\buf.mp3")
        PlaySoundMem(soundmem, DX_PLAYTYPE_LOOP)
        File.Delete(AppPath() + "\Data\Sound\buf.mp3")
        Debug.Print(CStr(soundmem))
    End Sub
    ''' <summary>
    ''' Reads the whole file and writes buf.mp3 with every byte replaced by 255 minus that byte.
    ''' Applying the same step twice gives the original bytes back. An empty input produces an empty
    ''' buf.mp3, and an existing buf.mp3 is overwritten.
    ''' </summary>
    Private Sub DatToMusic(filename As String)
        Dim fstr1 As New System.IO.FileStream(filename, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        ' Upper bounds of Length - 1 give arrays exactly as long as the file.
        Dim data1(fstr1.Length - 1) As Byte
        Dim data2(fstr1.Length - 1) As Byte
        fstr1.Read(data1, 0, data1.Length)
        fstr1.Close()
        For i As Integer = 0 To UBound(data1, 1)
            data2(i) = 255 - data1(i)
        Next
        Using fstr As New System.IO.FileStream( _
            AppPath() + "\Data\Sound\buf.mp3", System.IO.FileMode.Create, _
            System.IO.FileAccess.Write)
            ' 書き込む
            fstr.Write(data2, 0, data1.Length)
        End Using
    End Sub

    ''' <summary>
    ''' Every data path is built from the folder that holds the running assembly, so the working
    ''' directory has no effect on where files are found.
    ''' </summary>
    Public Function AppPath() As String
        Return Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function
    ''' <summary>
    ''' Called in every loop that draws, so closing the window ends the process from any screen. A
    ''' replay is finished here only when one is being recorded, that is when replayBoolean is
    ''' False.
    ''' </summary>
    Private Sub EndApp()
        If ProcessMessage = -1 Then
            DxLib_End()
            If replayBoolean = False AndAlso replay IsNot Nothing Then
                replay.Finish()
            End If
            End
        End If

    End Sub
    ''' <summary>
    ''' Clears the whole scene by resizing the slot arrays without preserving them, then adds the
    ''' player before reading the file. Without Randoming the player therefore lands in slot 1,
    ''' which movement type 4 relies on when it swaps DrawingConfig(1). The file gives Mx, then My,
    ''' then My lines of Mx backslash-separated cells.
    ''' </summary>
    Private Sub LoadMap(name As String)
        SetDrawingNum()
        AddDrawing(0)
        Using sr As New StreamReader(AppPath() + "\Data\" + name, Encoding.GetEncoding("shift_jis"))
            Mx = CInt(sr.ReadLine())
            My = CInt(sr.ReadLine())
            ReDim Map(My, Mx)
            For i As Integer = 1 To My
                Dim textmap() As String = sr.ReadLine().Split("\")
                For i2 As Integer = 1 To Mx
                    Map(i, i2) = IIf(textmap(i2 - 1) <> "", textmap(i2 - 1), 0)
                Next
            Next
        End Using
    End Sub
    ''' <summary>
    ''' Returns the claimed slot index, or -1 with an error queued when no free slot is found. With
    ''' Randoming, DrawingNum random picks are tried and may repeat, so it can fail while free slots
    ''' remain. A claimed slot gets a fresh Fine, its row number and the row's HP, and is then
    ''' placed according to the row's ConfigStart column. Some start types spawn other objects, free
    ''' their own slot and still return its index.
    ''' </summary>
    Public Function AddDrawing(configNum As Integer, Optional x As Integer = 0, Optional y As Integer = 0, Optional TypeX As Single = 0, Optional TypeY As Single = 0, Optional DieEve As Integer = 0, Optional Movex As Double = 0, Optional MoveY As Double = 0, Optional Waiting As Integer = 0) As Integer
        ' The caller's speeds are divided just as VelvetyScreen divides row speeds at load time,
        ' so both kinds of motion keep the same proportion.
        If VelvetyScreen Then
            TypeX /= Vsc
            TypeY /= Vsc
            Movex /= Vsc
            MoveY /= Vsc
        End If
        For i = 1 To DrawingNum
            Dim selected As Integer
            If Randoming Then
                selected = Int(Rnd() * DrawingNum) + 1
            Else
                selected = i
            End If

            If DrawingOn(selected) = False Then
                If MaxDrawing < selected Then
                    MaxDrawing = selected
                End If
                DrawingFine(selected) = New Fine
                DrawingOn(selected) = True
                DrawingConfig(selected) = configNum
                DrawingHP(selected) = CInt(Config(ConfigHP, configNum))
                ' Rows with Move 2 are aimed at the player's current position, covering the
                ' distance in 100 steps. Spawning at (670, 0) with the player at (100, 200) gives
                ' Movex = -5.7 and Movey = 2.
                If Config(ConfigMove, configNum) = 2 Then
                    DrawingFine(selected).Movex = (Px - x) / 100
                    DrawingFine(selected).Movey = (Py - y) / 100
                End If
                Select Case Config(ConfigStart, configNum)
                    ' Negative start types place the object relative to the player or at the given
                    ' point. -1 is on the player, -2 is at its right edge, and -3 to -5 use x and
                    ' y. -4 also takes the caller's speed, while -5 takes DieEve and the row's own
                    ' TypeX and TypeY speeds.
                    Case -1
                        DrawingX(selected) = Px
                        DrawingY(selected) = Py
                    Case -2
                        DrawingX(selected) = Px + Pwidth
                        DrawingY(selected) = Py
                    Case -3
                        DrawingX(selected) = x
                        DrawingY(selected) = y
                    Case -4
                        DrawingX(selected) = x
                        DrawingY(selected) = y
                        DrawingFine(selected).Movex = TypeX
                        DrawingFine(selected).Movey = TypeY
                    Case -5
                        DrawingX(selected) = x
                        DrawingY(selected) = y
                        DrawingFine(selected).DieEvents = DieEve
                        DrawingFine(selected).Movex = CSng(Config(ConfigTypeX, configNum))
                        DrawingFine(selected).Movey = CSng(Config(ConfigTypeY, configNum))
                    ' Appears 100 px to the right of the position held in PX2 and PY2.
                    Case -6
                        DrawingX(selected) = PX2 + 100
                        DrawingY(selected) = PY2
                    ' Map spawns appear just past the right edge at x = 670, with map row r giving
                    ' y = 20r - 20.
                    Case 0
                        DrawingX(selected) = 670
                        DrawingY(selected) = y * 20 - 20
                    ' A random x from 0 to 639, placed just above the top edge by its own height.
                    Case 1
                        DrawingX(selected) = Int(Rnd() * 640)
                        DrawingY(selected) = -CDbl(Config(ConfigHeight, configNum))
                    Case 2
                        DrawingX(selected) = x
                        DrawingY(selected) = y
                        ' Int(Rnd() * 19) gives 0 to 18, so each speed component is an integer
                        ' from -9 to 9.
                        DrawingFine(selected).Movex = Int(Rnd() * 19) - 9
                        DrawingFine(selected).Movey = Int(Rnd() * 19) - 9
                    ' Boss entrance from the left. The first x of -100 is overwritten, so it
                    ' starts at -200 and glides to (20, 240 - h/2) in 50 steps, with FrameX = (20
                    ' + 200) / 50 = 4.4. It also shows an HP bar, takes death handling 1 and stops
                    ' map scrolling.
                    Case 3
                        DrawingX(selected) = -100
                        DrawingY(selected) = 240 - (CDbl(Config(ConfigHeight, configNum)) / 2)
                        DrawingFine(selected).MoveProperty = 5
                        DrawingFine(selected).MoveFinishX = 20
                        DrawingFine(selected).MoveFinishY = 240 - (Config(ConfigHeight, configNum) / 2)
                        DrawingX(selected) = -200
                        DrawingY(selected) = 240 - (Config(ConfigHeight, configNum) / 2)
                        DrawingFine(selected).FrameX = (DrawingFine(selected).MoveFinishX - DrawingX(selected)) / 50
                        DrawingFine(selected).FrameY = (DrawingFine(selected).MoveFinishY - DrawingY(selected)) / 50
                        DrawingFine(selected).ShowHP = True
                        DrawingFine(selected).ShowHPMAX = CInt(Config(ConfigHP, configNum))
                        DrawingFine(selected).DieEvents = 1
                        FPS.NoLoad = True
                    Case 4
                        ' The TypeX and TypeY columns hold "~"-separated lists. Element 1 of TypeY
                        ' is used both as the starting y and as Movey, and element 1 of TypeX as
                        ' Movex.
                        Dim xx() As String = Config(ConfigTypeX, configNum).Split("~")
                        Dim yy() As String = Config(ConfigTypeY, configNum).Split("~")

                        DrawingX(selected) = 680
                        DrawingY(selected) = yy(1)
                        DrawingFine(selected).Movex = xx(1)
                        DrawingFine(selected).Movey = yy(1)
                    ' Clears the field without placing anything. The new slot is freed again.
                    ' Every slot whose row's ConfigNumber is 26 or 22 gets its flag cleared and
                    ' Movex set to 1000. Every other non-player slot gets HP 0 and dies on the
                    ' next logic tick, running its death handling.
                    Case 5
                        DrawingOn(selected) = False
                        For i2 As Integer = 1 To DrawingNum
                            Select Case Config(ConfigNumber, DrawingConfig(i2))
                                Case -1

                                Case 26, 22
                                    DrawingFine(i2).Stage4BossFlag = False
                                    DrawingFine(i2).Movex = 1000
                                Case Else
                                    DrawingHP(i2) = 0
                            End Select

                        Next
                    ' The given point and speed, plus a Waiting delay that movement type 2 counts
                    ' down before the object starts moving.
                    Case 6
                        DrawingX(selected) = x
                        DrawingY(selected) = y
                        DrawingFine(selected).Movex = Movex
                        DrawingFine(selected).Movey = MoveY
                        DrawingFine(selected).Waiting = Waiting
                    ' Uses the map row for both the starting y and Movey, with Movex taken from
                    ' element 1 of the TypeX list.
                    Case 7
                        Dim xx() As String = Config(ConfigTypeX, configNum).Split("~")
                        Dim yy() As String = Config(ConfigTypeY, configNum).Split("~")

                        DrawingX(selected) = 680
                        DrawingY(selected) = y * 20 - 20
                        DrawingFine(selected).Movex = xx(1)
                        DrawingFine(selected).Movey = y * 20 - 20
                    ' Boss entrance from x = 700. MoveFinishX and MoveFinishY are not set here, so
                    ' the 50-step FrameX and FrameY use whatever the new Fine starts with. It has
                    ' death handling 4, switches to the boss2 track and stops map scrolling.
                    Case 8
                        DrawingFine(selected).MoveProperty = 1
                        DrawingX(selected) = 700
                        DrawingY(selected) = 240 - (CDbl(Config(ConfigHeight, configNum)) / 2)
                        DrawingFine(selected).FrameX = (DrawingFine(selected).MoveFinishX - DrawingX(selected)) / 50
                        DrawingFine(selected).FrameY = (DrawingFine(selected).MoveFinishY - DrawingY(selected)) / 50
                        DrawingFine(selected).ShowHP = True
                        DrawingFine(selected).ShowHPMAX = CInt(Config(ConfigHP, configNum))
                        DrawingFine(selected).DieEvents = 4
                        LoadMusic("boss2")
                        FPS.NoLoad = True
                    ' A random x, placed just below the bottom edge by its own height.
                    Case 9
                        DrawingX(selected) = Int(Rnd() * 640)
                        DrawingY(selected) = 480 + CDbl(Config(ConfigHeight, configNum))
                    ' Cycles x across six columns spaced 128 px apart. With the counter starting
                    ' at 0, the x values run 128, 256, 384, 512, 640, then 0 after the reset to
                    ' -1, and so on. Type 11 does the same from below the screen using its own
                    ' counter.
                    Case 10
                        FPS.Xtype2 += 1
                        DrawingX(selected) = FPS.Xtype2 * 128
                        DrawingY(selected) = -CDbl(Config(ConfigHeight, configNum))
                        If FPS.Xtype2 >= 5 Then
                            FPS.Xtype2 = -1
                        End If
                    Case 11
                        FPS.Xtype += 1
                        DrawingX(selected) = FPS.Xtype * 128
                        DrawingY(selected) = 480 + CDbl(Config(ConfigHeight, configNum))
                        If FPS.Xtype >= 5 Then
                            FPS.Xtype = -1
                        End If
                    ' Boss entrance from x = 700 to x = 620 - width, centred vertically, in 50
                    ' steps; a width of 200 gives a target of 420 and a FrameX of -5.6. The slot
                    ' is recorded in FPS.BossAddress so that movement types 9 and 10 can follow
                    ' it, and two escorts from rows 42 and 43 are added after it is placed.
                    Case 12
                        DrawingFine(selected).MoveProperty = 1
                        DrawingX(selected) = 700
                        DrawingY(selected) = 240 - (CDbl(Config(ConfigHeight, configNum)) / 2)
                        DrawingFine(selected).MoveFinishX = CInt(620 - CDbl(Config(ConfigWidth, configNum)))
                        DrawingFine(selected).MoveFinishY = CInt(240 - (CDbl(Config(ConfigHeight, configNum)) / 2))
                        DrawingFine(selected).FrameX = (DrawingFine(selected).MoveFinishX - DrawingX(selected)) / 50
                        DrawingFine(selected).FrameY = (DrawingFine(selected).MoveFinishY - DrawingY(selected)) / 50
                        DrawingFine(selected).ShowHP = True
                        DrawingFine(selected).ShowHPMAX = CInt(Config(ConfigHP, configNum))
                        DrawingFine(selected).DieEvents = 5
                        FPS.NoLoad = True
                        FPS.BossAddress = selected
                        LoadMusic("boss3")
                        AddDrawing(42)
                        AddDrawing(43)
                    ' Nothing is placed for these types, so the slot keeps whatever position it
                    ' last held.
                    Case 13, 14
                    Case 15
                        ' Travels from (x, y) towards (TypeX, TypeY) in steps sized so the trip
                        ' takes 150 movement ticks.
                        DrawingX(selected) = x
                        DrawingY(selected) = y
                        DrawingFine(selected).MoveFinishX = TypeX
                        DrawingFine(selected).MoveFinishY = TypeY
                        DrawingFine(selected).FrameX = (DrawingFine(selected).MoveFinishX - DrawingX(selected)) / 150
                        DrawingFine(selected).FrameY = (DrawingFine(selected).MoveFinishY - DrawingY(selected)) / 150
                    Case 16
                        DrawingX(selected) = 0
                        DrawingY(selected) = y * 20 - 20
                        DrawingFine(selected).Movex = 1
                    Case 18
                        ' Without TypeY, five row-48 objects are spawned from a random x at the
                        ' top, with speeds (-k/2, k) for k = 1 to 5; for example k = 3 gives
                        ' (-1.5, 3). This slot is then released.
                        If TypeY <> 0 Then
                            DrawingX(selected) = x
                            DrawingY(selected) = y
                            DrawingFine(selected).Movex = TypeX
                            DrawingFine(selected).Movey = TypeY
                        Else
                            Dim bufy As Integer = Int(Rnd() * 640)
                            For i2 As Integer = 1 To 5
                                AddDrawing(48, bufy, 0, -i2 / 2, i2)
                            Next
                            DrawingOn(selected) = False
                        End If
                    ' Placed entirely off the left edge by its width plus 20 px, at the map row's
                    ' height.
                    Case 19
                        DrawingX(selected) = -CDbl(Config(ConfigWidth, configNum)) - 20
                        DrawingY(selected) = y * 20 - 20
                    ' Same entrance as type 12 without escorts, with death handling 5 and the
                    ' boss4 track. Type 24 below repeats it with death handling 6 and the boss5
                    ' track.
                    Case 20
                        DrawingFine(selected).MoveProperty = 1
                        DrawingX(selected) = 700
                        DrawingY(selected) = 240 - (CDbl(Config(ConfigHeight, configNum)) / 2)
                        DrawingFine(selected).MoveFinishX = CInt(620 - CDbl(Config(ConfigWidth, configNum)))
                        DrawingFine(selected).MoveFinishY = CInt(240 - (CDbl(Config(ConfigHeight, configNum)) / 2))
                        DrawingFine(selected).FrameX = (DrawingFine(selected).MoveFinishX - DrawingX(selected)) / 50
                        DrawingFine(selected).FrameY = (DrawingFine(selected).MoveFinishY - DrawingY(selected)) / 50
                        DrawingFine(selected).ShowHP = True
                        DrawingFine(selected).ShowHPMAX = CInt(Config(ConfigHP, configNum))
                        DrawingFine(selected).DieEvents = 5
                        FPS.BossAddress = selected
                        FPS.NoLoad = True
                        LoadMusic("boss4")
                    Case 21
                        DrawingX(selected) = 640
                        DrawingY(selected) = y * 20 - 20
                        DrawingFine(selected).Movex = -1
                    ' Fans nine row-48-style shots, using row 47, from (0, y1). Each is given a
                    ' target point on the line from (0, y1) to (640, y2), with x taken every 50 px
                    ' from 200 to 600. For y = 5 this gives y1 = 80, y2 = 520 and slope 0.6875, so
                    ' the first target is (200, 217.5). This slot is then released.
                    Case 22
                        DrawingOn(selected) = False

                        Dim x1 As Integer = 0
                        Dim y1 As Integer = y * 20 - 20
                        Dim x2 As Integer = 640
                        Dim y2 As Integer = 640 - y * 20 - 20
                        Dim slope As Single = (y2 - y1) / (x2 - x1)
                        Dim intercept As Single = y1 - (x1 * slope)

                        For i2 As Integer = 200 To 640 Step 50
                            AddDrawing(47, x1, y1, i2, (i2 * slope) + intercept)
                        Next
                    Case 23

                    Case 24
                        DrawingFine(selected).MoveProperty = 1
                        DrawingX(selected) = 700
                        DrawingY(selected) = 240 - (CDbl(Config(ConfigHeight, configNum)) / 2)
                        DrawingFine(selected).MoveFinishX = CInt(620 - CDbl(Config(ConfigWidth, configNum)))
                        DrawingFine(selected).MoveFinishY = CInt(240 - (CDbl(Config(ConfigHeight, configNum)) / 2))
                        DrawingFine(selected).FrameX = (DrawingFine(selected).MoveFinishX - DrawingX(selected)) / 50
                        DrawingFine(selected).FrameY = (DrawingFine(selected).MoveFinishY - DrawingY(selected)) / 50
                        DrawingFine(selected).ShowHP = True
                        DrawingFine(selected).ShowHPMAX = CInt(Config(ConfigHP, configNum))
                        DrawingFine(selected).DieEvents = 6
                        FPS.BossAddress = selected
                        FPS.NoLoad = True
                        LoadMusic("boss5")
                    ' Shows a randomly chosen 3-character piece of a fixed text instead of the
                    ' row's text. The start index runs from 1 to Len - 3, so the piece always lies
                    ' inside the string. It moves with the given speed.
                    Case 25
                        Dim bufTX As String
                        bufTX = "YOUR COMPUTER HAS BEEN FUCKED BY THE MEMZ TROJAN." + vbCrLf + vbCrLf + ""
                        bufTX += "Your computer won't boot up again,so use it as long as you can!" + vbCrLf + vbCrLf + ""
                        bufTX += ":D" + vbCrLf + vbCrLf
                        bufTX += "Trying to kill MEMZ will cause your system to be destroyed instantly, so don't try it :D"

                        DrawingFine(selected).UseDrawText = True
                        DrawingFine(selected).DrawText = Mid(bufTX, (Int(Rnd() * (Len(bufTX) - 3)) + 1), 3)
                        DrawingX(selected) = x
                        DrawingY(selected) = y
                        DrawingFine(selected).Movex = Movex
                        DrawingFine(selected).Movey = MoveY
                    ' Final boss entrance like type 12, with death handling 7. It adds a row-128
                    ' object at (670, 230) and switches to the boss7 track.
                    Case 26
                        DrawingFine(selected).MoveProperty = 1
                        DrawingX(selected) = 700
                        DrawingY(selected) = 240 - (CDbl(Config(ConfigHeight, configNum)) / 2)
                        DrawingFine(selected).MoveFinishX = CInt(620 - CDbl(Config(ConfigWidth, configNum)))
                        DrawingFine(selected).MoveFinishY = CInt(240 - (CDbl(Config(ConfigHeight, configNum)) / 2))
                        DrawingFine(selected).FrameX = (DrawingFine(selected).MoveFinishX - DrawingX(selected)) / 50
                        DrawingFine(selected).FrameY = (DrawingFine(selected).MoveFinishY - DrawingY(selected)) / 50
                        DrawingFine(selected).ShowHP = True
                        DrawingFine(selected).ShowHPMAX = CInt(Config(ConfigHP, configNum))
                        DrawingFine(selected).DieEvents = 7
                        FPS.BossAddress = selected
                        FPS.NoLoad = True
                        AddDrawing(128, 670, 230)


                        LoadMusic("boss7")
                    Case Else
                End Select
                Return selected


            End If
        Next
        ' Reached only after every candidate slot was found busy. Callers that store the result
        ' receive -1.
        ErrorList.Add("Error1:CAN NOT ADD DRAWING!!")
        Return -1

    End Function
    ''' <summary>
    ''' One frame's pass over the whole scene. It regenerates orange HP, flushes queued messages,
    ''' adjusts the frame wait and draws the HUD and debug overlay. It then visits every live slot:
    ''' each is drawn when visible, and on logic calls it also fires, animates, moves, collides and
    ''' is removed when dead or off screen. Slots added during the pass can be visited later in the
    ''' same pass.
    ''' </summary>
    Private Sub DrawDrawing()
        ' FPS.Angle is set to 1020 by the orange pickup and counts down one per call, raising Php
        ' by 1 each time until it reaches 1020.
        If FPS.Angle > 0 Then
            FPS.Angle -= 1
            If Php < 1020 Then
                Php += 1
            End If
        End If

        bufTime = Timer
        FPS.DrawNum += 1

        ' Each queued message is drawn in green for this one frame, appended with a timestamp to
        ' ErrorReport.log, echoed to the console, and then removed.
        If ErrorList.Count <> 0 Then
            Dim c As String = ""
            For i As Integer = 0 To ErrorList.Count - 1
                c += ErrorList(i) + vbCrLf
            Next
            DrawString(100, 0, c, GetColor(0, 255, 0))
            Using sw As New StreamWriter(AppPath() + "\ErrorReport.log", True)
                For i As Integer = 0 To ErrorList.Count - 1
                    sw.WriteLine("Time:" + Now() + "Message:" + ErrorList(i))
                    Console.WriteLine("Time:" + Now() + "Message:" + ErrorList(i))
                Next
            End Using
            ErrorList.Clear()
        End If


        ' Whenever FPS.NowFPS supplies a reading other than -1, the frame count and start time are
        ' reset. A reading within ±10 of MaxFPS turns MiniDraw off. Otherwise the wait rises or
        ' falls by 2, and MiniDraw is turned on when the wait is already 0. With MaxFPS 320, a
        ' reading of 335 adds 2; a reading of 425 adds 2 and then resets the wait to
        ' DefaultWaitNum.
        FPS.FrameCount += 1
        If FPS.NowFPS <> -1 Then
            FPS.FPSnum = FPS.NowFPS
            FPS.FrameCount = 0
            FPS.FrameStart = Timer
            If FPS.FPSnum <= MaxFPS + 10 And FPS.FPSnum >= MaxFPS - 10 Then
                MiniDraw = False
            Else
                If FPS.FPSnum > MaxFPS Then
                    FPS.WaitNum += 2
                Else
                    If FPS.WaitNum > 0 Then
                        FPS.WaitNum -= 2
                    Else
                        ErrorList.Add("Warning1:FPS IS LOW |FPS=" + CStr(FPS.FPSnum) + "|Waitnum=" + CStr(FPS.WaitNum))
                        ErrorList.Add("Fix2:SET MINIDRAW TO TRUE | THE FPS WILL BE UP")
                        MiniDraw = True
                    End If
                End If
                If FPS.FPSnum > (MaxFPS + 100) Then
                    ErrorList.Add("Warning4:FPS IS VERY HIGH |FPS=" + CStr(FPS.FPSnum) + "|Waitnum=" + CStr(FPS.WaitNum))
                    ErrorList.Add("Fix1:SET WAITNUM TO DEFAULTWAITNUM |DefaultWaitNum=" + CStr(DefaultWaitNum))
                    FPS.WaitNum = DefaultWaitNum
                End If
            End If


        End If
        ' The HP bar fills Php pixels, or Php / 4 under OrangeGauge, so a full bar is 255 px wide
        ' in both cases. During invincibility its colour cycles with LibertyNum3. While fight
        ' energy is locked out, the fight bar becomes a grey box whose brightness follows
        ' Pnotfight Mod 255.
        If NoDrawHP = False Then

            If OrangeGauge Then
                If FPS.LibertyNum3 > 0 Then
                    DrawBox(60, 0, CInt((Php / 4) + 60), 15, GetColor(CInt(FPS.LibertyNum3 Mod 255), CInt(FPS.LibertyNum3 Mod 128), CInt(FPS.LibertyNum3 Mod 64)), 1)
                Else
                    DrawBox(60, 0, CInt((Php / 4) + 60), 15, GetColor(255, 128, 64), 1)
                End If

            Else
                If FPS.LibertyNum3 > 0 Then
                    DrawBox(60, 0, Php + 60, 15, GetColor(CInt(FPS.LibertyNum3 Mod 255), 0, 0), 1)
                Else
                    DrawBox(60, 0, Php + 60, 15, GetColor(255, 0, 0), 1)
                End If

            End If
            DrawBox(60, 0, 315, 15, FontColor, 0)
            If Pfight > 0 Then DrawBox(60, 25, Pfight + 60, 40, GetColor(255, 255, 255), 1) Else DrawBox(60, 25, 315, 40, GetColor(Pnotfight Mod 255, Pnotfight Mod 255, Pnotfight Mod 255), 1)
            DrawBox(60, 25, 315, 40, FontColor, 0)
            DrawString(0, 0, "  HP  ", FontColor)
            DrawString(0, 25, "FIGHT", FontColor)
            DrawString(0, 50, "RETRY", FontColor)
            DrawString(60, 50, CStr(RetryNum) + "/5", FontColor)
        End If
        ' The debug overlay reads the boss slot's Fine fields only when FPS.BossAddress names a
        ' live slot other than 0. After that, p is reused to hold the shot counter.
        If ThisIsDeveloper Then

            Dim p As Integer = FPS.BossAddress
            Dim shotTurnMax As Integer = -1
            Dim libertyNum5 As Integer = -1
            Dim moveProperty As Integer = -1
            Dim sosu As Integer = -1
            If p <> -1 And p <> 0 Then
                If DrawingOn(p) Then
                    libertyNum5 = DrawingFine(p).LibertyNum5
                    shotTurnMax = DrawingFine(p).ShotTurnMaxNum
                    moveProperty = DrawingFine(p).MoveProperty
                    sosu = DrawingFine(p).sosu2
                    p = DrawingFine(p).ShotTrunNum
                End If

            End If

            DrawString(0, 75, "FPS:" + CStr(FPS.FPSnum) + "/" + CStr(MaxFPS) + "   Wait:" + CStr(FPS.WaitNum) + vbCrLf +
                              "MaxDrawing:" + CStr(MaxDrawing) + "    DrawingTime:" + CStr(DrawingTime) + vbCrLf +
                              "PHP:" + CStr(Php) + "    Pfight:" + CStr(Pfight) + vbCrLf +
                              "STN:" + CStr(p) + "  STMN:" + CStr(shotTurnMax) + "  LN5:" + CStr(libertyNum5) + "   MP:" + CStr(moveProperty) + vbCrLf +
                              "LoadX:" + CStr(FPS.LoadX) + "  ScrollNum:" + CStr(FPS.ScrollNum) + "  SOSU2:" + CStr(sosu) + vbCrLf +
                              "PX:" + CStr(Px) + "  PY:" + CStr(Py) + vbCrLf +
                              "PX2:" + CStr(PX2) + "  PY2:" + CStr(PY2), FontColor)

        End If
        ' Slot 0 is never visited. x and y are rounded from the position before this frame's
        ' movement, and they are used for drawing, spawn offsets and the off-screen test.
        For i As Integer = 1 To UBound(DrawingOn)
            If DrawingOn(i) Then
                x = CInt(DrawingX(i))
                y = CInt(DrawingY(i))
                drawConfig = DrawingConfig(i)
                num = CInt(Config(ConfigNumber, drawConfig))
                st = Config(ConfigText, drawConfig)
                height = CInt(Config(ConfigHeight, drawConfig))
                width = CInt(Config(ConfigWidth, drawConfig))
                move = CInt(Config(ConfigMove, drawConfig))
                moveTypeX = Config(ConfigTypeX, drawConfig)
                moveTypeY = Config(ConfigTypeY, drawConfig)
                damege = CInt(Config(ConfigDamege, drawConfig))
                shell = CInt(Config(ConfigShell, drawConfig))
                hp = CInt(Config(ConfigHP, drawConfig))
                start = CInt(Config(ConfigStart, drawConfig))
                hit = CInt(Config(ConfigHit, drawConfig))
                drawFine = DrawingFine(i)
                ' Boss HP bar, 255 px wide, filled in proportion to DrawingHP / ShowHPMAX; 300 of
                ' 600 HP fills about 128 px. Row number 91 also shows MoveProperty + HP / 100
                ' written in binary, read as a decimal number and printed in hex. MoveProperty 2
                ' with HP 350 gives 2 + 4 = 6, then "110", then 110, then "6e".
                If drawFine.ShowHP Then

                    DrawBox(320, 0, 320 + 255, 15, FontColor, 0)
                    DrawBox(320, 0, CInt(320 + (DrawingHP(i) * (255.0 / drawFine.ShowHPMAX))), 15, GetColor(255, 255, 255), 1)
                    DrawString(320, 20, CStr(DrawingHP(i)), FontColor)
                    If num = 91 Then
                        DrawString(0, 460, "MOVE:" + Convert.ToString(CInt(Convert.ToString(DrawingFine(i).MoveProperty + CInt(DrawingHP(i) / 100), 2)), 16), FontColor)
                    End If
                End If
                ' Drawing is skipped on non-logic calls under MiniDraw and on the hidden half of a
                ' hit flash. The logic block at 1093 still runs on its own test.
                If (MiniDraw = False Or ((MiniDraw = True) And (FPS.DrawNum >= FPS.DrawDraw))) And (drawFine.AnimeNoDraw = False) Then


                    ' The player's and second player's objects are snapped to their owners'
                    ' positions every frame before being drawn, so their stored positions never
                    ' drift.
                    If num = -1 Then
                        DrawingX(i) = Px
                        DrawingY(i) = Py
                        x = CInt(Px)
                        y = CInt(Py)
                        If OrangeGauge Then
                            DrawString(x, y, st, GetColor(255, 128, 64))
                        Else
                            DrawString(x, y, st, GetColor(255, 0, 0))
                        End If
                    End If
                    If num = -2 Then
                        DrawingX(i) = PX2
                        DrawingY(i) = PY2
                        x = CInt(PX2)
                        y = CInt(PY2)
                        DrawString(x, y, st, GetColor(0, 0, 255))
                    End If
                    ' Only objects whose box overlaps the 640×480 screen are drawn.
                    If ((x + width > 0) And (x < 640) And (y + height > 0) And (y < 480)) Then


                        If (num <> -1) And (num <> -2) Then

                            ' Text beginning with IMAGE is drawn as a bitmap through DrawPicture.
                            ' Otherwise rows 7, 19 and 116 use the player's colour, -3 is blue,
                            ' and everything else uses FontColor or the slot's own DrawText.
                            If Left(st, 5) = "IMAGE" Then
                                DrawPicture(Config(ConfigText, drawConfig), drawFine, x, y)
                            Else
                                Select Case num
                                    Case 7, 19, 116
                                        If OrangeGauge Then
                                            DrawString(x, y, st, GetColor(255, 128, 64))
                                        Else
                                            DrawString(x, y, st, GetColor(255, 0, 0))
                                        End If
                                    Case -3
                                        DrawString(x, y, st, GetColor(0, 0, 255))
                                    Case Else
                                        If drawFine.UseDrawText = False Then
                                            DrawString(x, y, st, FontColor)
                                        Else
                                            DrawString(x, y, drawFine.DrawText, FontColor)
                                        End If
                                End Select
                            End If


                        End If


                    End If
                End If
                ' Firing, animation, movement, collision and removal all happen only on logic
                ' calls, as set by FPS.DrawDraw.
                If (FPS.DrawNum >= FPS.DrawDraw) Then

                    ' The Shell column selects the firing pattern, and -1 means the object never
                    ' fires. Spawn points use the rounded x and y from before this frame's
                    ' movement.
                    If shell <> -1 Then
                        Select Case shell
                            ' Shell types 1 to 3 fire a fixed config row from the shooter's
                            ' position every 41, 31 or 201 logic ticks.
                            Case 1
                                DrawingFine(i).ShotWait += 1
                                If DrawingFine(i).ShotWait > 40 Then
                                    DrawingFine(i).ShotWait = 0
                                    AddDrawing(10, x, y)
                                End If
                            Case 2
                                DrawingFine(i).ShotWait += 1
                                If DrawingFine(i).ShotWait > 30 Then
                                    DrawingFine(i).ShotWait = 0
                                    AddDrawing(11, x, y)
                                End If
                            Case 3
                                DrawingFine(i).ShotWait += 1
                                If DrawingFine(i).ShotWait > 200 Then
                                    DrawingFine(i).ShotWait = 0
                                    AddDrawing(15, x, y)
                                End If
                            ' While alive, fires every 41 ticks according to MoveProperty. States
                            ' 0 to 2 fire a row-18 shot from offset (110, 70) aimed at the player
                            ' over 100 steps, state 3 fires two row-14 objects, and state 4 fires
                            ' one row-11 shot from the same offset.
                            Case 4
                                If DrawingHP(i) > 0 Then


                                    DrawingFine(i).ShotWait += 1
                                    If DrawingFine(i).ShotWait > 40 Then
                                        DrawingFine(i).ShotWait = 0
                                        Select Case DrawingFine(i).MoveProperty
                                            Case 0, 1

                                                AddDrawing(18, x + 110, y + 70, (Px - x) / 100, (Py - y) / 100)
                                            Case 2

                                                AddDrawing(18, x + 110, y + 70, (Px - x) / 100, (Py - y) / 100)
                                            Case 3
                                                AddDrawing(14)
                                                AddDrawing(14)
                                            Case 4
                                                AddDrawing(11, x + 110, y + 70)
                                            Case Else

                                        End Select
                                    End If
                                End If

                            ' While the flag is set, the aim turns 8 degrees per tick and wraps at
                            ' 360. Every 21 ticks a row-25 shot leaves a point 40 px out at that
                            ' angle with speed (x1/15, y1/15); at 90 degrees this is (0, 40) with
                            ' speed (0, about 2.67).
                            Case 5
                                If drawFine.Stage4BossFlag Then
                                    DrawingFine(i).Angle += 8
                                    If DrawingFine(i).Angle > 360 Then
                                        DrawingFine(i).Angle -= 360
                                    End If
                                    DrawingFine(i).ShotWait += 1
                                    If DrawingFine(i).ShotWait > 20 Then
                                        DrawingFine(i).ShotWait = 0
                                        Dim rad As Double = ToRadian(DrawingFine(i).Angle)
                                        Dim x1 As Integer = 40 * Cos(rad)
                                        Dim y1 As Integer = 40 * Sin(rad)
                                        AddDrawing(25, x + x1, y + y1, , , , x1 / 15, y1 / 15)

                                    End If
                                End If
                            Case 6
                                If drawFine.Stage4BossFlag Then
                                    DrawingFine(i).ShotWait += 1
                                    If DrawingFine(i).ShotWait > 40 Then
                                        DrawingFine(i).ShotWait = 0
                                        AddDrawing(27, x, y)
                                    End If
                                End If
                            ' Boss 2 fires only while alive and parked exactly at x = 640 - width,
                            ' the same spot where movement type 7 stops.
                            Case 7
                                If DrawingHP(i) > 0 And DrawingX(i) = (640 - width) Then
                                    BossMove.Boss2Shot(i, x, y)
                                End If

                            ' At exactly 1 HP, or once past the screen's middle, it bursts 18
                            ' row-31 shots at 20-degree steps, from 20 to 360 when starting at 0,
                            ' and removes itself.
                            Case 8
                                If DrawingHP(i) = 1 Or DrawingX(i) < 320 Then
                                    While DrawingFine(i).Angle < 360
                                        DrawingFine(i).Angle += 20
                                        Dim rad As Double = ToRadian(DrawingFine(i).Angle)
                                        Dim x1 As Integer = 40 * Cos(rad)
                                        Dim y1 As Integer = 40 * Sin(rad)
                                        AddDrawing(31, x + x1, y + y1, , , , x1 / 15, y1 / 15)
                                    End While
                                    DrawingOn(i) = False
                                End If
                            ' Every 21 ticks Num steps up from 0 to 6 and back down to 0,
                            ' reversing at each end. Each step fires row 38 with TypeX = Num - 3,
                            ' from -3 to 3, and TypeY = 3, sweeping a fan back and forth.
                            Case 9
                                DrawingFine(i).ShotWait += 1
                                If DrawingFine(i).ShotWait > 20 Then
                                    DrawingFine(i).ShotWait = 0
                                    If DrawingFine(i).Stage4BossFlag = False Then
                                        DrawingFine(i).Num += 1
                                    Else
                                        DrawingFine(i).Num -= 1
                                    End If

                                    AddDrawing(38, DrawingX(i), DrawingY(i), DrawingFine(i).Num - 3, 3)
                                    If DrawingFine(i).Num = 6 Then
                                        DrawingFine(i).Stage4BossFlag = True
                                    End If
                                    If DrawingFine(i).Num = 0 Then
                                        DrawingFine(i).Stage4BossFlag = False
                                    End If

                                End If
                            ' Same sweep from 0 to 4, firing row 38's neighbour, row 40,
                            ' horizontally at speed -3 from heights offset by (Num - 2) × 10, that
                            ' is -20 to +20 px.
                            Case 10
                                DrawingFine(i).ShotWait += 1
                                If DrawingFine(i).ShotWait > 20 Then
                                    DrawingFine(i).ShotWait = 0
                                    If DrawingFine(i).Stage4BossFlag = False Then
                                        DrawingFine(i).Num += 1
                                    Else
                                        DrawingFine(i).Num -= 1
                                    End If

                                    AddDrawing(40, DrawingX(i), CInt(DrawingY(i) + ((DrawingFine(i).Num - 2) * 10)), -3, 0)
                                    If DrawingFine(i).Num = 4 Then
                                        DrawingFine(i).Stage4BossFlag = True
                                    End If
                                    If DrawingFine(i).Num = 0 Then
                                        DrawingFine(i).Stage4BossFlag = False
                                    End If

                                End If
                            Case 11

                                BossAttack.Boss3Attack(i, drawFine, x, y, width, height, Px, Py)
                            ' Like type 8, but the burst uses row 45 and triggers only once past x
                            ' = 320.
                            Case 14
                                If DrawingX(i) < 320 Then
                                    While DrawingFine(i).Angle < 360
                                        DrawingFine(i).Angle += 20
                                        Dim rad As Double = ToRadian(DrawingFine(i).Angle)
                                        Dim x1 As Integer = 40 * Cos(rad)
                                        Dim y1 As Integer = 40 * Sin(rad)
                                        AddDrawing(45, x + x1, y + y1, , , , x1 / 15, y1 / 15)
                                    End While
                                    DrawingOn(i) = False
                                End If
                            Case 15
                                BossAttack.Boss4Attack(i, drawFine, x, y, width, height, Px, Py)
                            ' Every tick spawns row 58 on a looping curve scaled by 60 around
                            ' (500, 240), with the curve vector itself as velocity and a 50-tick
                            ' hold before moving. At angle 0 the vector is (3, 0), so the shot
                            ' appears at (680, 240) and later moves right 3 px per tick.
                            Case 16
                                Dim rad As Double = ToRadian(DrawingFine(i).Angle)
                                Dim x1 As Single = (1 * Cos(rad)) + (2 * Cos(1.6666666F * rad))
                                Dim y1 As Single = (1 * Sin(rad)) + (2 * Sin(1.6666666F * rad))
                                AddDrawing(58, 500 + (x1 * 60), 240 + (y1 * 60), , , , x1, y1, 50)
                                DrawingFine(i).Angle += 10
                            ' Every 5 ticks a row-60 shot leaves the ring point 40 px out, and the
                            ' angle advances 10 degrees, wrapping past 360.
                            Case 17
                                DrawingFine(i).WaitNum += 1
                                If DrawingFine(i).WaitNum > 4 Then
                                    DrawingFine(i).WaitNum = 0
                                    Dim rad As Double = ToRadian(DrawingFine(i).Angle)
                                    Dim x1 As Integer = 40 * Cos(rad)
                                    Dim y1 As Integer = 40 * Sin(rad)
                                    DrawingFine(i).Angle += 10
                                    If DrawingFine(i).Angle > 360 Then
                                        DrawingFine(i).Angle -= 360
                                    End If
                                    AddDrawing(60, x + x1, y + y1, , , , x1 / 15, y1 / 15)
                                End If
                            ' Every 9 ticks a row-64 shot is fired while the aim swings by 18
                            ' degrees. Each limit is tested before the step, so the aim reaches 72
                            ' before turning upward and 288 before turning back. Unlike most
                            ' types, the shot starts from the unrounded position.
                            Case 18
                                DrawingFine(i).WaitNum += 1
                                If DrawingFine(i).WaitNum > 8 Then
                                    DrawingFine(i).WaitNum = 0
                                    Dim rad As Double = ToRadian(DrawingFine(i).Angle)
                                    Dim x1 As Integer = 40 * Cos(rad)
                                    Dim y1 As Integer = 40 * Sin(rad)
                                    If DrawingFine(i).Stage4BossFlag = False Then
                                        If DrawingFine(i).Angle <= 90 Then
                                            DrawingFine(i).Stage4BossFlag = True
                                        End If
                                        DrawingFine(i).Angle -= 18
                                    Else
                                        If DrawingFine(i).Angle >= 270 Then
                                            DrawingFine(i).Stage4BossFlag = False
                                        End If
                                        DrawingFine(i).Angle += 18
                                    End If

                                    AddDrawing(64, DrawingX(i) + x1, DrawingY(i) + y1, , , , x1 / 15, y1 / 15)
                                End If
                            ' Same idea as type 16 with a different curve scaled by 40, firing row
                            ' 61 every tick.
                            Case 19
                                Dim rad As Double = ToRadian(DrawingFine(i).Angle)
                                Dim x1 As Single = (1.7F * Cos(rad)) + (1 * Cos(2.833333F * rad))
                                Dim y1 As Single = (1.7F * Sin(rad)) + (1 * Sin(2.833333F * rad))
                                AddDrawing(61, 500 + (x1 * 40), 240 + (y1 * 40), , , , x1, y1, 50)
                                DrawingFine(i).Angle += 10
                            Case 20
                                BossAttack.Boss5Attack(i, drawFine, x, y, width, height, Px, Py)
                            ' Every 5 ticks fires row 74 on the type 19 curve, using the slot's
                            ' own height for y. After 101 shots its HP is set to 0, so it dies on
                            ' the next tick.
                            Case 21
                                DrawingFine(i).WaitNum += 1
                                If DrawingFine(i).WaitNum > 4 Then
                                    DrawingFine(i).WaitNum = 0
                                    DrawingFine(i).Angle += 15
                                    Dim rad As Double = ToRadian(DrawingFine(i).Angle)
                                    Dim x1 As Single = (1.7F * Cos(rad)) + (1 * Cos(2.833333F * rad))
                                    Dim y1 As Single = (1.7F * Sin(rad)) + (1 * Sin(2.833333F * rad))
                                    AddDrawing(74, 500 + (x1 * 40), y + (y1 * 40), , , , x1, y1, 50)
                                    DrawingFine(i).ShotTrunNum += 1
                                    If DrawingFine(i).ShotTrunNum > 100 Then
                                        DrawingHP(i) = 0
                                    End If
                                End If
                            ' Every 5 ticks fires row 75 from an epicycle point, aimed at the
                            ' player over 300 steps. After 51 shots its HP is set to 0.
                            Case 22
                                DrawingFine(i).WaitNum += 1
                                If DrawingFine(i).WaitNum > 4 Then
                                    DrawingFine(i).WaitNum = 0
                                    DrawingFine(i).Angle += 20
                                    Dim rad As Double = ToRadian(DrawingFine(i).Angle)
                                    Dim x1 As Single = (22.25 * Cos(rad)) + (15.25 * Cos(1.4590164F * rad))
                                    Dim y1 As Single = (22.25 * Sin(rad)) + (15.25 * Sin(1.4590164F * rad))
                                    AddDrawing(75, 500 + x1, y + y1, , , , (Px - (x1 + x)) / 300, (Py - (y1 + y)) / 300, 50)
                                    DrawingFine(i).ShotTrunNum += 1
                                    If DrawingFine(i).ShotTrunNum > 50 Then
                                        DrawingHP(i) = 0
                                    End If
                                End If
                            ' Every 5 ticks the aim swings by 8 degrees between about -184 and
                            ' 184, firing row 76 from the 40 px ring. After 201 shots its HP is
                            ' set to 0.
                            Case 23
                                DrawingFine(i).WaitNum += 1
                                If DrawingFine(i).WaitNum > 4 Then
                                    DrawingFine(i).WaitNum = 0
                                    If DrawingFine(i).LibertyBoolean1 Then
                                        DrawingFine(i).Angle += 8
                                        If DrawingFine(i).Angle > 180 Then
                                            DrawingFine(i).LibertyBoolean1 = False
                                        End If
                                    Else
                                        DrawingFine(i).Angle -= 8
                                        If DrawingFine(i).Angle < -180 Then
                                            DrawingFine(i).LibertyBoolean1 = True
                                        End If
                                    End If
                                    Dim rad As Double = ToRadian(DrawingFine(i).Angle)
                                    Dim x1 As Integer = 40 * Cos(rad)
                                    Dim y1 As Integer = 40 * Sin(rad)
                                    AddDrawing(76, x + x1, y + y1, , , , x1 / 15, y1 / 15)
                                    DrawingFine(i).ShotTrunNum += 1
                                    If DrawingFine(i).ShotTrunNum > 200 Then
                                        DrawingHP(i) = 0
                                    End If
                                End If
                            Case 24
                                DrawingFine(i).WaitNum += 1
                                If DrawingFine(i).WaitNum > 4 Then
                                    DrawingFine(i).WaitNum = 0
                                    AddDrawing(70, x, y, , , , -5)
                                End If
                            Case 25
                                BossAttack.Boss7Attack(i, drawFine, x, y, width, height, Px, Py)
                            Case Else

                        End Select
                    End If
                    ' Runs the hit flash started by DrawingHit type 0; see the Anime constants for
                    ' the sequence.
                    If drawFine.AnimeNum > 0 Then
                        Select Case drawFine.AnimePattern
                            Case AnimeFlash
                                DrawingFine(i).AnimeNoDraw = drawFine.AnimeNum Mod 2 = 0
                                DrawingFine(i).AnimeNum -= 1
                        End Select
                    End If
                    ' The Move column selects how the object travels on each logic tick.
                    Select Case move
                        Case 1
                            DrawingX(i) += CDbl(moveTypeX)
                            DrawingY(i) += CDbl(moveTypeY)
                        Case 2
                            If DrawingFine(i).Waiting <= 0 Then
                                DrawingX(i) += drawFine.Movex
                                DrawingY(i) += drawFine.Movey
                            Else
                                DrawingFine(i).Waiting -= 1
                            End If

                        ' Homing. The row's base speed plus 1% of the offset to the player is
                        ' added each tick, so an offset of (200, -100) adds (2, -1). Within 50 px
                        ' on both axes the object vanishes and releases ten row-16 objects.
                        Case 3
                            DrawingX(i) += CDbl(moveTypeX) + ((Px - x) / 100)

                            DrawingY(i) += CDbl(moveTypeY) + ((Py - y) / 100)

                            If (Math.Abs(Px - x) < 50) And (Math.Abs(Py - y) < 50) Then
                                DrawingOn(i) = False
                                For ii As Integer = 1 To 10
                                    AddDrawing(16, x, y)
                                Next
                            End If
                        ' Boss 1. The player's facing flag and row, in slot 1, switch between 20
                        ' and 0 depending on whether the boss's centre is left of the player.
                        ' While alive it steps by FrameX and FrameY, and once within 5 px of
                        ' MoveFinish it hands over to BossMove.Boss1Moveing.
                        Case 4
                            If (x + (width / 2) < Px) Then
                                If FPS.FacingRight = False Then
                                    FPS.FacingRight = True
                                    DrawingConfig(1) = 20
                                End If
                            Else
                                If (FPS.FacingRight = True) Then
                                    FPS.FacingRight = False
                                    DrawingConfig(1) = 0
                                End If
                            End If

                            If DrawingHP(i) > 0 Then
                                DrawingX(i) += DrawingFine(i).FrameX
                                DrawingY(i) += DrawingFine(i).FrameY
                                If (Int(DrawingX(i)) <= drawFine.MoveFinishX + 5) And (Int(DrawingX(i)) >= drawFine.MoveFinishX - 5) _
                                   And (Int(DrawingY(i)) <= drawFine.MoveFinishY + 5) And (Int(DrawingY(i)) >= drawFine.MoveFinishY - 5) Then
                                    BossMove.Boss1Moveing(drawFine, i, height, width)
                                End If
                            End If

                        ' Falls by Movey until y is exactly 183, so a speed that steps past 183
                        ' never stops.
                        Case 5
                            If DrawingY(i) <> 183 Then
                                DrawingY(i) += drawFine.Movey
                            End If
                        ' Walks 1 px per tick towards x = Movex. On arrival, or once the flag is
                        ' set, it switches to moving by the first entries of the row's TypeX and
                        ' TypeY lists.
                        Case 6
                            If (x <> drawFine.Movex) And drawFine.Stage4BossFlag = False Then
                                If DrawingX(i) < drawFine.Movex Then
                                    DrawingX(i) += 1
                                Else
                                    DrawingX(i) -= 1
                                End If

                            Else
                                drawFine.Stage4BossFlag = True
                                DrawingX(i) += CDbl(moveTypeX.Split("~")(0))
                                DrawingY(i) += CDbl(moveTypeY.Split("~")(0))
                            End If
                        ' In MoveProperty 1 the boss slides left 1 px per tick until x is exactly
                        ' 640 - width, then hands over to BossMove.Boss2Move.
                        Case 7
                            If DrawingFine(i).MoveProperty = 1 Then
                                DrawingX(i) -= 1
                                If DrawingX(i) = (640 - width) Then
                                    BossMove.Boss2Move(DrawingFine(i), i)
                                End If

                            End If
                        ' Boss 3 either approaches MoveFinish, handing over to
                        ' BossMove.Boss3Moving within 5 px, or counts LibertyNum5 down and hands
                        ' over when it runs out.
                        Case 8
                            Select Case DrawingFine(i).MoveProperty
                                Case 1
                                    DrawingX(i) += DrawingFine(i).FrameX
                                    DrawingY(i) += DrawingFine(i).FrameY
                                    If (Int(DrawingX(i)) <= drawFine.MoveFinishX + 5) And (Int(DrawingX(i)) >= drawFine.MoveFinishX - 5) _
                                       And (Int(DrawingY(i)) <= drawFine.MoveFinishY + 5) And (Int(DrawingY(i)) >= drawFine.MoveFinishY - 5) Then
                                        BossMove.Boss3Moving(i)
                                    End If
                                Case 5
                                    DrawingFine(i).LibertyNum5 -= 1
                                    If DrawingFine(i).LibertyNum5 <= 0 Then
                                        BossMove.Boss3Moving(i)
                                    End If

                            End Select
                        ' Escorts that follow the boss at FPS.BossAddress, 220 px to its right for
                        ' type 9 or 110 px to its left for type 10. Their y is the boss's y plus
                        ' 75 plus LibertyNum1, which accelerates by 0.01 × the boss's LibertyNum3
                        ' each tick. Past ±100 it is clamped, the speed is reset and the direction
                        ' is reversed. The two types use opposite flag senses, so they swing in
                        ' opposite directions.
                        Case 9
                            If FPS.BossAddress <> 0 Then
                                If DrawingFine(i).Stage4BossFlag = False Then
                                    DrawingFine(i).LibertyNum1 += DrawingFine(i).LibertyNum2
                                Else
                                    DrawingFine(i).LibertyNum1 -= DrawingFine(i).LibertyNum2
                                End If
                                DrawingFine(i).LibertyNum2 += 0.005 * (DrawingFine(FPS.BossAddress).LibertyNum3 * 2)

                                DrawingX(i) = DrawingX(FPS.BossAddress) + 150 + 70
                                DrawingY(i) = DrawingY(FPS.BossAddress) + 75 + DrawingFine(i).LibertyNum1
                                If Math.Abs(DrawingFine(i).LibertyNum1) > 100 Then
                                    DrawingFine(i).LibertyNum1 = IIf(DrawingFine(i).LibertyNum1 > 0, 100, -100)
                                    DrawingFine(i).LibertyNum2 = 0
                                    DrawingFine(i).Stage4BossFlag = Not DrawingFine(i).Stage4BossFlag
                                End If
                            End If

                        Case 10
                            If FPS.BossAddress <> 0 Then
                                If DrawingFine(i).Stage4BossFlag = True Then
                                    DrawingFine(i).LibertyNum1 += DrawingFine(i).LibertyNum2
                                Else
                                    DrawingFine(i).LibertyNum1 -= DrawingFine(i).LibertyNum2
                                End If
                                DrawingFine(i).LibertyNum2 += 0.005 * (DrawingFine(FPS.BossAddress).LibertyNum3 * 2)

                                DrawingX(i) = DrawingX(FPS.BossAddress) - 180 + 70
                                DrawingY(i) = DrawingY(FPS.BossAddress) + 75 + DrawingFine(i).LibertyNum1
                                If Math.Abs(DrawingFine(i).LibertyNum1) > 100 Then
                                    DrawingFine(i).LibertyNum1 = IIf(DrawingFine(i).LibertyNum1 > 0, 100, -100)
                                    DrawingFine(i).LibertyNum2 = 0
                                    DrawingFine(i).Stage4BossFlag = Not DrawingFine(i).Stage4BossFlag
                                End If
                            End If
                        ' Uses the row's fixed speed unless NotTypeUseMove is set, in which case
                        ' the slot's own Movex and Movey are used.
                        Case 11
                            If Not DrawingFine(i).NotTypeUseMove Then
                                DrawingX(i) += CDbl(moveTypeX)
                                DrawingY(i) += CDbl(moveTypeY)

                            Else
                                DrawingX(i) += drawFine.Movex
                                DrawingY(i) += drawFine.Movey
                            End If
                        ' Travels by FrameX and FrameY until within 10 px of MoveFinish, then
                        ' bursts 9 row-45 shots at 40-degree steps and removes itself.
                        Case 12
                            DrawingX(i) += DrawingFine(i).FrameX
                            DrawingY(i) += DrawingFine(i).FrameY
                            If (Int(DrawingX(i)) <= drawFine.MoveFinishX + 10) And (Int(DrawingX(i)) >= drawFine.MoveFinishX - 10) _
                               And (Int(DrawingY(i)) <= drawFine.MoveFinishY + 10) And (Int(DrawingY(i)) >= drawFine.MoveFinishY - 10) Then
                                While DrawingFine(i).Angle < 360
                                    DrawingFine(i).Angle += 40
                                    Dim rad As Double = ToRadian(DrawingFine(i).Angle)
                                    Dim x1 As Integer = 40 * Cos(rad)
                                    Dim y1 As Integer = 40 * Sin(rad)
                                    AddDrawing(45, x + x1, y + y1, , , , x1 / 15, y1 / 15)
                                End While
                                DrawingOn(i) = False
                            End If
                        ' Moves by Movex until x is exactly 200 - 2 × Int(width / 2); a width of
                        ' 51 gives 150.
                        Case 13
                            If DrawingX(i) <> (200 - (Int(width / 2) * 2)) Then
                                DrawingX(i) += drawFine.Movex
                            End If

                        ' Boss 4 counterpart of movement type 8, handing over to
                        ' BossMove.Boss4Moving.
                        Case 15
                            Select Case DrawingFine(i).MoveProperty
                                Case 1
                                    DrawingX(i) += DrawingFine(i).FrameX
                                    DrawingY(i) += DrawingFine(i).FrameY
                                    If (Int(DrawingX(i)) <= drawFine.MoveFinishX + 5) And (Int(DrawingX(i)) >= drawFine.MoveFinishX - 5) _
                                   And (Int(DrawingY(i)) <= drawFine.MoveFinishY + 5) And (Int(DrawingY(i)) >= drawFine.MoveFinishY - 5) Then
                                        BossMove.Boss4Moving(i)
                                    End If
                                Case 2
                                    DrawingFine(i).LibertyNum5 -= 1
                                    If DrawingFine(i).LibertyNum5 <= 0 Then
                                        BossMove.Boss4Moving(i)
                                    End If
                            End Select

                        ' Moves by Movex until x is exactly 440.
                        Case 16
                            If DrawingX(i) <> 440 Then
                                DrawingX(i) += drawFine.Movex
                            End If
                        ' Steps by FrameX and FrameY every tick with no stopping point.
                        Case 17
                            DrawingX(i) += drawFine.FrameX
                            DrawingY(i) += drawFine.FrameY
                        Case 18
                            BossMove.Boss5Moving_move(i, drawFine, height, width)
                        ' Stays still until FPS.LibertyBoolean3 is set, either by the orange
                        ' pickup or by the death of an object whose Hit column is 128.
                        Case 19
                            If FPS.LibertyBoolean3 Then
                                BossMove.Boss7Moving_Move(i, drawFine, height, width)

                            End If

                        Case Else
                    End Select
                    ' The Hit column picks the collision effect. Hit 2 damages targets, hits 3 and
                    ' 5 hurt the player, hit 4 is removed on contact, hit 6 is the orange pickup,
                    ' hit 100 is a menu item and hit 80 is also passed to type 6. The player's own
                    ' slot always drains 1 HP on contact. Hit 1 makes no check of its own but is
                    ' what the hurting types look for.
                    If hit = 2 Then
                        DrawingHit(hit, i, 0)
                    End If
                    If hit = 3 Then
                        DrawingHit(hit, i, 1)
                    End If

                    If hit = 4 Then
                        DrawingHit(hit, i, 3)
                    End If

                    If num = -1 Then
                        DrawingHit(hit, i, 2)
                    End If

                    If hit = 5 Then
                        DrawingHit(hit, i, 1)
                    End If

                    If hit = 6 Then
                        DrawingHit(hit, i, 4)
                    End If
                    If hit = 100 Then
                        DrawingHit(hit, i, 5)
                    End If
                    If hit = 80 Then
                        DrawingHit(hit, i, 6)
                    End If
                    ' A dead non-player object is switched off before DieEvents runs. Some death
                    ' handlers switch it back on to animate an exit, and since its HP stays at or
                    ' below 0 they are called again on each later tick.
                    If (num <> -1) And (DrawingHP(i) <= 0) And (num <> -2) Then

                        DrawingOn(i) = False
                        DieEvents(i)
                    End If

                    ' Hit 7 objects are never removed for leaving the screen. Hits 3 and 5 are
                    ' removed as soon as their pre-move position leaves the screen, and everything
                    ' else gets a 400 px margin first.
                    If hit <> 7 Then


                        If hit = 3 Or hit = 5 Then
                            If (x < 0) Or (x > 640) Or (y < 0) Or (y > 480) Then
                                DrawingOn(i) = False

                            End If
                        Else
                            If (x < -400) Or (x > 640 + 400) Or (y < -400) Or (y > 480 + 400) Then
                                DrawingOn(i) = False

                            End If
                        End If
                    End If
                End If
            End If
        Next

        If FPS.DrawNum >= (FPS.DrawDraw * 2) Then
            FPS.DrawNum = 0
        End If

        DrawingTime = Timer - bufTime

    End Sub
    ''' <summary>
    ''' Tests slot num against each live slot whose Hit column matches one of four target values
    ''' chosen from num's own hit; a hit value not listed leaves all four at 0. Boxes overlap when
    ''' their ranges intersect on both axes, and touching edges count. The first overlap applies one
    ''' effect and returns True. For the player-hurting groups, only the first live hit-1 target is
    ''' examined before returning True.
    ''' </summary>
    Private Function DrawingHit(hit As Integer, num As Integer, type As Integer) As Boolean

        Dim damagetype1 As Integer
        Dim damagetype2 As Integer
        Dim damagetype3 As Integer
        Dim damagetype4 As Integer
        Dim bufx As Integer = DrawingX(num)
        Dim bufy As Integer = DrawingY(num)
        Dim bufh As Integer = Config(ConfigHeight, DrawingConfig(num))
        Dim bufw As Integer = Config(ConfigWidth, DrawingConfig(num))
        Select Case hit
            Case 1, 2
                damagetype1 = 0
                damagetype2 = 3
                damagetype3 = 6
                damagetype4 = 7
            Case 3, 4, 5, 6, 80
                damagetype1 = 1
                damagetype2 = 1
                damagetype3 = 1
                damagetype4 = 1
            Case 100
                damagetype1 = 1
                damagetype2 = 1
                damagetype3 = 1
                damagetype4 = 1000


        End Select
        For i As Integer = 1 To DrawingNum
            If DrawingOn(i) Then
                Dim targetHit As Integer = Config(ConfigHit, DrawingConfig(i))

                If (targetHit = damagetype1) Or (targetHit = damagetype2) Or (targetHit = damagetype3) Or (targetHit = damagetype4) Then
                    Dim x As Integer = CInt(DrawingX(i))
                    Dim y As Integer = CInt(DrawingY(i))
                    Dim h As Integer = Config(ConfigHeight, DrawingConfig(i))
                    Dim w As Integer = Config(ConfigWidth, DrawingConfig(i))
                    ' A 20×10 box at (100, 100) overlaps one at (115, 105), since 100 ≤ 115 ≤ 120
                    ' and 100 ≤ 105 ≤ 110.
                    If ((bufx <= x) And (bufx + bufw >= x)) Or
                       ((x <= bufx) And (x + w >= bufx)) Then
                        If ((bufy <= y) And (bufy + bufh >= y)) Or
                           ((y <= bufy) And (y + h >= bufy)) Then
                            Select Case type
                                ' The target loses num's damage value and starts a 2-tick flash.
                                ' The attacker is removed unless the target's Hit column is 7.
                                Case 0
                                    DrawingHP(i) -= CDbl(Config(ConfigDamege, DrawingConfig(num)))
                                    DrawingFine(i).AnimeNum = 2
                                    DrawingFine(i).AnimePattern = AnimeFlash

                                    If (targetHit <> 7) Then DrawingOn(num) = False
                                ' The player loses the bullet's damage value and the bullet is
                                ' removed.
                                Case 1

                                    Php -= CDbl(Config(ConfigDamege, DrawingConfig(num)))


                                    DrawingOn(num) = False

                                ' Contact drains 1 HP per logic tick while the overlap lasts.
                                Case 2
                                    Php -= 1


                                Case 3
                                    AssemblerTea += 1
                                    DrawingHP(num) = 0

                                Case 4
                                    DrawingHP(num) = 0
                                ' Menu item under the cursor. On first contact its base y is
                                ' stored in FrameY. It then bobs by VelocityY, which ramps by 0.1
                                ' and turns at ±5. While the mouse is down, rows 118 and 127 end
                                ' the current menu loop, 119 opens the replay picker, and 121
                                ' shuts DxLib down and exits.
                                Case 5
                                    If DrawingFine(num).Stage4BossFlag = False Then
                                        DrawingFine(num).Stage4BossFlag = True
                                        DrawingFine(num).FrameY = DrawingY(num)
                                    End If
                                    DrawingY(num) = DrawingFine(num).VelocityY + DrawingFine(num).FrameY
                                    If DrawingFine(num).LibertyBoolean1 Then
                                        DrawingFine(num).VelocityY += 0.1
                                        If DrawingFine(num).VelocityY >= 5 Then DrawingFine(num).LibertyBoolean1 = Not DrawingFine(num).LibertyBoolean1
                                    Else
                                        DrawingFine(num).VelocityY -= 0.1
                                        If DrawingFine(num).VelocityY <= -5 Then DrawingFine(num).LibertyBoolean1 = Not DrawingFine(num).LibertyBoolean1
                                    End If
                                    If DrawingFine(cursor).Stage4BossFlag Then
                                        Select Case Config(ConfigNumber, DrawingConfig(num))
                                            Case 118
                                                FPS.LibertyBoolean1 = True
                                            Case 119
                                                SelectReplay()
                                            Case 121
                                                DxLib_End()
                                                End
                                            Case 127
                                                FPS.LibertyBoolean1 = True
                                        End Select
                                    End If
                                ' Orange pickup. It enables the 1020 HP cap, starts the HP refill
                                ' through FPS.Angle, and lets movement type 19 begin.
                                Case 6
                                    OrangeGauge = True
                                    DrawingOn(num) = False
                                    FPS.LibertyBoolean3 = True
                                    FPS.Angle = 1020

                            End Select
                            Return True

                        End If
                    End If
                    ' Because of this early return, the player-hurting groups only ever compare
                    ' against the first live target with hit 1, whether or not it overlaps.
                    If (damagetype1 = 1) And (damagetype4 <> 1000) Then
                        Return True

                    End If
                End If
            End If


        Next

        Return False

    End Function
    ''' <summary>
    ''' For example, 90 degrees gives about 1.5708.
    ''' </summary>
    Public Function ToRadian(ByVal Degrees As Double) As Double

        Return Math.PI / 180.0 * Degrees

    End Function
    ''' <summary>
    ''' Runs the death behaviour stored in the slot's DieEvents field by AddDrawing, followed by
    ''' effects keyed on the row's Hit column. Boss types 1, 4, 5 and 6 turn the slot back on and
    ''' move it 1 px per call towards an exit point. Only on arrival are they removed and replaced
    ''' by a row-21 object at (300, -300) with death handling 2.
    ''' </summary>
    Public Sub DieEvents(i As Integer)


        Select Case DrawingFine(i).DieEvents
            Case 1
                ' Boss 1 leaves towards x = -200, y = 240 - height. On arrival it also resets the
                ' player's facing and puts slot 1 back on row 0.
                If (Int(DrawingY(i)) <> ((240 - (CDbl(Config(ConfigHeight, DrawingConfig(i))))))) Or (Int(DrawingX(i)) <> -200) Then
                    DrawingOn(i) = True
                    If Int(DrawingY(i)) <> ((240 - (CDbl(Config(ConfigHeight, DrawingConfig(i)))))) Then
                        If DrawingY(i) > ((240 - (CDbl(Config(ConfigHeight, DrawingConfig(i)))))) Then
                            DrawingY(i) -= 1
                        Else
                            DrawingY(i) += 1
                        End If

                    End If
                    If Int(DrawingX(i)) <> -200 Then
                        If DrawingX(i) > -200 Then
                            DrawingX(i) -= 1
                        Else
                            DrawingX(i) += 1
                        End If

                    End If
                Else
                    DrawingOn(i) = False
                    AddDrawing(21, 300, -300, , , 2)
                    FPS.FacingRight = False
                    DrawingConfig(1) = 0
                End If
            ' Full-screen flash lasting about 2 s, 20 brightening frames at 70 ms followed by 20
            ' darkening frames at 30 ms. It then clears FPS.BossAddress and lets the map scroll
            ' again.
            Case 2

                Dim copy As Integer = MakeGraph(640, 480)
                GetDrawScreenGraph(0, 0, 640, 480, copy)
                For ii As Integer = 1 To 20
                    ClearDrawScreen()
                    GraphFilter(copy, DX_GRAPH_FILTER_HSB, 0, 0, 0, 25)
                    DrawGraph(0, 0, copy, 0)
                    WaitTimer(70)
                Next
                For ii As Integer = 1 To 20
                    ClearDrawScreen()
                    GraphFilter(copy, DX_GRAPH_FILTER_HSB, 0, 0, 0, -25)
                    DrawGraph(0, 0, copy, 0)
                    WaitTimer(30)
                Next
                DeleteGraph(copy)
                FPS.BossAddress = 0
                FPS.NoLoad = False
            ' These bosses leave to the right until x is exactly 700; type 4 also clears
            ' FPS.BossAddress.
            Case 4
                If Int(DrawingX(i)) <> 700 Then
                    DrawingOn(i) = True
                    DrawingX(i) += 1
                Else
                    FPS.BossAddress = 0
                    DrawingOn(i) = False
                    AddDrawing(21, 300, -300, , , 2)
                End If
            Case 5
                If Int(DrawingX(i)) <> 700 Then
                    DrawingOn(i) = True
                    DrawingX(i) += 1
                Else
                    DrawingOn(i) = False
                    AddDrawing(21, 300, -300, , , 2)
                End If
            Case 6
                If Int(DrawingX(i)) <> 700 Then
                    DrawingOn(i) = True
                    DrawingX(i) += 1
                Else
                    DrawingOn(i) = False
                    AddDrawing(21, 300, -300, , , 2)
                End If
            ' Final boss. The screen brightens over 40 frames of about 70 ms with the player's
            ' face drawn, the background turns white, and the same run-off as a stage change
            ' plays. LoadX is then set to Mx, so the main loop's next scroll step passes Mx and
            ' starts the move to the ending map.
            Case 7
                Dim copy As Integer = MakeGraph(640, 480)
                GetDrawScreenGraph(0, 0, 640, 480, copy)
                For ii As Integer = 1 To 40
                    ClearDrawScreen()
                    GraphFilter(copy, DX_GRAPH_FILTER_HSB, 0, 0, 0, 25)
                    DrawGraph(0, 0, copy, 0)
                    DrawString(Px, Py, "_-=三(^o^)_旦", GetColor(255, 0, 0))
                    WaitTimer(70)
                Next
                DeleteGraph(copy)
                SetBackgroundColor(255, 255, 255)
                DrawingOn(i) = False
                For i2 As Double = 0 To 1 Step 0.05
                    ClearDrawScreen()
                    DrawDrawing()
                    EndApp()
                    AddPx(-i2 / 2)
                    FPS.Num += 1

                    If FPS.Num > 5 Then
                        FPS.Num = 0
                        WaitTimer(FPS.WaitNum)
                    End If

                Next
                For ii As Double = 0 To 20 Step 0.05
                    ClearDrawScreen()
                    DrawDrawing()
                    EndApp()
                    AddPx(ii / 2)
                    FPS.Num += 1
                    If FPS.Num > 5 Then
                        FPS.Num = 0
                        WaitTimer(FPS.WaitNum)
                    End If
                    If Php < 255 Then
                        Php += 1
                    End If

                Next
                FPS.LoadX = Mx
                FPS.NoLoad = False
        End Select
        ' Runs on every DieEvents call, including repeated calls while a boss walks off. A dying
        ' hit-6 object scatters 20 row-33 objects, and a dying hit-128 object releases movement
        ' type 19.
        If Config(ConfigHit, DrawingConfig(i)) = 6 Then
            For ii As Integer = 1 To 20
                AddDrawing(33, DrawingX(i), DrawingY(i))
            Next
        End If
        If Config(ConfigHit, DrawingConfig(i)) = 128 Then
            FPS.LibertyBoolean3 = True
        End If

    End Sub
    ''' <summary>
    ''' Hides the Visual Basic Rnd function inside this module, so every Rnd call here draws from
    ''' the seeded Rng and returns a value from 0 up to but not including 1.
    ''' </summary>
    Public Function Rnd() As Double
        Return Rng.NextDouble
    End Function
    ''' <summary>
    ''' Developer command box. Input has the form name=value and is lowercased first, and the text
    ''' nowmapnumber is replaced by the current map number. For example, LoadX=12 sets FPS.LoadX to
    ''' 12. Bad numbers or a missing "=" throw and are logged, unknown names queue a warning, and
    ''' the command can only be used in developer mode.
    ''' </summary>
    Private Sub DeveloperStage()

        If ThisIsDeveloper Then
            ClearInputCharBuf()
            Dim C As String = InputBox("SetMsg[]")
            Try
                C = C.ToLower
                C = C.Replace("nowmapnumber", MapNumber)
                Dim strb() As String = C.Split("=")

                Select Case strb(0)
                    Case "php"
                        Php = strb(1)
                    Case "pfight"
                        Pfight = strb(1)
                    Case "px"
                        Px = strb(1)
                    Case "py"
                        Py = strb(1)
                    Case "loadx"
                        FPS.LoadX = strb(1)
                    Case "noload"
                        FPS.NoLoad = strb(1)
                    Case "mapnumber"
                        MapNumber = strb(1)
                    ' Removes every object except the player's, while allclear also removes the
                    ' player.
                    Case "enemyclear"
                        For i As Integer = 0 To DrawingNum
                            If Config(ConfigNumber, DrawingConfig(i)) <> -1 Then
                                DrawingOn(i) = False
                            End If
                        Next
                    Case "allclear"
                        For i As Integer = 0 To DrawingNum
                            DrawingOn(i) = False
                        Next
                    ' Resizes with contents preserved, so live objects survive, but shrinking
                    ' drops any in higher slots.
                    Case "drawingnum"
                        DrawingNum = strb(1)
                        SetDrawingNum(True)
                    Case "mapreload"
                        LoadMap("map" + CStr(MapNumber) + ".dat")
                    Case Else
                        ErrorList.Add("Warning3:ThisCommandIsInvalid")
                End Select
            Catch ex As Exception
                ErrorList.Add("Error2:" + ex.Message)
            End Try
        Else
            ErrorList.Add("Warning2:PassWordIsWrong!!")
        End If


    End Sub
    ''' <summary>
    ''' Keeps all six slot arrays at the same upper bound. Without Preserved every entry is lost,
    ''' DrawingOn becomes all False and DrawingFine entries become Nothing. AddDrawing therefore
    ''' creates a fresh Fine for each slot it claims instead of reusing one.
    ''' </summary>
    Public Sub SetDrawingNum(Optional Preserved As Boolean = False)
        If Preserved = False Then


            ReDim DrawingConfig(DrawingNum)
            ReDim DrawingOn(DrawingNum)
            ReDim DrawingX(DrawingNum)
            ReDim DrawingY(DrawingNum)
            ReDim DrawingFine(DrawingNum)
            ReDim DrawingHP(DrawingNum)
        Else
            ReDim Preserve DrawingConfig(DrawingNum)
            ReDim Preserve DrawingOn(DrawingNum)
            ReDim Preserve DrawingX(DrawingNum)
            ReDim Preserve DrawingY(DrawingNum)
            ReDim Preserve DrawingFine(DrawingNum)
            ReDim Preserve DrawingHP(DrawingNum)
        End If
    End Sub
    ''' <summary>
    ''' IMAGE1 cycles through the nine NyanCatPicture frames, advancing after 13 calls and wrapping
    ''' from 9 to 1, and stores its counters in the slot's Fine. IMAGE2 and IMAGE3 share one bitmap.
    ''' The first three are drawn with transparency and the last two without.
    ''' </summary>
    Private Sub DrawPicture(text As String, pictureFine As Fine, x As Integer, y As Integer)

        Select Case text
            Case "IMAGE1"
                DrawGraph(x, y, NyanCatPicture(pictureFine.PictureNum), 1)
                pictureFine.Num += 1

                If pictureFine.Num > 12 Then
                    pictureFine.PictureNum += 1
                    If pictureFine.PictureNum > 9 Then pictureFine.PictureNum = 1
                    pictureFine.Num = 0
                End If

            Case "IMAGE2"
                DrawGraph(x, y, Tan, 1)
            Case "IMAGE3"
                DrawGraph(x, y, Tan, 1)
            Case "IMAGE4"
                DrawGraph(x, y, TeaShoot2, 0)
            Case "IMAGE5"
                DrawGraph(x, y, GameOver, 0)
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Builds the title menu from rows 120, 117, 118, 121 and 119 at fixed positions, plus the
    ''' cursor from row 116. Each frame the cursor is moved to the mouse, offset by 10 px, and the
    ''' button state is copied into its flag for DrawingHit type 5 to act on. The loop ends when a
    ''' menu choice sets FPS.LibertyBoolean1. The menu objects stay in their slots until LoadMap
    ''' clears the scene.
    ''' </summary>
    Private Sub StartMenu()
        FPS.LibertyBoolean1 = False
        AddDrawing(120, 176, 50)
        AddDrawing(117, 256, 100)
        AddDrawing(118, 275, 300)
        AddDrawing(121, 298, 400)
        AddDrawing(119, 280, 350)

        cursor = AddDrawing(116)

        NoDrawHP = True
        Do
            ClearDrawScreen()
            DrawDrawing()
            EndApp()
            Dim curx As Integer
            Dim cury As Integer
            GetMousePoint(curx, cury)
            DrawingX(cursor) = curx - 10
            DrawingY(cursor) = cury - 10
            If GetMouseInput() Then
                DrawingFine(cursor).Stage4BossFlag = True
            Else
                DrawingFine(cursor).Stage4BossFlag = False
            End If

            If FPS.LibertyBoolean1 Then Exit Do
            FPS.Num += 1
            If FPS.Num > 5 Then
                FPS.Num = 0
                WaitTimer(FPS.WaitNum)
            End If
        Loop
        NoDrawHP = False
        FPS.LibertyBoolean1 = False
    End Sub
    Private Sub SetPX(x As Single)
        Px = x
    End Sub
    Private Sub SetPY(y As Single)
        Py = y

    End Sub
    Private Sub SetPosition(x As Single, y As Single)
        Px = x
        Py = y

    End Sub
    ''' <summary>
    ''' Not clamped; the screen-edge limits are checked only by the arrow key handling in RunGame.
    ''' </summary>
    Private Sub AddPx(x As Single)
        Px += x

    End Sub
    Private Sub AddPy(y As Single)
        Py += y

    End Sub
    ''' <summary>
    ''' Reads newline-separated lines of the form TS2=KEY=VALUE and ignores lines with any other
    ''' first field. For example, TS2=PX=120 sets PX2 to 120. For AAD, fields 3 to 5 give the config
    ''' row, x and y, and for ADDSHELL field 3 is read as a Boolean to choose row 122 or 123.
    ''' </summary>
    Private Sub MSGprocess(msg As String)
        Dim bmsg() As String
        bmsg = msg.Split(vbLf)
        Dim Bmsg2() As String
        For i As Integer = 0 To UBound(bmsg)
            Bmsg2 = bmsg(i).Split("=")
            Debug.Print(bmsg(i))
            If Bmsg2(0) = "TS2" Then
                Select Case Bmsg2(1)
                    Case "PX"
                        PX2 = Bmsg2(2)
                    Case "PY"
                        PY2 = Bmsg2(2)
                    Case "POSITION"
                        PX2 = Bmsg2(2)
                        PY2 = Bmsg2(2)
                    Case "HP"
                        PHP2 = Bmsg2(2)
                    Case "FIGHT"
                        PFIGHT2 = Bmsg2(2)
                    Case "LOADX"
                        FPS.LoadX = Bmsg2(2)
                    Case "AAD"
                        AddDrawing(Bmsg2(3), Bmsg2(4), Bmsg2(5))
                    Case "ADDSHELL"
                        If Bmsg2(3) Then
                            AddDrawing(122)
                        Else
                            AddDrawing(123)
                        End If
                End Select
            End If
        Next


    End Sub
    ''' <summary>
    ''' Plays the game over track, clears every slot including the player's, and shows rows 125 and
    ''' 127 with the cursor. The same mouse loop as the title menu runs until row 127 is clicked.
    ''' The three objects are then removed and play pauses, after which RunGame restarts.
    ''' LibertyBoolean3 is cleared so movement type 19 stays idle.
    ''' </summary>
    Private Sub GameOverScreen()
        LoadMusic("gameover")
        For i As Integer = 0 To DrawingNum
            DrawingOn(i) = False
        Next

        Dim GameOverP As Integer = AddDrawing(125, 78, 150)
        Dim RetryP As Integer = AddDrawing(127, 278, 300)


        cursor = AddDrawing(116)
        FPS.LibertyBoolean1 = False
        FPS.LibertyBoolean3 = False

        NoDrawHP = True

        Dim curx As Integer
        Dim cury As Integer
        Do

            EndApp()
            GetMousePoint(curx, cury)

            DrawingX(cursor) = curx - 10
            DrawingY(cursor) = cury - 10
            If GetMouseInput() Then
                DrawingFine(cursor).Stage4BossFlag = True
            Else
                DrawingFine(cursor).Stage4BossFlag = False
            End If

            If FPS.LibertyBoolean1 Then Exit Do
            FPS.Num += 1
            If FPS.Num > 5 Then
                FPS.Num = 0
                WaitTimer(FPS.WaitNum)
            End If
            ClearDrawScreen()
            DrawDrawing()

        Loop
        NoDrawHP = False
        FPS.LibertyBoolean1 = False
        DrawingOn(GameOverP) = False
        DrawingOn(cursor) = False
        DrawingOn(RetryP) = False
        WaitScreen()
    End Sub
    ''' <summary>
    ''' Stops the music and shows a blank screen for 1 s, processing window messages once so a
    ''' closed window still ends the process.
    ''' </summary>
    Private Sub WaitScreen()
        StopSoundMem(soundmem)
        ClearDrawScreen()
        EndApp()
        WaitTimer(1000)
    End Sub
    ''' <summary>
    ''' Opens a file picker in Data\Replay. Choosing a file stores its path, marks replay mode and
    ''' closes the title menu through FPS.LibertyBoolean1. Cancelling leaves the menu open.
    ''' </summary>
    Private Sub SelectReplay()
        Dim openFileDialog1 As New System.Windows.Forms.OpenFileDialog()
        openFileDialog1.InitialDirectory = AppPath() + "\Data\Replay\"
        openFileDialog1.Filter =
           "Datファイル(*.dat)|*.dat|すべてのファイル (*.*)|*.*"
        openFileDialog1.Title = "開くファイルを選択してください"

        If openFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            replayPath = openFileDialog1.FileName
            FPS.LibertyBoolean1 = True
            replayBoolean = True
        End If
    End Sub
End Module
