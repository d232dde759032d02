Imports Xunit

''' <summary>Config.dat's rows as AddDrawing places them, the maps, the hit rules and the bosses.</summary>
Public Class FieldTests
    ''' <summary>
    ''' Every map-placed start puts y at (mapRow − 1) × 20: map row 5 gives 80, 3 gives 40, 24 gives
    ''' 460, 10 gives 180 and 2 gives 20. Only x and the first move differ by start type.
    ''' </summary>
    <Fact>
    Public Sub StartTypesPlaceByMapRow()
        NewField()
        ' The third argument is read as a map row, not as a y coordinate.
        Dim placed = Function(row As Integer, mapRow As Integer) AddDrawing(row, 0, mapRow)
        Dim s As Integer = placed(1, 5)
        Assert.Equal({670.0F, 80.0F}, {DrawingX(s), DrawingY(s)})
        s = placed(26, 3)
        Assert.Equal({680.0F, 40.0F, 500.0F}, {DrawingX(s), DrawingY(s), DrawingFine(s).Movex})
        s = placed(12, 24)
        Assert.Equal({0.0F, 460.0F, 1.0F}, {DrawingX(s), DrawingY(s), DrawingFine(s).Movex})
        s = placed(17, 2)
        ' Row 17 starts off the left edge, further out than Config(3, 17) by 20, so it is wholly
        ' out of sight.
        Assert.Equal({-CInt(Config(3, 17)) - 20.0F, 20.0F}, {DrawingX(s), DrawingY(s)})
        s = placed(13, 10)
        ' Row 13 enters from the right edge moving left, the mirror of row 12, which starts at x 0
        ' moving right.
        Assert.Equal({640.0F, 180.0F, -1.0F}, {DrawingX(s), DrawingY(s), DrawingFine(s).Movex})
        ' Start 22 frees its own slot and fans nine row-47 shots out from (0, y) toward the far line.
        s = placed(24, 5)
        Dim fan As List(Of Integer) = Slots(47)
        Assert.Equal(9, fan.Count)
        Assert.All(fan, Sub(f) Assert.Equal({0.0F, 80.0F}, {DrawingX(f), DrawingY(f)}))
        Assert.Equal(200, DrawingFine(fan(0)).MoveFinishX)
        ' The fan's first target y is checked as a one-unit range, not one exact value.
        Assert.InRange(DrawingFine(fan(0)).MoveFinishY, 217, 218)
        ' Start 4 takes its y and walk target from the parts after "~".
        s = placed(22, 20)
        ' y is 100 here, not the 380 that map row 20 would give, so this start type ignores the
        ' row formula.
        Assert.Equal({680.0F, 100.0F, 450.0F}, {DrawingX(s), DrawingY(s), DrawingFine(s).Movex})
    End Sub

    ''' <summary>
    ''' With no map row, the arguments after the row go straight into the drawing's position and
    ''' movement fields.
    ''' </summary>
    <Fact>
    Public Sub StartTypesPlaceByArguments()
        NewField()
        Dim s As Integer = AddDrawing(118, 275, 300)
        Assert.Equal({275.0F, 300.0F}, {DrawingX(s), DrawingY(s)})
        ' The fourth and fifth arguments become Movex and Movey.
        s = AddDrawing(18, 100, 50, 2, -1)
        Assert.Equal({100.0F, 50.0F, 2.0F, -1.0F}, {DrawingX(s), DrawingY(s), DrawingFine(s).Movex, DrawingFine(s).Movey})
        ' The sixth argument is DieEvents, and a negative y is kept as given.
        s = AddDrawing(21, 300, -300, , , 2)
        Assert.Equal({300.0F, -300.0F, 2.0F}, {DrawingX(s), DrawingY(s), DrawingFine(s).DieEvents})
        ' For row 28 the seventh to ninth arguments land in Movex, Movey and Waiting.
        s = AddDrawing(28, 10, 20, , , , 3, 4, 50)
        Assert.Equal({10.0F, 20.0F, 3.0F, 4.0F, 50.0F}, {DrawingX(s), DrawingY(s), DrawingFine(s).Movex, DrawingFine(s).Movey, DrawingFine(s).Waiting})
        ' The same trailing arguments give row 25 a three-element DrawText instead.
        s = AddDrawing(25, 10, 20, , , , 3, 4)
        Assert.Equal(3, DrawingFine(s).DrawText.Length)
        s = AddDrawing(44, 0, 100, 300, 400)
        Assert.Equal({2.0F, 2.0F}, {DrawingFine(s).FrameX, DrawingFine(s).FrameY})
        s = AddDrawing(16, 50, 60)
        ' Row 16's horizontal speed is random, so only its range −9 to 9 is checked.
        Assert.InRange(DrawingFine(s).Movex, -9, 9)
        ' The player's shots leave from the player: row 7 from its right edge, row 19 from its left.
        s = AddDrawing(7)
        Assert.Equal({Px + 60, Py}, {DrawingX(s), DrawingY(s)})
        s = AddDrawing(19)
        Assert.Equal({Px, Py}, {DrawingX(s), DrawingY(s)})
        ' Start 18 with no vertical speed drops five row-48 shots from one x and frees its slot.
        s = AddDrawing(23, 0, 4)
        ' The starting drawing is off at once; only the shots it spawned remain.
        Assert.False(DrawingOn(s))
        Dim rain As List(Of Integer) = Slots(48)
        Assert.Equal(5, rain.Count)
        ' The fifth shot moves 2.5 left and 5 down per frame.
        Assert.Equal({-2.5F, 5.0F}, {DrawingFine(rain(4)).Movex, DrawingFine(rain(4)).Movey})
        ' All five shots start from the same x.
        Assert.Single(rain.Select(Function(r) DrawingX(r)).Distinct())
    End Sub

    ''' <summary>
    ''' Row 30 clears the field on its first frame. Slot 1, the player's, stays on, and a row-22
    ''' walker is sent off with Movex 1000 instead of being removed.
    ''' </summary>
    <Fact>
    Public Sub StartFiveClearsTheFieldButThePlayerAndSendsTheWalkersAway()
        NewField()
        Dim enemy As Integer = AddDrawing(1, 0, 5)
        Dim walker As Integer = AddDrawing(22, 0, 5)
        AddDrawing(30, 0, 5)
        Frames(1)
        Assert.False(DrawingOn(enemy))
        Assert.True(DrawingOn(1))
        Assert.Equal(1000.0F, DrawingFine(walker).Movex)
    End Sub

    <Fact>
    Public Sub LoadedMapColumnSpawnsItsRowsAtTheirY()
        NewField()
        Run("LoadMap", "Map1.dat")
        Dim map As Integer(,) = GetValue(Of Integer(,))("Map")
        ' Map1.dat loads as a 44 × 24 map.
        Assert.Equal({44, 24}, {GetValue(Of Integer)("Mx"), GetValue(Of Integer)("My")})
        ' As the main loop does when LoadX reaches a column.
        For i As Integer = 1 To UBound(map, 1)
            ' A zero cell spawns nothing. The loop index is passed as the map row, so y follows
            ' the same × 20 rule.
            If map(i, 3) <> 0 Then AddDrawing(map(i, 3), 0, i)
        Next
        ' The two row-1 enemies sit at y 100 and 340, that is map rows 6 and 18.
        Assert.Equal({100.0F, 340.0F}, Slots(1).Select(Function(s) DrawingY(s)).OrderBy(Function(y) y))
        Assert.Equal(1, Slots(0).Count)
    End Sub

    ''' <summary>
    ''' A row-7 shot costs a normal enemy HP, sets its flash frame and is spent. Against a hit-seven
    ''' target such as row 12 it deals damage but stays on.
    ''' </summary>
    <Fact>
    Public Sub PlayerShotsDamageFlashAndAreSpentButPassThroughHitSevenTargets()
        NewField()
        Dim enemy As Integer = AddDrawing(1, 0, 13)
        DrawingX(enemy) = 400
        Dim shot As Integer = AddDrawing(7)
        ' The shot starts 2 px left of the enemy, so they overlap within one frame.
        DrawingX(shot) = 398
        Frames(1)
        Assert.Equal(10, DrawingHP(enemy))
        Assert.Equal(2, DrawingFine(enemy).AnimeNum)
        Assert.False(DrawingOn(shot))
        Frames(1)
        ' The frame after the hit, the flash switches the enemy's drawing off.
        Assert.True(DrawingFine(enemy).AnimeNoDraw)
        Dim turret As Integer = AddDrawing(12, 0, 13)
        DrawingX(turret) = 500
        shot = AddDrawing(7)
        DrawingX(shot) = 498
        Frames(1)
        Assert.Equal(50, DrawingHP(turret))
        ' This shot is still on after hitting the turret, unlike the first.
        Assert.True(DrawingOn(shot))
    End Sub

    <Fact>
    Public Sub EnemyShotsCostTheirDamageAndBodiesOneAFrame()
        NewField()
        Dim bullet As Integer = AddDrawing(10, CInt(Px), CInt(Py))
        ' The player pays 1 for touching it, then the shot its damage of 20.
        Frames(1)
        ' 255 − 1 for contact − 20 for the shot leaves 234.
        Assert.Equal(234, Php)
        Assert.False(DrawingOn(bullet))
        Dim body As Integer = AddDrawing(1, 0, 13)
        DrawingX(body) = Px + 10
        ' A far-negative ShotWait keeps the body's own fire from adding to the loss in the frames
        ' below.
        DrawingFine(body).ShotWait = -1000
        Frames(3)
        ' Three frames of contact cost 1 each: 234 − 3 = 231.
        Assert.Equal(231, Php)
    End Sub

    ''' <summary>
    ''' Touching the player removes a mine and a row-2 enemy alike. Any hit-6 death bursts into
    ''' shots, and the row-50 pickup switches the orange gauge.
    ''' </summary>
    <Fact>
    Public Sub MinesAndHitSixKindsDieOnTouchAndTheOrangePickupSwitchesTheGauge()
        NewField()
        Dim mine As Integer = AddDrawing(6, CInt(Px), CInt(Py))
        Dim touching As Integer = AddDrawing(2, 0, 13)
        DrawingX(mine) = Px
        DrawingY(mine) = Py
        DrawingX(touching) = Px + 20
        Frames(1)
        Assert.Empty(Slots(6))
        Assert.Empty(Slots(2))
        ' Any hit-6 death bursts into 20 row-33 shots where it died.
        Slots(33).ForEach(Sub(s) DrawingOn(s) = False)
        Dim shotDown As Integer = AddDrawing(2, 0, 5)
        DrawingX(shotDown) = 500
        ' HP 0 makes it die on the next frame without any hit.
        DrawingHP(shotDown) = 0
        Frames(1)
        Assert.Equal(20, Slots(33).Count)
        Dim orange As Integer = AddDrawing(50, 0, 13)
        DrawingX(orange) = Px
        Frames(2)
        Assert.Empty(Slots(50))
        Assert.True(GetValue(Of Boolean)("OrangeGauge"))
        Assert.True(FPS.LibertyBoolean3)
        ' Picking up the orange item sets OrangeGauge and FPS.LibertyBoolean3, and pushes
        ' FPS.Angle above 1000.
        Assert.True(FPS.Angle > 1000)
    End Sub

    ''' <summary>
    ''' An enemy shot at x 5 leaves the screen within three frames and is removed. Enemies and
    ''' turrets out of sight, even at x −500, stay on.
    ''' </summary>
    <Fact>
    Public Sub EnemyShotsLeavingTheScreenAreRemovedAndHomingBurstsNearThePlayer()
        NewField()
        Dim bullet As Integer = AddDrawing(10, 5, 100)
        Dim enemy As Integer = AddDrawing(1, 0, 5)
        Dim turret As Integer = AddDrawing(12, 0, 5)
        DrawingX(turret) = -500
        Frames(3)
        Assert.False(DrawingOn(bullet))
        Assert.True(DrawingOn(enemy))
        Assert.True(DrawingOn(turret))
        ' A homing row-15 shot starts 100 px right of and 60 px below the player. It is run for up
        ' to 100 frames until it bursts into ten row-16 shots.
        AddDrawing(15, CInt(Px) + 100, CInt(Py) + 60)
        For i As Integer = 1 To 100
            If Slots(15).Count = 0 Then Exit For
            Frames(1)
        Next
        Assert.Empty(Slots(15))
        Assert.Equal(10, Slots(16).Count)
    End Sub

    <Fact>
    Public Sub BossFiveTurnsWithinTheScreenInPhasesFiveAndSix()
        NewField()
        Dim boss As Integer = AddDrawing(104, 0, 12)
        ' Config(2, 104) bounds the boss's rightmost x: it turns back at 640 − height.
        Dim height As Integer = CInt(Config(2, 104))
        DrawingX(boss) = 470
        For Each phase As Integer In {5, 6}
            DrawingFine(boss).MoveProperty = phase
            ' With the phase's volley limit at its maximum, the phase cannot end during the 900
            ' frames, and the turning is all that is measured.
            DrawingFine(boss).ShotTurnMaxNum = Integer.MaxValue
            Dim seen As New List(Of Single)
            For i As Integer = 1 To 900
                Frames(1)
                seen.Add(DrawingX(boss))
            Next
            Assert.True(DrawingOn(boss))
            Assert.InRange(seen.Max(), 640 - height - 1, 640 - height + 1)
            ' The leftmost x reached is about 300, so the boss stays inside the screen both ways.
            Assert.InRange(seen.Min(), 299, 301)
        Next
    End Sub

    ''' <summary>
    ''' ShotTrunNum rises by one per volley and wraps to 0 when it reaches ShotTurnMaxNum, ending
    ''' the phase.
    ''' </summary>
    <Fact>
    Public Sub BossPhasesCountOneTurnAVolleyAndEndAtTheirLength()
        NewField()
        Dim boss As Integer = AddDrawing(101, 0, 12)
        With DrawingFine(boss)
            .MoveProperty = 4
            .ShotTurnMaxNum = 20
            For volley As Integer = 1 To 20
                ' 61 calls make one full volley of Boss2Shot.
                For calls As Integer = 1 To 61
                    BossMove.Boss2Shot(boss, 320, 240)
                Next
                ' Volleys 1 to 19 read as their own number, and volley 20 wraps to 0.
                Assert.Equal(If(volley < 20, volley, 0), .ShotTrunNum)
            Next
        End With
        NewField()
        boss = AddDrawing(105, 0, 12)
        DrawingHP(boss) = 900
        With DrawingFine(boss)
            .MoveProperty = 3
            .ShotWait = 4
            .ShotTurnMaxNum = 180
            For turn As Integer = 1 To 180
                ' For this boss in phase 3 with ShotWait 4, each call is one turn. After turn 180,
                ' 180 Mod 180 = 0, and the boss moves from phase 3 to phase 2.
                BossAttack.Boss7Attack(boss, DrawingFine(boss), 0, 0, 0, 0, Px, Py)
                Assert.Equal(turn Mod 180, .ShotTrunNum)
            Next
            Assert.Equal(2, .MoveProperty)
        End With
    End Sub

    <Fact>
    Public Sub BossBurstsFormAnEvenRingAndSpareSpentShots()
        NewField()
        Dim boss As Integer = AddDrawing(105, 0, 12)
        DrawingHP(boss) = 1300
        DrawingFine(boss).MoveProperty = 5
        DrawingFine(boss).ShotWait = 50
        DrawingFine(boss).ShotTurnMaxNum = Integer.MaxValue
        ' One call in phase 5 with ShotWait 50 fires the whole ring of row-95 shots at once.
        BossAttack.Boss7Attack(boss, DrawingFine(boss), 0, 0, 0, 0, Px, Py)
        ' Each shot's heading in degrees comes from its per-frame movement through Atan2.
        Dim directions As List(Of Double) = Slots(95).Select(Function(s) Math.Atan2(DrawingFine(s).Movey, DrawingFine(s).Movex) * 180 / Math.PI).ToList()
        Assert.Equal(19, directions.Count)
        For angle As Integer = 0 To 340 Step 20
            Dim expected As Integer = angle
            ' (d − expected + 540) Mod 360 − 180 folds the difference into −180..180. It stays
            ' positive before Mod, since d ≥ −180 and expected ≤ 340. For example, d = −179
            ' against 180 gives 181 Mod 360 − 180 = 1.
            Assert.Contains(directions, Function(d) Math.Abs((d - expected + 540) Mod 360 - 180) < 3)
        Next
        NewField()
        boss = AddDrawing(91, 0, 12)
        Dim spent As Integer = AddDrawing(55, 100, 100, 1, 0)
        AddDrawing(55, 200, 200, 1, 0)
        ' This row-55 shot is spent before the attack runs. Only the other one is still on.
        DrawingOn(spent) = False
        DrawingFine(boss).MoveProperty = 7
        DrawingFine(boss).LibertyNum3 = 9
        DrawingFine(boss).ShotWait = 40
        BossAttack.Boss4Attack(boss, DrawingFine(boss), 0, 0, 0, 0, Px, Py)
        Assert.Equal(10, Slots(56).Count)
    End Sub

    ''' <summary>Each boss row as its map places it, with the rows its attacks add.</summary>
    Public Shared ReadOnly Bosses As New TheoryData(Of Integer, Integer()) From {
        {100, {18, 14, 11}}, {101, {28, 29}}, {102, {44, 36, 37, 32}}, {91, {54, 55, 56}}, {104, {66, 67}}, {105, {92, 93, 94, 95, 96, 97}}}

    ''' <summary>
    ''' Each boss halts scrolling on arrival through FPS.NoLoad and takes ShowHPMAX from Config(9,
    ''' row). Within 1200 frames it must come into view and fire one of its rows. After its HP hits
    ''' 0, scrolling resumes and the boss is off.
    ''' </summary>
    <Theory, MemberData(NameOf(Bosses))>
    Public Sub BossEntersHaltsScrollingAttacksAndResumesItAfterItsDieEvent(row As Integer, shots As Integer())
        NewField()
        Dim boss As Integer = AddDrawing(row, 0, 12)
        Assert.True(FPS.NoLoad)
        Assert.Equal(CInt(Config(9, row)), DrawingFine(boss).ShowHPMAX)
        Dim fired As Boolean, entered As Boolean
        For i As Integer = 1 To 1200
            Frames(1)
            fired = fired OrElse shots.Any(Function(s) Slots(s).Count > 0)
            ' The boss counts as entered once x lies between −Config(3, row) and 640.
            entered = entered OrElse (DrawingX(boss) > -CInt(Config(3, row)) AndAlso DrawingX(boss) < 640)
        Next
        Assert.True(entered)
        Assert.True(fired)
        DrawingHP(boss) = 0
        Assert.True(Until(Function()
                              Frames(1)
                              Return Not FPS.NoLoad
                          End Function, 60))
        Assert.False(DrawingOn(boss))
    End Sub
End Class
