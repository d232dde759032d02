''' <summary>
''' Runs the movement and attack-phase state machines for several bosses. Each boss is the slot i in
''' the shared Drawing arrays, and DrawingFine(i).MoveProperty holds its current phase. The
''' Boss*Moving routines choose the next phase and reset that phase's counters. Boss2Shot,
''' Boss5Moving_move and Boss7Moving_Move advance the current phase once per call and call back into
''' a chooser when a target is reached, a LibertyNum5 countdown ends or ShotTrunNum reaches
''' ShotTurnMaxNum. Targets lie inside a 640 by 480 area, with the sprite's height or width
''' subtracted so it stays inside. LibertyNum2 remembers the last random pattern so the same one is
''' never picked twice in a row.
''' </summary>
Module BossMove
    ''' <summary>
    ''' Picks the next target point from the phase in fine.MoveProperty, then sets per-step offsets
    ''' so that DrawingX/Y reach that target in 150 steps. Int(Rnd() * 3) = 0 gives a one-in-three
    ''' chance. For example, with height 80 the centred target Y is 240 - 40 = 200.
    ''' </summary>
    Sub Boss1Moveing(fine As Fine, i As Integer, height As Integer, width As Integer)
        Select Case fine.MoveProperty
            Case 0
                If Int(Rnd() * 3) = 0 Then
                    DrawingFine(i).MoveProperty = 2
                    DrawingFine(i).MoveFinishX = 20
                    DrawingFine(i).MoveFinishY = 240 - height / 2
                Else
                    DrawingFine(i).MoveProperty = 1
                    DrawingFine(i).MoveFinishX = 20
                    DrawingFine(i).MoveFinishY = 480 - height
                End If
            Case 1
                If Int(Rnd() * 3) = 0 Then
                    DrawingFine(i).MoveProperty = 2
                    DrawingFine(i).MoveFinishX = 20
                    DrawingFine(i).MoveFinishY = 240 - height / 2
                Else
                    DrawingFine(i).MoveProperty = 0
                    DrawingFine(i).MoveFinishX = 20
                    DrawingFine(i).MoveFinishY = 0
                End If
            Case 2
                Select Case Int(Rnd() * 4)
                    Case 0
                        DrawingFine(i).MoveProperty = 1
                        DrawingFine(i).MoveFinishX = 20
                        DrawingFine(i).MoveFinishY = 0

                    Case 1
                        DrawingFine(i).MoveProperty = 2
                        DrawingFine(i).MoveFinishX = 0
                        DrawingFine(i).MoveFinishY = 480 - height

                    Case 2
                        DrawingFine(i).MoveProperty = 3
                        DrawingFine(i).MoveFinishX = 640
                        DrawingFine(i).MoveFinishY = 240 - height / 2

                    Case 3
                        DrawingFine(i).MoveProperty = 4
                        ' Any X from 0 up to just under 640 - width, so the whole sprite fits
                        ' horizontally.
                        DrawingFine(i).MoveFinishX = Int(Rnd() * (640 - width))
                        DrawingFine(i).MoveFinishY = Int(Rnd() * (480 - height))
                End Select
            Case 3
                DrawingFine(i).MoveProperty = 5
                DrawingFine(i).MoveFinishX = 20
                DrawingFine(i).MoveFinishY = 240 - height / 2
                ' Phase 3 aimed at X 640; the boss is moved to X -200 so that phase 5 flies it
                ' back in from the left edge.
                DrawingX(i) = -200
                DrawingY(i) = 240 - height / 2
            Case 5
                DrawingFine(i).MoveProperty = 1
                DrawingFine(i).MoveFinishX = 20
                DrawingFine(i).MoveFinishY = 0
            Case 4
                Select Case Int(Rnd() * 4)
                    Case 1, 0, 3
                        DrawingFine(i).MoveProperty = 4
                        DrawingFine(i).MoveFinishX = Int(Rnd() * (640 - width))
                        DrawingFine(i).MoveFinishY = Int(Rnd() * (480 - height))
                    Case 2
                        DrawingFine(i).MoveProperty = 2
                        DrawingFine(i).MoveFinishX = 20
                        DrawingFine(i).MoveFinishY = 240 - height / 2
                End Select
        End Select

        ' Each step covers 1/150 of the remaining distance. For example, X 320 to target 20 gives
        ' FrameX = -300 / 150 = -2.
        DrawingFine(i).FrameX = (DrawingFine(i).MoveFinishX - DrawingX(i)) / 150
        DrawingFine(i).FrameY = (DrawingFine(i).MoveFinishY - DrawingY(i)) / 150
    End Sub
    ''' <summary>
    ''' Starts a new attack pattern chosen at random from 2 to 5 and resets the volley counter.
    ''' ShotTurnMaxNum, the number of volleys before the next change, is chosen by the Select on
    ''' fine.MoveProperty.
    ''' </summary>
    Sub Boss2Move(fine As Fine, i As Integer)
        DrawingFine(i).MoveProperty = Int(Rnd() * 4) + 2
        DrawingFine(i).ShotTrunNum = 0
        Select Case fine.MoveProperty
            Case 2
                DrawingFine(i).ShotTurnMaxNum = 100
            Case 3
                DrawingFine(i).ShotTurnMaxNum = 20
            Case 4
                DrawingFine(i).ShotTurnMaxNum = 20
            Case 5
                DrawingFine(i).ShotTurnMaxNum = 6

        End Select
    End Sub
    ''' <summary>
    ''' Fires the current pattern around centre (x, y), at most one volley per call. It calls
    ''' Boss2Move once the volley count reaches ShotTurnMaxNum. Each bullet starts 40 units from its
    ''' centre, and AddDrawing receives the same offset divided by 15 as two of its later arguments,
    ''' which point away from the centre. For angle 0 these are 40 and 0, giving 40 / 15 ≈ 2.67 and
    ''' 0.
    ''' </summary>
    Sub Boss2Shot(i As Integer, x As Integer, y As Integer)

        Dim Radlus As Integer
        Dim Rad As Double
        Dim xxx As Integer, yyy As Integer
        Select Case DrawingFine(i).MoveProperty
            Case 2
                DrawingFine(i).ShotWait += 1
                ' The counter resets on reaching 11, so a volley goes out every 11th call.
                If DrawingFine(i).ShotWait > 10 Then
                    DrawingFine(i).ShotWait = 0
                    ' The angle grows by the current volley count, so bullets step 0, 1, 2, 3
                    ' degrees further each time and form a widening spiral.
                    DrawingFine(i).Angle += DrawingFine(i).ShotTrunNum
                    If DrawingFine(i).Angle > 360 Then DrawingFine(i).Angle -= 360

                    Radlus = 40
                    Rad = ToRadian(DrawingFine(i).Angle)
                    xxx = Radlus * Math.Cos(Rad)
                    yyy = Radlus * Math.Sin(Rad)
                    AddDrawing(29, x + xxx, y + yyy, 0, 0, 0, xxx / 15, yyy / 15, 0)
                    DrawingFine(i).ShotTrunNum += 1
                End If
            Case 3
                DrawingFine(i).ShotWait += 1
                If DrawingFine(i).ShotWait > 40 Then
                    DrawingFine(i).ShotTrunNum += 1
                    DrawingFine(i).ShotWait = 0
                    DrawingFine(i).Angle = 0
                    Radlus = 40
                    ' The angle is increased before firing, so the ring spans one step to just
                    ' past 360. With ShotTrunNum 1 the step is 11: angles 11 to 363, 33 bullets.
                    ' Later volleys use wider steps and fewer bullets.
                    While DrawingFine(i).Angle <= 360
                        DrawingFine(i).Angle += (DrawingFine(i).ShotTrunNum + 10)
                        Rad = ToRadian(DrawingFine(i).Angle)
                        xxx = Radlus * Math.Cos(Rad)
                        yyy = Radlus * Math.Sin(Rad)
                        AddDrawing(28, x + xxx, y + yyy, 0, 0, 0, xxx / 15, yyy / 15, 0)
                    End While
                End If
            Case 4
                DrawingFine(i).ShotWait2 += 1
                ' This pattern has its own ShotWait2 counter and fires every 61st call.
                If DrawingFine(i).ShotWait2 > 60 Then
                    DrawingFine(i).ShotWait2 = 0
                    ' The ring centre moves 12 degrees along a circle of radius 240 around (320,
                    ' 240) per volley, so it ignores the x, y passed in.
                    DrawingFine(i).Angle3 += 12
                    If DrawingFine(i).Angle3 > 360 Then DrawingFine(i).Angle3 -= 360
                    Dim C = ToRadian(DrawingFine(i).Angle3)
                    Dim orbitX = 240 * Math.Cos(C)
                    Dim orbitY = 240 * Math.Sin(C)
                    DrawingFine(i).Angle2 = 0
                    Radlus = 40
                    ' With a 27-degree step the ring covers 27 to 378, which is 14 bullets.
                    While DrawingFine(i).Angle2 <= 360
                        DrawingFine(i).Angle2 += 27
                        Rad = ToRadian(DrawingFine(i).Angle2)
                        xxx = Radlus * Math.Cos(Rad)
                        yyy = Radlus * Math.Sin(Rad)
                        AddDrawing(28, (orbitX + xxx) + 320, (orbitY + yyy) + 240, 0, 0, 0, xxx / 15, yyy / 15, 0)
                    End While
                    DrawingFine(i).ShotTrunNum += 1
                End If
            Case 5
                DrawingFine(i).ShotWait += 1
                If DrawingFine(i).ShotWait > 80 Then
                    DrawingFine(i).ShotWait = 0
                    DrawingFine(i).Angle = 0
                    Radlus = 40
                    ' With a 21-degree step this gives 18 angles (21 to 378). Each angle fires
                    ' from both (230, 0) and (230, 480), so each volley holds 36 bullets.
                    While DrawingFine(i).Angle <= 360
                        DrawingFine(i).Angle += 21
                        Rad = ToRadian(DrawingFine(i).Angle)
                        xxx = Radlus * Math.Cos(Rad)
                        yyy = Radlus * Math.Sin(Rad)
                        AddDrawing(28, (230 + xxx), (0 + yyy), 0, 0, 0, xxx / 15, yyy / 15, 0)
                        AddDrawing(28, (230 + xxx), (480 + yyy), 0, 0, 0, xxx / 15, yyy / 15, 0)
                    End While
                    DrawingFine(i).ShotTrunNum += 1
                End If
        End Select
        ' Uses <= so that a count already past the limit also triggers the change.
        If DrawingFine(i).ShotTurnMaxNum <= DrawingFine(i).ShotTrunNum Then
            Boss2Move(DrawingFine(i), i)
        End If
    End Sub
    ''' <summary>
    ''' Sets LibertyNum3 from remaining HP and advances the phase. Phases 1 to 4 go to phase 5 with
    ''' LibertyNum5 set to 600. Phase 5 picks a new pattern from 2 to 4 that differs from the last
    ''' one. Other phase values are left unchanged.
    ''' </summary>
    Sub Boss3Moving(i As Integer)
        ' Bands are checked from the lowest up, so lower HP gives a larger value. For example, HP
        ' 120 first matches < 150 and gives 3.5, and HP 350 or more gives 1.
        Select Case DrawingHP(i)
            Case Is < 50
                DrawingFine(i).LibertyNum3 = 4.5


            Case Is < 100
                DrawingFine(i).LibertyNum3 = 4


            Case Is < 150
                DrawingFine(i).LibertyNum3 = 3.5


            Case Is < 200
                DrawingFine(i).LibertyNum3 = 3


            Case Is < 250
                DrawingFine(i).LibertyNum3 = 2.5


            Case Is < 300
                DrawingFine(i).LibertyNum3 = 2


            Case Is < 350
                DrawingFine(i).LibertyNum3 = 1.5

            Case Else
                DrawingFine(i).LibertyNum3 = 1
        End Select
        DrawingFine(i).ShotTrunNum = 0
        Select Case DrawingFine(i).MoveProperty
            Case 1
                DrawingFine(i).MoveProperty = 5
                DrawingFine(i).LibertyNum5 = 600
            Case 2, 3

                DrawingFine(i).MoveProperty = 5
                DrawingFine(i).LibertyNum5 = 600
            Case 4
                ' Leaving phase 4 stops every active drawing whose config value is 32 and sets
                ' NotTypeUseMove on it.
                For j = 1 To DrawingNum
                    If DrawingOn(j) Then
                        If Config(ConfigNumber, DrawingConfig(j)) = 32 Then
                            DrawingFine(j).Movex = 0
                            DrawingFine(j).Movey = 0
                            DrawingFine(j).NotTypeUseMove = True
                        End If
                    End If
                Next
                DrawingFine(i).MoveProperty = 5
                DrawingFine(i).LibertyNum5 = 600

            Case 5
                ' Redraws until the pick differs from LibertyNum2. If LibertyNum2 is outside 2 to
                ' 4, the first draw is kept.
                Do
                    DrawingFine(i).MoveProperty = Int(Rnd() * 3) + 2
                Loop While DrawingFine(i).MoveProperty = DrawingFine(i).LibertyNum2
                Select Case DrawingFine(i).MoveProperty
                    Case 2
                        DrawingFine(i).ShotTurnMaxNum = 10
                        ' Pattern 2 sets every active config-32 drawing to move 2 units per step
                        ' in X.
                        For j = 1 To DrawingNum
                            If DrawingOn(j) Then
                                If Config(ConfigNumber, DrawingConfig(j)) = 32 Then
                                    DrawingFine(j).Movex = 2
                                    DrawingFine(j).Movey = 0
                                    DrawingFine(j).NotTypeUseMove = True
                                End If
                            End If
                        Next
                    Case 3
                        DrawingFine(i).ShotTurnMaxNum = 40
                    Case 4
                        DrawingFine(i).ShotTurnMaxNum = 20
                End Select
                DrawingFine(i).LibertyNum2 = DrawingFine(i).MoveProperty

        End Select

    End Sub
    ''' <summary>
    ''' Alternates between phase 2, an idle phase that counts down 600 in LibertyNum5, and a random
    ''' attack pattern from 3 to 8. Phase 1 and any finished pattern (the Case Else) go to phase 2.
    ''' Phase 2 picks a pattern different from the last one and clears LibertyNum3/4 for that
    ''' pattern's use.
    ''' </summary>
    Sub Boss4Moving(i As Integer)


        DrawingFine(i).ShotTrunNum = 0
        Select Case DrawingFine(i).MoveProperty
            Case 1
                DrawingFine(i).MoveProperty = 2
                DrawingFine(i).LibertyNum5 = 600
            Case 2
                Dim rand As Integer = DrawingFine(i).LibertyNum2
                ' rand starts equal to LibertyNum2, so the loop always runs at least once and
                ' never keeps the previous pattern.
                While rand = DrawingFine(i).LibertyNum2
                    rand = Int(Rnd() * 6) + 3
                End While
                DrawingFine(i).MoveProperty = rand
                DrawingFine(i).LibertyNum4 = 0
                DrawingFine(i).LibertyNum3 = 0
                Select Case rand
                    Case 3
                        DrawingFine(i).ShotTurnMaxNum = 10
                    Case 4
                        DrawingFine(i).ShotTurnMaxNum = 10
                    Case 5
                        DrawingFine(i).ShotTurnMaxNum = 20
                    Case 6
                        DrawingFine(i).ShotTurnMaxNum = 30
                    Case 7
                        DrawingFine(i).ShotTurnMaxNum = 30
                    Case 8
                        DrawingFine(i).ShotTurnMaxNum = 40
                End Select
                DrawingFine(i).LibertyNum2 = rand
            Case Else
                DrawingFine(i).MoveProperty = 2
                DrawingFine(i).LibertyNum5 = 600

        End Select
    End Sub
    ''' <summary>
    ''' Works like Boss4Moving, but the idle countdown is 400 and patterns range from 3 to 10.
    ''' </summary>
    Sub Boss5Moving(i As Integer)

        DrawingFine(i).ShotTrunNum = 0
        Select Case DrawingFine(i).MoveProperty
            Case 1
                DrawingFine(i).MoveProperty = 2
                DrawingFine(i).LibertyNum5 = 400
            Case 2
                Dim rand As Integer = DrawingFine(i).LibertyNum2
                While rand = DrawingFine(i).LibertyNum2
                    rand = Int(Rnd() * 8) + 3
                End While
                DrawingFine(i).MoveProperty = rand
                DrawingFine(i).LibertyNum4 = 0
                DrawingFine(i).LibertyNum3 = 0
                Select Case rand
                    Case 3
                        DrawingFine(i).ShotTurnMaxNum = 30
                    Case 4
                        DrawingFine(i).ShotTurnMaxNum = 30
                    Case 5
                        DrawingFine(i).ShotTurnMaxNum = 40
                    Case 6
                        DrawingFine(i).ShotTurnMaxNum = 50
                    Case 7
                        DrawingFine(i).ShotTurnMaxNum = 50

                    Case 8
                        DrawingFine(i).ShotTurnMaxNum = 60
                    Case 9
                        DrawingFine(i).ShotTurnMaxNum = 60
                    Case 10
                        DrawingFine(i).ShotTurnMaxNum = 60
                End Select
                ' The volley limits are scaled by 10. For example, pattern 6 ends after 50 * 10 =
                ' 500 counts of ShotTrunNum.
                DrawingFine(i).ShotTurnMaxNum *= 10
                DrawingFine(i).LibertyNum2 = rand
            Case Else
                DrawingFine(i).MoveProperty = 2
                DrawingFine(i).LibertyNum5 = 400

        End Select
    End Sub
    ''' <summary>
    ''' Advances one step of the current phase for the boss in slot i. Phase 1 and the idle phase 2
    ''' call back into Boss5Moving when they finish. The back-and-forth patterns keep their
    ''' direction in fine.LibertyBoolean1.
    ''' </summary>
    Sub Boss5Moving_move(i As Integer, fine As Fine, height As Integer, width As Integer)
        Select Case DrawingFine(i).MoveProperty
            Case 1
                DrawingX(i) += DrawingFine(i).FrameX
                DrawingY(i) += DrawingFine(i).FrameY
                ' Arrival means both truncated coordinates are within 5 units of the target. An
                ' exact match is not required, because the fractional steps rarely land on the
                ' target exactly.
                If Int(DrawingX(i)) <= fine.MoveFinishX + 5 And Int(DrawingX(i)) >= fine.MoveFinishX - 5 And Int(DrawingY(i)) <= fine.MoveFinishY + 5 And Int(DrawingY(i)) >= fine.MoveFinishY - 5 Then
                    Boss5Moving(i)
                End If
            Case 2
                ' Idle countdown set by Boss5Moving: 400 steps after phase 1, then 400 again after
                ' each pattern.
                DrawingFine(i).LibertyNum5 -= 1
                If DrawingFine(i).LibertyNum5 <= 0 Then
                    Boss5Moving(i)
                End If
            Case 3, 9
                ' Moves 2 units per step between Y 0 and 480 - height, reversing at each end.
                If Not fine.LibertyBoolean1 Then
                    DrawingY(i) += 2
                    If DrawingY(i) >= 480 - height Then
                        fine.LibertyBoolean1 = True
                    End If
                Else
                    DrawingY(i) -= 2
                    If DrawingY(i) <= 0 Then
                        fine.LibertyBoolean1 = False
                    End If
                End If
            Case 4, 8
                If Not fine.LibertyBoolean1 Then
                    DrawingY(i) += 1
                    ' Drifts 0.1 in X for every 1 in Y, and back again on the return trip, so each
                    ' full cycle ends at its starting X.
                    DrawingX(i) += 0.1
                    If DrawingY(i) >= 480 - height Then
                        fine.LibertyBoolean1 = True
                    End If
                Else
                    DrawingY(i) -= 1
                    DrawingX(i) -= 0.1
                    If DrawingY(i) <= 0 Then
                        fine.LibertyBoolean1 = False
                    End If
                End If

            Case 5, 6
                If Not fine.LibertyBoolean1 Then
                    DrawingX(i) += 0.5
                    ' The right-hand turning point is 640 minus the height, and the left one is
                    ' fixed at X 300.
                    If DrawingX(i) >= 640 - height Then
                        fine.LibertyBoolean1 = True
                    End If
                Else
                    DrawingX(i) -= 0.5
                    If DrawingX(i) <= 300 Then
                        fine.LibertyBoolean1 = False
                    End If
                End If
                ' Also eases Y back toward the vertical centre (240 - height / 2), 1 unit per
                ' step.
                If DrawingY(i) > 240 - height / 2 Then
                    DrawingY(i) -= 1
                End If
                If DrawingY(i) < 240 - height / 2 Then
                    DrawingY(i) += 1
                End If

            ' Pattern 7 makes no movement here.
            Case 7
        End Select
    End Sub
    ''' <summary>
    ''' Phase chooser for slot i. It returns at once for slot 0. Phase 1 leads to a 200-step idle.
    ''' Phase 2 clears the pattern state and picks a new pattern from 3 to 6 that differs from the
    ''' last one. Any other phase goes to a 500-step idle.
    ''' </summary>
    Sub Boss7Moving(i As Integer)
        If i = 0 Then Exit Sub
        With DrawingFine(i)
            .ShotTrunNum = 0
            Select Case .MoveProperty
                Case 1
                    .MoveProperty = 2
                    .LibertyNum5 = 200
                Case 2
                    '弾初期化
                    .Angle = 0
                    .Angle2 = 0
                    .Angle3 = 0
                    .Angle4 = 0
                    .Stage4BossFlag = False
                    .sosu1 = 0
                    .sosu2 = 0
                    .FrameX = 0
                    .FrameY = 0
                    .VelocityY = 0
                    .VelocityX = 0
                    .WaitNum = 0
                    boss7list1.Clear()
                    Dim rand As Integer = .LibertyNum2
                    While .LibertyNum2 = rand
                        rand = Int(Rnd() * 4) + 3
                    End While
                    ' The volley limit is 120 while HP is above 900 and 180 once it drops to 900
                    ' or below.
                    If DrawingHP(i) > 900 Then
                        .ShotTurnMaxNum = 120
                    Else
                        .ShotTurnMaxNum = 180
                    End If
                    .LibertyNum2 = rand
                    .MoveProperty = rand
                Case Else
                    .MoveProperty = 2
                    .LibertyNum5 = 500
            End Select
        End With
    End Sub
    ''' <summary>
    ''' Moves toward the target in phase 1 and counts down the idle in phase 2, calling Boss7Moving
    ''' when either finishes. The countdown is decremented on the fine that was passed in. Other
    ''' phases do nothing here.
    ''' </summary>
    Sub Boss7Moving_Move(i As Integer, fine As Fine, height As Integer, width As Integer)
        Select Case fine.MoveProperty
            Case 1
                DrawingX(i) += DrawingFine(i).FrameX
                DrawingY(i) += DrawingFine(i).FrameY
                If Int(DrawingX(i)) <= fine.MoveFinishX + 5 And Int(DrawingX(i)) >= fine.MoveFinishX - 5 And Int(DrawingY(i)) <= fine.MoveFinishY + 5 And Int(DrawingY(i)) >= fine.MoveFinishY - 5 Then
                    Boss7Moving(i)
                End If
            Case 2
                With fine
                    .LibertyNum5 -= 1
                    If .LibertyNum5 <= 0 Then
                        Boss7Moving(i)
                    End If
                End With
        End Select
    End Sub
End Module
