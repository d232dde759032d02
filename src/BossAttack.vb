''' <summary>
''' Generates boss bullet patterns by calling AddDrawing with a config number, a spawn point, speed
''' values and an extra value. Each public BossNAttack reads the phase from MoveProperty, counts
''' calls in ShotWait, fires when a threshold is passed and counts fires in ShotTrunNum. Once
''' ShotTrunNum reaches ShotTurnMaxNum, it calls the matching BossNMoving(i). Boss 5 hands each fire
''' to private curve helpers, and each helper advances its own angle field on the Fine record. Boss
''' 7 also picks a pattern set from the boss's HP band, and it keeps shots whose speed it adjusts on
''' later fires in the shared boss7list1. The Fine fields carry pattern state, and many of them take
''' different meanings from one phase or band to the next.
''' </summary>
Module BossAttack
    ''' <summary>
    ''' Holds drawing indices returned by AddDrawing for Boss 7 shots whose speed is changed later.
    ''' Nothing here removes an entry, so an index can outlive its drawing and refer to a reused
    ''' slot. Most loops recheck the type (95 or 96) before touching speed for that reason.
    ''' </summary>
    Public boss7list1 As New List(Of Integer)
    ''' <summary>
    ''' Phases 1 and 5 don't shoot. ShotWait counts calls. After ShotTurnMaxNum volleys, Boss3Moving
    ''' chooses the next move. LibertyNum3 sets the rate: phases 2 and 4 divide their wait by it,
    ''' phase 3 subtracts it.
    ''' </summary>
    Public Sub Boss3Attack(i As Integer, fine As Fine, x As Integer, y As Integer, width As Integer, height As Integer, px As Integer, py As Integer)
        ' Because the turn check is inside this guard, this method never calls Boss3Moving while
        ' the phase is 1 or 5.
        If DrawingFine(i).MoveProperty <> 5 And DrawingFine(i).MoveProperty <> 1 Then
            ' ShotWait grows on every call in a shooting phase, even for a MoveProperty outside 2
            ' to 4, where no case ever resets it.
            DrawingFine(i).ShotWait += 1
            Select Case DrawingFine(i).MoveProperty
                Case 2
                    ' With LibertyNum3 = 2 the threshold is 200, so one volley every 201 calls.
                    If DrawingFine(i).ShotWait > 400 / DrawingFine(i).LibertyNum3 Then
                        ' Resetting to 0 makes the next count start fresh, so the interval between
                        ' volleys is the threshold plus one call.
                        DrawingFine(i).ShotWait = 0
                        Dim x1 As Integer = 0
                        ' Int(Rnd() * 640) gives a whole number from 0 to 639. The second end
                        ' point below uses the same range, so the line can slope up or down.
                        Dim y1 As Integer = Int(Rnd() * 640)
                        Dim x2 As Integer = 640
                        ' Slope of a line from (0, y1) to (640, a second random value). Shots are
                        ' placed on it; e.g. y1 = 100 and 420 give 0.5, so targetX = 151 sits at
                        ' y = 175.5.
                        Dim slope As Single = (Int(Rnd() * 640) - y1) / (x2 - x1)
                        ' With x1 fixed at 0, the intercept always equals y1.
                        Dim intercept As Single = y1 - x1 * slope
                        ' Five shots, at x = 1, 151, 301, 451 and 601.
                        For targetX = 1 To 640 Step 150
                            ' Every shot starts at (0, y1). Only the fourth and fifth arguments
                            ' change from shot to shot, taking consecutive points of the line.
                            AddDrawing(44, x1, y1, targetX, targetX * slope + intercept, 0, 0, 0, 0)
                        Next
                        ' One turn per volley of five shots, not one per shot.
                        DrawingFine(i).ShotTrunNum += 1
                    End If
                Case 3
                    ' Subtracting LibertyNum3 shortens the wait linearly. With 10 the threshold is
                    ' 40, so one volley every 41 calls. At 50 or more the threshold is 0 or less,
                    ' and a volley fires on every call.
                    If DrawingFine(i).ShotWait > 50 - DrawingFine(i).LibertyNum3 Then
                        DrawingFine(i).ShotWait = 0
                        AddDrawing(36, 0, 1, 0, 0, 0, 0, 0, 0)
                        AddDrawing(37, 0, 24, 0, 0, 0, 0, 0, 0)
                        DrawingFine(i).ShotTrunNum += 1
                    End If
                Case 4
                    ' With LibertyNum3 = 2 the threshold is 30, so one volley every 31 calls. The
                    ' base is 60 rather than phase 2's 400, so this phase fires far more often for
                    ' the same LibertyNum3.
                    If DrawingFine(i).ShotWait > 60 / DrawingFine(i).LibertyNum3 Then
                        DrawingFine(i).ShotWait = 0
                        ' Int(Rnd() * 24) + 1 yields 1 to 24, the same range whose two ends phase
                        ' 3 passes as the third argument of its pair of drawings.
                        AddDrawing(32, 0, Int(Rnd() * 24) + 1, 0, 0, 0, 0, 0, 0)
                        DrawingFine(i).ShotTrunNum += 1
                    End If
            End Select
            ' Checked on every call, even when no volley fired.
            If DrawingFine(i).ShotTurnMaxNum <= DrawingFine(i).ShotTrunNum Then
                ' Nothing in this method lowers ShotTrunNum, so once the limit is reached, this
                ' call repeats on every later call until something else resets the counter or
                ' changes the phase.
                Boss3Moving(i)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Phases 1 and 2 don't shoot. The others fire once per 41 calls (ShotWait reaches 41), one
    ''' turn per fire.
    ''' </summary>
    Public Sub Boss4Attack(i As Integer, fine As Fine, x As Integer, y As Integer, width As Integer, height As Integer, px As Integer, py As Integer)
        ' The phase is read from the fine argument, but every counter below is read and written
        ' through DrawingFine(i).
        If fine.MoveProperty <> 1 And fine.MoveProperty <> 2 Then
            DrawingFine(i).ShotWait += 1
            ' The wait is fixed at 40 in every phase here; unlike Boss3Attack, no LibertyNum field
            ' scales it.
            If DrawingFine(i).ShotWait > 40 Then
                ' Resetting inside the gate means each phase's pattern counters advance once per
                ' fire, not once per call.
                DrawingFine(i).ShotWait = 0
                Select Case fine.MoveProperty
                    Case 3
                        DrawingFine(i).LibertyNum4 += 1
                        ' LibertyNum4 cycles 1 to 11 then 0, so rows y = LibertyNum4·45 - 45 run
                        ' -45 to 450 in steps of 45. The opposite-side rows in phases 4 to 6 use
                        ' ·45, giving 0 to 495.
                        If DrawingFine(i).LibertyNum4 >= 12 Then DrawingFine(i).LibertyNum4 = 0
                        ' x = -width starts the shot one sprite width off the left edge. The
                        ' fourth argument is 1 here and -1 in phase 4, giving opposite horizontal
                        ' directions.
                        AddDrawing(55, -width, DrawingFine(i).LibertyNum4 * 45 - 45, 1, 0, 0, 0, 0, 0)
                        DrawingFine(i).ShotTrunNum += 1
                    Case 4
                        DrawingFine(i).LibertyNum4 += 1
                        If DrawingFine(i).LibertyNum4 >= 12 Then DrawingFine(i).LibertyNum4 = 0
                        ' Phase 4 mirrors phase 3 from x = 640. It uses LibertyNum4 * 45 without
                        ' the -45, so for the same counter value its row is one step lower than
                        ' phase 3's.
                        AddDrawing(54, 640, DrawingFine(i).LibertyNum4 * 45, -1, 0, 0, 0, 0, 0)
                        DrawingFine(i).ShotTrunNum += 1
                    Case 5
                        DrawingFine(i).LibertyNum4 += 1
                        If DrawingFine(i).LibertyNum4 >= 12 Then DrawingFine(i).LibertyNum4 = 0
                        AddDrawing(55, -width, DrawingFine(i).LibertyNum4 * 45 - 45, 1, 0, 0, 0, 0, 0)
                        ' Both rows come from one counter value. With LibertyNum4 = 3, the left
                        ' shot is at y = 90 and the right shot at y = 135, so the two streams
                        ' interleave.
                        AddDrawing(54, 640, DrawingFine(i).LibertyNum4 * 45, -1, 0, 0, 0, 0, 0)
                        DrawingFine(i).ShotTrunNum += 1
                    Case 6
                        DrawingFine(i).LibertyNum4 += 1
                        If DrawingFine(i).LibertyNum4 >= 12 Then DrawingFine(i).LibertyNum4 = 0
                        ' Aimed at the player's position when fired: the boss-to-player offset
                        ' divided by 100.
                        AddDrawing(55, x, y, (px - x) / 100, (py - y) / 100, 0, 0, 0, 0)
                        AddDrawing(54, 640, DrawingFine(i).LibertyNum4 * 45, -1, 0, 0, 0, 0, 0)
                        DrawingFine(i).ShotTrunNum += 1
                    Case 7
                        ' LibertyNum4 carries over from phases that wrap at 12. Entering with 6 or
                        ' more makes the first increment exceed 6 and reset, e.g. 9 becomes 10 and
                        ' then 0.
                        DrawingFine(i).LibertyNum4 += 1
                        ' This phase cycles 0 to 6, giving columns at x = -160 to 800 in steps of
                        ' 160.
                        If DrawingFine(i).LibertyNum4 > 6 Then DrawingFine(i).LibertyNum4 = 0
                        ' In Boss4Attack, LibertyNum3 is used only as this phase's burst counter.
                        DrawingFine(i).LibertyNum3 += 1
                        ' Every tenth fire in this phase bursts the type-55 shots.
                        If DrawingFine(i).LibertyNum3 >= 10 Then
                            DrawingFine(i).LibertyNum3 = 0
                            ' The scan runs before this fire's own type-55 shot is added below, so
                            ' that new shot survives the burst.
                            For cnt = 1 To DrawingNum
                                ' Each live type-55 drawing is switched off and replaced by 10
                                ' type-56 shots with random whole speeds 0 to 9 on each axis.
                                If DrawingOn(cnt) AndAlso Config(ConfigNumber, DrawingConfig(cnt)) = 55 Then
                                    ' The fragments added here are type 56, so the scan never
                                    ' bursts its own output, even when a new fragment lands in a
                                    ' slot ahead of cnt.
                                    DrawingOn(cnt) = False
                                    For o = 1 To 10 Step 1
                                        ' No negative values are drawn, so every fragment's
                                        ' components are 0 or more, and a fragment can get (0, 0)
                                        ' and stay put.
                                        AddDrawing(56, DrawingX(cnt), DrawingY(cnt), Int(Rnd() * 10), Int(Rnd() * 10), 0, 0, 0, 0)
                                    Next
                                End If
                            Next
                        End If
                        ' LibertyNum4 = 3 gives a falling shot in column x = 320 and a leftward
                        ' shot on row y = 320. The horizontal one moves at 2, twice the speed of
                        ' the other lanes in this method.
                        AddDrawing(54, DrawingFine(i).LibertyNum4 * 160 - 160, -height, 0, 1, 0, 0, 0, 0)
                        DrawingFine(i).ShotTrunNum += 1
                        AddDrawing(55, 640, DrawingFine(i).LibertyNum4 * 160 - 160, -2, 0, 0, 0, 0, 0)
                    Case 8
                        DrawingFine(i).LibertyNum4 += 1
                        If DrawingFine(i).LibertyNum4 >= 12 Then DrawingFine(i).LibertyNum4 = 0
                        AddDrawing(55, -width, DrawingFine(i).LibertyNum4 * 45 - 45, 1, 0, 0, 0, 0, 0)
                        ' Dividing by 200 instead of 100 makes this aimed shot half as fast as
                        ' phase 6's for the same offset.
                        AddDrawing(56, x, y, (px - x) / 200, (py - y) / 200, 0, 0, 0, 0)
                        DrawingFine(i).ShotTrunNum += 1
                End Select
            End If
            ' The turn check sits outside the ShotWait gate, so it runs on every call of a
            ' shooting phase.
            If DrawingFine(i).ShotTurnMaxNum <= DrawingFine(i).ShotTrunNum Then
                Boss4Moving(i)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fires every 4th call. One turn counts per fire, however many patterns that fire layers.
    ''' Phases 5 to 10 are centred at a fixed (500, 240), not the boss position.
    ''' </summary>
    Public Sub Boss5Attack(i As Integer, fine As Fine, x As Integer, y As Integer, width As Integer, height As Integer, px As Integer, py As Integer)
        If fine.MoveProperty <> 1 And fine.MoveProperty <> 2 Then
            ' Boss5Attack reads and writes only the fine argument; i is used just to call
            ' Boss5Moving.
            fine.ShotWait += 1
            If fine.ShotWait >= 4 Then
                fine.ShotWait = 0
                Select Case fine.MoveProperty
                    Case 3
                        Boss5AttackOfCycle(fine, x, y)
                    Case 4
                        Boss5AttackOfCycle(fine, x, y)
                        ' Xtype steps by 120 and wraps at 640: 120, 240, 360, 480, 600, then 720 -
                        ' 640 = 80, 200 and so on. Successive passes therefore land on different
                        ' columns.
                        fine.Xtype += 120
                        If fine.Xtype >= 640 Then fine.Xtype -= 640
                        ' The shot starts one sprite height above the top with 0 and 1 in the
                        ' speed slots the ring helpers use, so it falls straight down.
                        AddDrawing(66, fine.Xtype, -height, 0, 0, 0, 0, 1, 0)
                    Case 5
                        Boss5AttackOfCycleOfComplex(fine, 500, 240, 67)
                    Case 6
                        Boss5AttackOfCycleOfComplex(fine, 500, 240, 66)
                        ' The two patterns advance separate counters, Angle and Angle2, so they
                        ' rotate independently within one fire.
                        Boss5AttackOfCycleOfTrue(fine, 500, 240, 67)
                    Case 7
                        ' Phases 7 to 10 all include the aimed curve and add other patterns on
                        ' top. Phase 7 pairs it with the ring around the boss's own position.
                        Boss5AttackOfCycleOfComplexOfB(fine, 500, 240, 66, px, py)
                        Boss5AttackOfCycle(fine, x, y)
                    Case 8
                        Boss5AttackOfCycleOfComplexOfB(fine, 500, 240, 66, px, py)
                    Case 9
                        Boss5AttackOfCycleOfComplexOfB(fine, 500, 240, 66, px, py)
                        Boss5AttackOfCycleOfComplex(fine, 500, 240, 67)
                    Case 10
                        Boss5AttackOfCycleOfComplexOfB(fine, 500, 240, 66, px, py)
                        Boss5AttackOfCycleOfComplex(fine, 500, 240, 67)
                        Boss5AttackOfCycle(fine, x, y)
                End Select
                fine.ShotTrunNum += 1
                ' Checked only on a fire, so the limit is reached after ShotTurnMaxNum fires,
                ' which is four times as many calls.
                If fine.ShotTrunNum >= fine.ShotTurnMaxNum Then
                    Boss5Moving(i)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Ring of radius 40 around the boss. 8-degree steps give 45 fires per revolution, and the
    ''' outward speed is about 40 / 15 ≈ 2.67. The offset is rounded to whole pixels before
    ''' division.
    ''' </summary>
    Private Sub Boss5AttackOfCycle(fine As Fine, x As Integer, y As Integer)
        ' Angle4 is advanced before use, so starting from 0 the first shot is at 8 degrees. It is
        ' never wrapped, which is harmless because cos and sin are periodic.
        fine.Angle4 += 8
        Dim radian As Double = ToRadian(fine.Angle4)
        Dim movex As Integer = 40 * Math.Cos(radian)
        Dim movey As Integer = 40 * Math.Sin(radian)
        ' At Angle4 = 0 the offset is (40, 0), so the shot appears at (x + 40, y) and moves at
        ' about (2.67, 0). The seventh and eighth arguments carry the outward speed.
        AddDrawing(67, x + movex, y + movey, 0, 0, 0, movex / 15, movey / 15, 0)
    End Sub
    ''' <summary>
    ''' Two-circle curve with frequency ratio 2.833333 (≈ 17/6), so the figure nearly closes after
    ''' 2160 degrees, 216 calls. Each shot spawns at 40 times the curve point and moves with the
    ''' curve vector. It uses Angle alone, so layering it with the other patterns doesn't shift
    ''' their phase.
    ''' </summary>
    Private Sub Boss5AttackOfCycleOfComplex(fine As Fine, x As Integer, y As Integer, configNum As Integer)
        ' Unlike the ring, Angle is read before it is advanced, so the first shot uses the
        ' starting value.
        Dim radian As Double = ToRadian(fine.Angle)
        Dim movex As Single = 1.7F * Math.Cos(radian) + 1 * Math.Cos(2.833333F * radian)
        Dim movey As Single = 1.7F * Math.Sin(radian) + 1 * Math.Sin(2.833333F * radian)
        ' At Angle = 0 the point is (2.7, 0), giving a spawn at (x + 108, y) and a speed of (2.7,
        ' 0). Since 1.7 + 1 is the longest the vector can be, a spawn is never more than 108
        ' pixels from the centre.
        AddDrawing(configNum, x + movex * 40, y + movey * 40, 0, 0, 0, movex, movey, 50)
        fine.Angle += 10
    End Sub
    ''' <summary>
    ''' 15-degree steps give 24 shots per revolution. Uses Angle2 so it runs independently of the
    ''' curve patterns.
    ''' </summary>
    Private Sub Boss5AttackOfCycleOfTrue(fine As Fine, x As Integer, y As Integer, configNum As Integer)
        ' At Angle2 = 90 the rounded offset is (0, 40), so the shot spawns at (x, y + 40) and
        ' moves at (0, 2.67).
        Dim radian As Double = ToRadian(fine.Angle2)
        Dim movex As Integer = 40 * Math.Cos(radian)
        Dim movey As Integer = 40 * Math.Sin(radian)
        AddDrawing(configNum, x + movex, y + movey, 0, 0, 0, movex / 15, movey / 15, 0)
        fine.Angle2 += 15
    End Sub
    ''' <summary>
    ''' Ratio 1.4590164 (≈ 89/61). Each shot is aimed from its own spawn point toward the player,
    ''' the offset divided by 200.
    ''' </summary>
    Private Sub Boss5AttackOfCycleOfComplexOfB(fine As Fine, x As Integer, y As Integer, configNum As Integer, px As Integer, py As Integer)
        Dim radian As Double = ToRadian(fine.Angle3)
        ' The radii 22.25 and 15.25 keep the spawn within 37.5 pixels of the centre; at Angle3 = 0
        ' it lies at (x + 37.5, y).
        Dim movex As Single = 22.25 * Math.Cos(radian) + 15.25 * Math.Cos(1.4590164F * radian)
        Dim movey As Single = 22.25 * Math.Sin(radian) + 15.25 * Math.Sin(1.4590164F * radian)
        ' Each speed is measured from the shot's own spawn point. With centre (500, 240), Angle3 =
        ' 0 and the player at (137.5, 240), the speed is (-400 / 200, 0) = (-2, 0).
        AddDrawing(configNum, x + movex, y + movey, 0, 0, 0, (px - (movex + x)) / 200, (py - (movey + y)) / 200, 50)
        ' A 20-degree step turns the second term by about 29.18 degrees per call (1.4590164 × 20).
        fine.Angle3 += 20
    End Sub
    ''' <summary>
    ''' Boss 7 picks its pattern from two keys: the HP band, read from DrawingHP(i), and the phase,
    ''' MoveProperty 3 to 6. Every band ends with the same turn check, which calls Boss7Moving(i).
    ''' Most counters are on fine. A few patterns read Angle, VelocityY and FrameX through
    ''' DrawingFine(i) instead.
    ''' </summary>
    Public Sub Boss7Attack(i As Integer, fine As Fine, x As Integer, y As Integer, width As Integer, height As Integer, px As Integer, py As Integer)
        If fine.MoveProperty <> 1 And fine.MoveProperty <> 2 Then
            ' ShotWait rises by one here and, in every band at or below 1200 HP, by one more
            ' inside the band. So the same "> 4" gate fires every 5th call above 1400 HP but every
            ' 3rd call (2, 4, 6) below.
            fine.ShotWait = fine.ShotWait + 1
            ' HP bands are 200 wide and tested from the top, so the first match wins: above 1600,
            ' 1401 to 1600, and so on down to 200 and below. This method never resets Angle,
            ' Angle2, VelocityX, WaitNum or Stage4BossFlag when the band changes, so a new band
            ' starts from whatever the previous one left.
            Select Case DrawingHP(i)
                ' Bands use strict greater-than, so HP of exactly 1600 falls to the next band.
                Case Is > 1600
                    If fine.ShotWait > 4 Then
                        fine.ShotWait = 0
                        Select Case fine.MoveProperty
                            Case 3
                                ' Speed is the boss-to-player offset over 150, not an offset from
                                ' the random spawn point. The shot therefore travels parallel to
                                ' the boss–player line: a boss at (500, 240) and the player at
                                ' (200, 240) give (-2, 0) from any height.
                                AddDrawing(92, 640, Int(Rnd() * 480), 0, 0, 0, (px - x) / 150, (py - y) / 150, 0)
                            Case 4
                                ' Angle serves as a y coordinate here. Angle = 100 puts one shot
                                ' at (640, 100) heading left and its partner at (0, 380) heading
                                ' right.
                                AddDrawing(93, 640, fine.Angle, 0, 0, 0, -1, 0, 0)
                                AddDrawing(93, 0, 480 - fine.Angle, 0, 0, 0, 1, 0, 0)
                                fine.Angle += 50
                                ' Angle takes 0 to 450 in steps of 50, so the mirrored pair sweeps
                                ' the height from opposite edges.
                                If fine.Angle > 480 Then fine.Angle = 0
                            Case 5
                                ' Angle serves as an x coordinate here, taking 0, 150, 300, 450
                                ' and 600 before 750 exceeds 640 and resets it. That gives five
                                ' columns, each with a shot moving down from y = 0 and one moving
                                ' up from y = 640.
                                AddDrawing(94, fine.Angle, 0, 0, 0, 0, 0, 1, 0)
                                AddDrawing(94, fine.Angle, 640, 0, 0, 0, 0, -1, 0)
                                fine.Angle += 150
                                If fine.Angle > 640 Then fine.Angle = 0
                            Case 6
                                AddDrawing(92, 640, fine.Angle, 0, 0, 0, -1, 0, 0)
                                AddDrawing(92, 0, 480 - fine.Angle, 0, 0, 0, 1, 0, 0)
                                ' Angle runs 0 to 600 in steps of 50 in this phase, so Angle * 3
                                ' spans 0 to 1800. The vertical pair's x stays at or below 640
                                ' only while Angle is 200 or less.
                                AddDrawing(93, fine.Angle * 3, 0, 0, 0, 0, 0, 1, 0)
                                AddDrawing(93, fine.Angle * 3, 640, 0, 0, 0, 0, -1, 0)
                                fine.Angle += 50
                                If fine.Angle > 640 Then fine.Angle = 0
                        End Select
                        fine.ShotTrunNum += 1
                        ' Nothing in Boss7Attack zeroes ShotTrunNum when the limit is reached;
                        ' each band only compares it.
                        If fine.ShotTrunNum >= fine.ShotTurnMaxNum Then
                            Boss7Moving(i)
                            Exit Sub
                        End If
                    End If
                Case Is > 1400
                    If fine.ShotWait > 4 Then
                        fine.ShotWait = 0
                        Select Case fine.MoveProperty
                            Case 3
                                ' Both shots share the divisor Angle + 50. With the boss at (500,
                                ' 240), the player at (200, 240) and Angle at 0, the speed is (-6,
                                ' 0); at Angle 204 it is about (-1.18, 0).
                                AddDrawing(92, 640, Int(Rnd() * 480), 0, 0, 0, (px - x) / (fine.Angle + 50), (py - y) / (fine.Angle + 50), 0)
                                AddDrawing(92, 640, Int(Rnd() * 480), 0, 0, 0, (px - x) / (fine.Angle + 50), (py - y) / (fine.Angle + 50), 0)
                                ' Angle bounces from -17 up to 204 and back in steps of 17, so the
                                ' divisor Angle + 50 stays between 33 and 254. Volleys alternate
                                ' between fast and slow aimed shots.
                                If Not fine.Stage4BossFlag Then
                                    fine.Angle += 17
                                    If fine.Angle > 200 Then
                                        fine.Stage4BossFlag = True
                                    End If
                                Else
                                    fine.Angle -= 17
                                    If fine.Angle < 0 Then
                                        fine.Stage4BossFlag = False
                                    End If
                                End If
                            Case 4
                                Dim radi1 = ToRadian(fine.Angle)
                                ' The angle is taken before Angle advances. The rounded offset has
                                ' length up to 10, so the speeds of offset / 4 reach at most 2.5
                                ' per axis.
                                Dim movex1 As Integer = 10 * Math.Cos(radi1)
                                Dim movey1 As Integer = 10 * Math.Sin(radi1)
                                fine.Angle2 += 3
                                ' Angle2 grows by 3 per fire and is added to Angle, so the spin
                                ' accelerates: steps of 3, 6, 9 and so on degrees.
                                fine.Angle += fine.Angle2
                                ' Both shots leave the side midpoints with the same velocity. Only
                                ' the x offset, not the y offset, is added to the spawn point.
                                AddDrawing(94, 0 + movex1, 240, 0, 0, 0, movex1 / 4, movey1 / 4, 0)
                                AddDrawing(94, 640 + movex1, 240, 0, 0, 0, movex1 / 4, movey1 / 4, 0)
                            Case 5
                                ' A 1-in-10 chance per fire. Here Int(Rnd() * 24) gives 0 to 23,
                                ' while Boss3Attack's type-32 call adds 1 for 1 to 24.
                                If Int(Rnd() * 10) = 0 Then
                                    AddDrawing(32, 0, Int(Rnd() * 24), 0, 0, 0, 0, 0, 0)
                                End If
                                Dim radi1 = ToRadian(fine.Angle)
                                Dim movex2 As Integer = 10 * Math.Cos(radi1)
                                Dim movey2 As Integer = 10 * Math.Sin(radi1)
                                ' Angle2 is not reset on entering this phase. A value of 60 left
                                ' by phase 4 makes the steps 61, 62 and onward rather than 1, 2.
                                fine.Angle2 += 1
                                fine.Angle += fine.Angle2
                                AddDrawing(94, 0 + movex2, 240, 0, 0, 0, movex2 / 4, movey2 / 4, 0)
                            Case 6
                                Dim radi1 = ToRadian(fine.Angle)
                                Dim movex3 As Integer = 10 * Math.Cos(radi1)
                                Dim movey3 As Integer = 10 * Math.Sin(radi1)
                                ' A constant 20-degree step, so 18 fires per full circle.
                                fine.Angle += 20
                                AddDrawing(94, 0 + movex3, 240, 0, 0, 0, movex3 / 4, movey3 / 4, 0)
                                ' The second shot swaps the x and y components, mirroring the
                                ' first across the diagonal.
                                AddDrawing(94, 0 + movex3, 240, 0, 0, 0, movey3 / 4, movex3 / 4, 0)
                        End Select
                        fine.ShotTrunNum += 1
                        If fine.ShotTrunNum >= fine.ShotTurnMaxNum Then
                            Boss7Moving(i)
                            Exit Sub
                        End If
                    End If
                Case Is > 1200
                    fine.ShotWait += 1
                    ' ShotWait is reset only inside the fire branches. In phases 5 and 6 the gate
                    ' therefore stays open between fires, and the turn count below advances on
                    ' those calls too.
                    If fine.ShotWait > 4 Then
                        Select Case fine.MoveProperty
                            Case 3
                                fine.ShotWait = 0
                                Dim radi1 = ToRadian(fine.Angle)
                                Dim movex4 As Integer = 10 * Math.Cos(radi1)
                                Dim movey4 As Integer = 10 * Math.Sin(radi1)
                                If Not fine.Stage4BossFlag Then
                                    fine.Angle += 20
                                    ' Each swing goes 100 degrees forward (5 steps of 20, past
                                    ' 90), then 200 back (past 180), then the anchor moves. The
                                    ' sweep therefore drifts 100 degrees backward per cycle.
                                    If fine.Angle - fine.Angle2 > 90 Then
                                        fine.Stage4BossFlag = True
                                        fine.Angle2 = fine.Angle
                                    End If
                                Else
                                    fine.Angle -= 20
                                    If fine.Angle2 - fine.Angle > 180 Then
                                        fine.Stage4BossFlag = False
                                        fine.Angle2 = fine.Angle
                                    End If
                                End If
                                ' This uses the same two side emitters as the phase 4 pattern
                                ' above 1400 HP, but sweeps them back and forth instead of
                                ' spinning them.
                                AddDrawing(94, 0 + movex4, 240, 0, 0, 0, movex4 / 4, movey4 / 4, 0)
                                AddDrawing(94, 640 + movex4, 240, 0, 0, 0, movex4 / 4, movey4 / 4, 0)
                            Case 4
                                fine.ShotWait = 0
                                ' Overrides ShotTurnMaxNum for this phase on every fire.
                                fine.ShotTurnMaxNum = 500
                                fine.Angle2 += 1
                                Dim radi1 = ToRadian(fine.Angle)
                                Dim movex4 As Integer = 70 * Math.Cos(radi1)
                                Dim movey4 As Integer = 70 * Math.Sin(radi1)
                                fine.Angle += 15
                                ' The type-93 shot spawns on a 70-radius ring around (570, 240),
                                ' but its speed is the boss-to-player offset over 200.
                                AddDrawing(93, 570 + movex4, 240 + movey4, 0, 0, 0, (px - x) / 200, (py - y) / 200, 0)
                                ' The type-92 shot from the same point flies outward at 70 / 30 ≈
                                ' 2.33.
                                AddDrawing(92, 570 + movex4, 240 + movey4, 0, 0, 0, movex4 / 30, movey4 / 30, 0)
                            Case 5
                                ' Bursts come every 26 calls (ShotWait 52). ShotTrunNum still
                                ' advances on each call in between once ShotWait passes 4, so this
                                ' phase's turn count tracks calls, not bursts.
                                If fine.ShotWait > 50 Then
                                    ' Between bursts the gate passes at ShotWait 6 through 52, so
                                    ' 24 of every 26 calls count as turns.
                                    fine.ShotWait = 0
                                    Dim radi1 = ToRadian(fine.Angle2)
                                    ' The burst centre sits on a 240-radius circle around (320,
                                    ' 240) and moves 50 degrees per burst; Angle2 = 0 puts it at
                                    ' (560, 240).
                                    Dim movex4 As Integer = 240 * Math.Cos(radi1)
                                    Dim movey4 As Integer = 240 * Math.Sin(radi1)
                                    ' 0 to 360 in steps of 20 is inclusive, so 19 shots per burst.
                                    For angle1 = 0 To 360 Step 20
                                        ' Angles 0 and 360 round to the same offset, (30, 0), so
                                        ' two of the 19 shots coincide in both position and speed.
                                        Dim movex5 As Integer = 30 * Math.Cos(ToRadian(angle1))
                                        Dim movey5 As Integer = 30 * Math.Sin(ToRadian(angle1))
                                        ' Speed is the 30-pixel offset over 15, which is 2
                                        ' outward.
                                        AddDrawing(95, 320 + movex4 + movex5, 240 + movey4 + movey5, 0, 0, 0, movex5 / 15, movey5 / 15, 0)
                                    Next
                                    fine.Angle2 += 50
                                End If
                            Case 6
                                ' Fires every 6 calls (ShotWait 12).
                                If fine.ShotWait > 10 Then
                                    fine.ShotWait = 0
                                    ' Between fires, ShotWait runs 2, 4, ..., 12, and the outer
                                    ' gate passes at 6, 8, 10 and 12. Each 6-call cycle therefore
                                    ' adds 4 turns, and the limit of 300 is reached after about 75
                                    ' fires.
                                    fine.ShotTurnMaxNum = 300
                                    Dim radi1 = ToRadian(fine.Angle)
                                    Dim movex4 As Integer = 240 * Math.Cos(radi1)
                                    Dim movey4 As Integer = 240 * Math.Sin(radi1)
                                    ' Speed is measured from this shot's spawn point, so it heads
                                    ' for the player: a spawn at (560, 240) and the player at
                                    ' (260, 240) give (-2, 0).
                                    AddDrawing(95, 320 + movex4, 240 + movey4, 0, 0, 0, (px - (320 + movex4)) / 150, (py - (240 + movey4)) / 150, 70)
                                    ' 20-degree steps give 18 fires per circle.
                                    fine.Angle += 20
                                End If
                        End Select
                        fine.ShotTrunNum += 1
                        If fine.ShotTrunNum >= fine.ShotTurnMaxNum Then
                            Boss7Moving(i)
                            Exit Sub
                        End If
                    End If
                ' Phases 3, 5 and 6 of this band add to and rescale boss7list1; phase 4 does not.
                Case Is > 1000
                    fine.ShotWait += 1
                    If fine.ShotWait > 4 Then
                        Select Case fine.MoveProperty
                            Case 3
                                fine.ShotWait = 0
                                ' Angle serves as a y coordinate that wraps at 480: 15, 30, ...,
                                ' 480, then 495 - 480 = 15.
                                fine.Angle += 15
                                If fine.Angle > 480 Then fine.Angle -= 480
                                ' -1 means no drawing was added, so only real indices are listed,
                                ' each once.
                                Dim add As Integer = AddDrawing(95, 640, fine.Angle, 0, 0, 0, (px - x) / 20, (py - y) / 20, 50)
                                If add <> -1 AndAlso boss7list1.IndexOf(add) = -1 Then boss7list1.Add(add)
                                ' This loop doesn't test DrawingOn. It relies on the type check
                                ' alone, so any listed slot still configured as 95 is slowed.
                                For i1 = 0 To boss7list1.Count - 1
                                    If Config(ConfigNumber, DrawingConfig(boss7list1(i1))) = 95 Then
                                        ' Listed 95 shots lose 5% speed per fire, roughly half
                                        ' after 14 fires (1.05^14 ≈ 1.98).
                                        DrawingFine(boss7list1(i1)).Movex /= 1.05
                                        DrawingFine(boss7list1(i1)).Movey /= 1.05
                                    End If
                                Next
                                Dim radi1 = ToRadian(fine.Angle2)
                                ' A second emitter on a 70-radius ring around (630, 240) throws
                                ' type-94 shots outward at 70 / 15 ≈ 4.67. Its 10-degree steps
                                ' give 36 fires per circle.
                                Dim movex4 As Integer = 70 * Math.Cos(radi1)
                                Dim movey4 As Integer = 70 * Math.Sin(radi1)
                                fine.Angle2 += 10
                                AddDrawing(94, 630 + movex4, 240 + movey4, 0, 0, 0, movex4 / 15, movey4 / 15, 20)
                                ' ShotTrunNum is only incremented after the Select, so "+ 1"
                                ' catches the last turn of this phase. The listed 95 shots are
                                ' then all sent off at (3, 0).
                                If fine.ShotTrunNum + 1 >= fine.ShotTurnMaxNum Then
                                    For i1 = 0 To boss7list1.Count - 1
                                        If Config(ConfigNumber, DrawingConfig(boss7list1(i1))) = 95 Then
                                            With DrawingFine(boss7list1(i1))
                                                ' Every listed 95 shot, from any phase, ends moving
                                                ' right at 3 with no vertical speed.
                                                .Movex = 3
                                                .Movey = 0
                                            End With
                                        End If
                                    Next
                                End If
                            Case 4
                                fine.ShotWait = 0
                                ' Angle2 is the radius and grows by 1 per fire, so spawn points
                                ' spiral outward while each shot moves inward. Angle2 = 30 and
                                ' Angle = 90 give a spawn at (320, 270) moving at about (0,
                                ' -0.67).
                                Dim radius = fine.Angle2
                                Dim movex4 As Integer = radius * Math.Cos(ToRadian(fine.Angle))
                                Dim movey4 As Integer = radius * Math.Sin(ToRadian(fine.Angle))
                                Dim movex5 As Integer = 10 * Math.Cos(ToRadian(fine.Angle))
                                Dim movey5 As Integer = 10 * Math.Sin(ToRadian(fine.Angle))
                                fine.Angle += 15
                                fine.Angle2 += 1
                                AddDrawing(95, 320 + movex4, 240 + movey4, 0, 0, 0, -(movex5 / 15), -(movey5 / 15), 50)
                            Case 5
                                fine.ShotWait = 0
                                Dim radi1 = ToRadian(fine.Angle)
                                Dim movex4 As Integer = 10 * Math.Cos(radi1)
                                Dim movey4 As Integer = 10 * Math.Sin(radi1)
                                ' The 96 shot starts at the full inward offset (up to 10) and
                                ' slows by 1.1 per fire. The 95 shot starts at 1/15 of it and
                                ' speeds up by 1.1 per fire, about 2.6 times after 10.
                                Dim add As Integer = AddDrawing(96, 320 + movex4, 240 + movey4, 0, 0, 0, 0 - movex4, 0 - movey4, 30)
                                Dim add2 As Integer = AddDrawing(95, 320 + movex4, 240 + movey4, 0, 0, 0, -(movex4 / 15), -(movey4 / 15), 30)
                                If add <> -1 Then
                                    ' IndexOf keeps each index in the list once, so a reused slot
                                    ' is not scaled twice per fire.
                                    If boss7list1.IndexOf(add) = -1 Then
                                        boss7list1.Add(add)
                                    End If
                                End If
                                If add2 <> -1 Then
                                    If boss7list1.IndexOf(add2) = -1 Then
                                        boss7list1.Add(add2)
                                    End If
                                End If
                                ' This loop skips drawings that are off. After 10 fires a type-96
                                ' shot is down to 1 / 1.1^10 ≈ 0.39 of its start, so a speed of 10
                                ' becomes about 3.9.
                                For i1 = 0 To boss7list1.Count - 1
                                    Dim num As Integer = boss7list1(i1)
                                    Dim configNum As Integer = Config(ConfigNumber, DrawingConfig(num))
                                    If DrawingOn(num) Then
                                        If configNum = 95 Then
                                            DrawingFine(num).Movex *= 1.1
                                            DrawingFine(num).Movey *= 1.1
                                        ElseIf configNum = 96 Then
                                            DrawingFine(num).Movex /= 1.1
                                            DrawingFine(num).Movey /= 1.1
                                        End If
                                    End If
                                Next
                                fine.Angle += 15
                                ' The release sets every listed 95 or 96 shot to (3, 0) without
                                ' checking DrawingOn.
                                If fine.ShotTrunNum + 1 >= fine.ShotTurnMaxNum Then
                                    For i1 = 0 To boss7list1.Count - 1
                                        If Config(ConfigNumber, DrawingConfig(boss7list1(i1))) = 95 Or Config(ConfigNumber, DrawingConfig(boss7list1(i1))) = 96 Then
                                            With DrawingFine(boss7list1(i1))
                                                .Movex = 3
                                                .Movey = 0
                                            End With
                                        End If
                                    Next
                                End If
                            Case 6
                                fine.ShotWait = 0
                                fine.Angle2 += 1
                                ' The limit is set to 500 on every fire, replacing any earlier
                                ' value.
                                fine.ShotTurnMaxNum = 500
                                Dim radi1 = ToRadian(fine.Angle)
                                Dim movex4 As Integer = 10 * Math.Cos(radi1)
                                Dim movey4 As Integer = 10 * Math.Sin(radi1)
                                fine.Angle += 15
                                ' Type 96 starts on a 10-radius ring around the centre and drifts
                                ' out at a twentieth of the offset, at most 0.5.
                                Dim add As Integer = AddDrawing(96, 320 + movex4, 240 + movey4, 0, 0, 0, movex4 / 20, movey4 / 20, 50)
                                If add <> -1 Then
                                    If boss7list1.IndexOf(add) = -1 Then
                                        boss7list1.Add(add)
                                    End If
                                End If
                                ' Type 95 starts near the right edge. Its horizontal speed is a
                                ' fifth of the offset, up to 2, and its vertical speed is a fixed
                                ' 0.1.
                                add = AddDrawing(95, 630 + movex4, 240 + movey4, 0, 0, 0, movex4 / 5, 0.1, 50)
                                If add <> -1 Then
                                    If boss7list1.IndexOf(add) = -1 Then
                                        boss7list1.Add(add)
                                    End If
                                End If
                                For i1 = 0 To boss7list1.Count - 1
                                    Dim num As Integer = boss7list1(i1)
                                    If DrawingOn(num) Then
                                        ' Angle2 runs 1 to 80. Up to 40 the listed shots stretch
                                        ' vertically, above it horizontally, and at 80 the cycle
                                        ' restarts.
                                        If fine.Angle2 <= 40 Then
                                            DrawingFine(num).Movey *= 1.05
                                        Else
                                            DrawingFine(num).Movex *= 1.05
                                            ' The reset runs inside the loop. On the pass where
                                            ' Angle2 reaches 80, entries after the first live one
                                            ' see 0 and stretch vertically instead. If no listed
                                            ' drawing is live, Angle2 keeps rising until a later
                                            ' pass finds one.
                                            If fine.Angle2 >= 80 Then fine.Angle2 = 0
                                        End If
                                    End If
                                Next
                                If fine.ShotTrunNum + 1 >= fine.ShotTurnMaxNum Then
                                    For i1 = 0 To boss7list1.Count - 1
                                        If Config(ConfigNumber, DrawingConfig(boss7list1(i1))) = 95 Or Config(ConfigNumber, DrawingConfig(boss7list1(i1))) = 96 Then
                                            With DrawingFine(boss7list1(i1))
                                                .Movex = 3
                                                .Movey = 0
                                            End With
                                        End If
                                    Next
                                End If
                        End Select
                        fine.ShotTrunNum += 1
                        If fine.ShotTrunNum >= fine.ShotTurnMaxNum Then
                            Boss7Moving(i)
                            Exit Sub
                        End If
                    End If
                Case Is > 800
                    fine.ShotWait += 1
                    ' Phase 3 of this band never resets ShotWait, so once the count passes 4 the
                    ' gate stays open and phase 3 runs on every call. Phases 4 and 5 reset it and
                    ' fire every 3rd call.
                    If fine.ShotWait > 4 Then
                        Select Case fine.MoveProperty
                            Case 3
                                Dim radi1 = ToRadian(DrawingFine(i).Angle)
                                ' The 1.6666666 ratio (≈ 5/3) gives the rose-like curve reused by
                                ' several patterns below.
                                Dim movex As Single = 1 * Math.Cos(radi1) + 2 * Math.Cos(1.6666666F * radi1)
                                Dim movey As Single = 1 * Math.Sin(radi1) + 2 * Math.Sin(1.6666666F * radi1)
                                ' The curve is scaled by 60 around (400, 240). At Angle 0 the
                                ' point is (3, 0), so the shot spawns at (580, 240) with a speed
                                ' of (3, 0).
                                AddDrawing(94, 400 + movex * 60, 240 + movey * 60, 0, 0, 0, movex, movey, 50)
                                ' Fires 401 aimed shots, then pauses 200 calls while Angle4 counts
                                ' back to 0.
                                If fine.Angle3 > 400 Then
                                    fine.Angle4 = 200
                                    fine.Angle3 = 0
                                End If
                                If fine.Angle4 > 0 Then
                                    fine.Angle4 -= 1
                                End If
                                If fine.Angle4 = 0 Then
                                    fine.Angle3 += 1
                                    ' Even shots aim at the player's position mirrored about y =
                                    ' 240 (480 - py); odd shots aim at the player.
                                    If fine.Angle3 Mod 2 = 0 Then
                                        ' With the shot at y = Angle2 = 240 and the player at y =
                                        ' 100, the even shot's vertical speed is (380 - 240) / 300
                                        ' ≈ 0.47. The odd shot's is (100 - 240) / 300 ≈ -0.47.
                                        AddDrawing(95, 640, fine.Angle2, 0, 0, 0, (px - 640) / 300, (480 - py - fine.Angle2) / 300, 0)
                                    Else
                                        AddDrawing(95, 640, fine.Angle2, 0, 0, 0, (px - 640) / 300, (py - fine.Angle2) / 300, 0)
                                    End If
                                End If
                                fine.Angle += 10
                                ' Angle2 bounces between -10 and 490 in steps of 10, sweeping the
                                ' spawn height along the right edge.
                                If Not fine.Stage4BossFlag Then
                                    fine.Angle2 += 10
                                    If fine.Angle2 > 480 Then
                                        fine.Stage4BossFlag = True
                                    End If
                                Else
                                    fine.Angle2 -= 10
                                    If fine.Angle2 < 0 Then
                                        fine.Stage4BossFlag = False
                                    End If
                                End If
                            Case 4
                                fine.ShotWait = 0
                                Dim radi1 = ToRadian(DrawingFine(i).Angle)
                                Dim movex As Single = 1 * Math.Cos(radi1) + 2 * Math.Cos(1.6666666F * radi1)
                                Dim movey As Single = 1 * Math.Sin(radi1) + 2 * Math.Sin(1.6666666F * radi1)
                                ' Same curve and centre as phase 3, but type 96 moving at five
                                ' times the curve vector, up to 15.
                                AddDrawing(96, 400 + movex * 60, 240 + movey * 60, 0, 0, 0, movex * 5, movey * 5, 50)
                                fine.Angle += 15
                                ' Another spiral: Angle2 is the radius, growing by 1 per fire, and
                                ' Angle3 is the direction, stepping 15 degrees. Shots move inward
                                ' at up to 10 / 15.
                                Dim radius = fine.Angle2
                                fine.Angle2 += 1
                                Dim movex2 As Integer = radius * Math.Cos(ToRadian(fine.Angle3))
                                Dim movey2 As Integer = radius * Math.Sin(ToRadian(fine.Angle3))
                                Dim movex4 As Integer = 10 * Math.Cos(ToRadian(fine.Angle3))
                                Dim movey4 As Integer = 10 * Math.Sin(ToRadian(fine.Angle3))
                                fine.Angle3 += 15
                                AddDrawing(95, 320 + movex2, 240 + movey2, 0, 0, 0, -(movex4 / 15), -(movey4 / 15), 50)
                            Case 5
                                fine.ShotTurnMaxNum = 900
                                fine.Angle2 += 1
                                Dim radi2 = ToRadian(fine.Angle2)
                                ' The spawn centre circles (320, 240) at radius 240, one degree
                                ' per fire, so a full lap takes 360 fires. The curve point is
                                ' added unscaled and moves the spawn by at most 3 pixels.
                                Dim movex2 As Integer = 240 * Math.Cos(radi2)
                                Dim movey2 As Integer = 240 * Math.Sin(radi2)
                                fine.ShotWait = 0
                                Dim radi1 = ToRadian(DrawingFine(i).Angle)
                                Dim movex As Single = 1 * Math.Cos(radi1) + 2 * Math.Cos(1.6666666F * radi1)
                                Dim movey As Single = 1 * Math.Sin(radi1) + 2 * Math.Sin(1.6666666F * radi1)
                                AddDrawing(96, 320 + movex2 + movex, 240 + movey2 + movey, 0, 0, 0, movex, movey, 50)
                                fine.Angle += 15
                            Case 6
                                ' Fires every 7 calls (ShotWait 14). The flip loop below runs on
                                ' calls that pass the outer gate, whether or not this fired.
                                If fine.ShotWait > 12 Then
                                    fine.ShotWait = 0
                                    fine.ShotTurnMaxNum = 900
                                    Dim radi1 = ToRadian(fine.Angle)
                                    Dim movex As Integer = 10 * Math.Cos(radi1)
                                    Dim movey As Integer = 10 * Math.Sin(radi1)
                                    ' The shot spawns on a 10-radius ring around the centre and
                                    ' moves outward at a fifth of the offset, at most 2.
                                    Dim add As Integer = AddDrawing(96, 320 + movex, 240 + movey, 0, 0, 0, movex / 5, movey / 5, 50)
                                    fine.Angle += 10
                                    If add <> -1 Then
                                        If boss7list1.IndexOf(add) = -1 Then
                                            boss7list1.Add(add)
                                        End If
                                    End If
                                End If
                                ' The loop flips every live listed drawing whatever its type,
                                ' including ones added by other bands and phases. Each drawing
                                ' uses its own LibertyNum1 and LibertyNum2.
                                For i1 = 0 To boss7list1.Count - 1
                                    Dim num As Integer = boss7list1(i1)
                                    With DrawingFine(num)
                                        If DrawingOn(num) Then
                                            .LibertyNum1 += 1
                                            ' The interval between vertical flips grows by 10 each
                                            ' time. If both counters start at 0, flips come after
                                            ' 1, 11, 21, 31 loop passes.
                                            If .LibertyNum1 >= .LibertyNum2 Then
                                                .LibertyNum2 = .LibertyNum1 + 10
                                                .LibertyNum1 = 0
                                                .Movey = -.Movey
                                            End If
                                        End If
                                    End With
                                Next
                        End Select
                        fine.ShotTrunNum += 1
                        If fine.ShotTrunNum >= fine.ShotTurnMaxNum Then
                            Boss7Moving(i)
                            Exit Sub
                        End If
                    End If
                Case Is > 600
                    fine.ShotWait += 1
                    If fine.ShotWait > 4 Then
                        Select Case fine.MoveProperty
                            Case 3
                                ' With two increments per call, ShotWait goes 2, 4, 6, 8, 10, so
                                ' there is a shot every 5th call. The outer gate also passes at 6
                                ' and 8, adding turns between shots.
                                If fine.ShotWait > 8 Then
                                    fine.ShotWait = 0
                                    ' Walks a point clockwise round the edge: right 130, down 60,
                                    ' left 130, up 60. WaitNum 0 to 3 is the current leg.
                                    Select Case fine.WaitNum
                                        Case 0 'right
                                            ' Starting from VelocityX = 0, the top leg visits 130,
                                            ' 260, 390 and 520, then reaches 650, which is clamped
                                            ' to 640.
                                            fine.VelocityX += 130
                                            ' FrameX and FrameY double as the shot's speed and
                                            ' point inward from the current edge.
                                            fine.FrameX = 0
                                            fine.FrameY = 1
                                            If fine.VelocityX >= 640 Then
                                                fine.WaitNum = 1
                                                ' Keeps the overshooting x before clamping to 640,
                                                ' so the down leg runs along the edge and the left
                                                ' leg can resume from the overshoot.
                                                fine.sosu1 = fine.VelocityX
                                                fine.VelocityX = 640
                                            End If
                                        Case 1 'down
                                            ' Starting at y = 0, the down leg takes 8 steps to
                                            ' reach 480.
                                            fine.VelocityY += 60
                                            fine.FrameX = -1
                                            fine.FrameY = 0
                                            If fine.VelocityY >= 480 Then
                                                fine.WaitNum = 2
                                                ' The saved overshoot (650 after 520 + 130) is
                                                ' restored so the left leg lands on 520, 390, 260,
                                                ' 130, 0, the same columns as the top leg.
                                                fine.VelocityX = fine.sosu1
                                            End If
                                        Case 2 'left
                                            fine.VelocityX -= 130
                                            fine.FrameX = 0
                                            fine.FrameY = -1
                                            If fine.VelocityX <= 0 Then
                                                fine.WaitNum = 3
                                                ' From the saved 650, the left leg ends exactly at 0
                                                ' after five steps. The clamp matters when the walk
                                                ' started from some other x.
                                                fine.VelocityX = 0
                                            End If
                                        Case 3
                                            fine.VelocityY -= 60
                                            fine.FrameX = 1
                                            fine.FrameY = 0
                                            If fine.VelocityY <= 0 Then
                                                fine.WaitNum = 0
                                                ' Counts completed laps.
                                                fine.sosu2 += 1
                                            End If
                                    End Select
                                    AddDrawing(96, fine.VelocityX, fine.VelocityY, 0, 0, 0, fine.FrameX, fine.FrameY, 100)
                                    ' The turn count is zeroed on every shot, so this phase ends
                                    ' only when sosu2 reaches 4 laps and forces ShotTrunNum to the
                                    ' maximum.
                                    fine.ShotTrunNum = 0
                                    If fine.sosu2 >= 4 Then fine.ShotTrunNum = fine.ShotTurnMaxNum
                                End If
                            Case 4
                                ' Resetting WaitNum makes the next border walk start on the top
                                ' leg.
                                fine.WaitNum = 0
                                ' Phases 4 and 5 never reset ShotWait, so once the gate opens they
                                ' fire on every call.
                                fine.ShotTurnMaxNum = 300
                                ' Stage4BossFlag here only marks that a heading was picked, but
                                ' other bands use it as a direction toggle. If it arrives True,
                                ' the old FrameX and FrameY are used until the first redirect.
                                If Not fine.Stage4BossFlag Then
                                    ' Each component is -6, -3, 0, 3 or 6, so the emitter may also
                                    ' stand still.
                                    fine.FrameX = (Int(Rnd() * 5) - 2) * 3
                                    fine.FrameY = (Int(Rnd() * 5) - 2) * 3
                                    fine.Stage4BossFlag = True
                                End If
                                ' A step is applied only if it keeps the emitter within 0 to 640
                                ' horizontally and 0 to 480 vertically. Otherwise that axis stays
                                ' put.
                                If fine.VelocityX + fine.FrameX >= 0 And fine.VelocityX + fine.FrameX <= 640 Then
                                    ' VelocityX and VelocityY are the same fields the border walk
                                    ' moves, so the emitter starts where that walk left it. If
                                    ' phase 3 finished its laps, that is (0, 0), after its last up
                                    ' leg.
                                    fine.VelocityX += fine.FrameX
                                End If
                                If fine.VelocityY + fine.FrameY >= 0 And fine.VelocityY + fine.FrameY <= 480 Then
                                    fine.VelocityY += fine.FrameY
                                End If
                                ' Aimed from the emitter's own position, at a hundredth of the
                                ' offset.
                                AddDrawing(97, fine.VelocityX, fine.VelocityY, 0, 0, 0, (px - fine.VelocityX) / 100, (py - fine.VelocityY) / 100, 70)
                                fine.Angle3 += 1
                                ' A new random heading every 20 fires.
                                If fine.Angle3 >= 20 Then
                                    fine.Angle3 = 0
                                    fine.FrameX = (Int(Rnd() * 5) - 2) * 3
                                    fine.FrameY = (Int(Rnd() * 5) - 2) * 3
                                End If
                            ' Phase 5 is phase 4 with slower aimed shots, the offset over 200,
                            ' plus an extra right-edge shot every 5th fire.
                            Case 5
                                fine.WaitNum = 0
                                fine.ShotTurnMaxNum = 300
                                If Not fine.Stage4BossFlag Then
                                    fine.FrameX = (Int(Rnd() * 5) - 2) * 3
                                    fine.FrameY = (Int(Rnd() * 5) - 2) * 3
                                    fine.Stage4BossFlag = True
                                End If
                                If fine.VelocityX + fine.FrameX >= 0 And fine.VelocityX + fine.FrameX <= 640 Then
                                    fine.VelocityX += fine.FrameX
                                End If
                                If fine.VelocityY + fine.FrameY >= 0 And fine.VelocityY + fine.FrameY <= 480 Then
                                    fine.VelocityY += fine.FrameY
                                End If
                                AddDrawing(97, fine.VelocityX, fine.VelocityY, 0, 0, 0, (px - fine.VelocityX) / 200, (py - fine.VelocityY) / 200, 70)
                                fine.Angle4 += 1
                                ' Adds one aimed shot from a random height every 5th fire.
                                If fine.Angle4 >= 5 Then
                                    fine.Angle4 = 0
                                    ' Speed uses the boss-to-player offset, not the spawn height,
                                    ' as in the other right-edge shots.
                                    AddDrawing(92, 640, Int(Rnd() * 480), 0, 0, 0, (px - x) / 150, (py - y) / 150, 30)
                                End If
                                fine.Angle3 += 1
                                If fine.Angle3 >= 20 Then
                                    fine.Angle3 = 0
                                    fine.FrameX = (Int(Rnd() * 5) - 2) * 3
                                    fine.FrameY = (Int(Rnd() * 5) - 2) * 3
                                End If
                            Case 6
                                If fine.ShotWait > 8 Then
                                    fine.ShotWait = 0
                                    ' ang runs -20 to 20, tracing a parabola: x = 320 + 15·ang, y
                                    ' = ang². Angle 0 gives (20, 400), Angle 20 gives (320, 0).
                                    Dim ang = fine.Angle - 20
                                    Dim movex As Integer = ang ^ 2
                                    fine.Angle += 1
                                    ' Angle runs 0 to 40, giving 41 positions before the parabola
                                    ' repeats.
                                    If fine.Angle > 40 Then fine.Angle = 0
                                    ' Aimed from the spawn point at the player over 200. For
                                    ' example, Angle 10 gives ang = -10 and a spawn at (170, 100).
                                    AddDrawing(96, 320 + ang * 15, movex, 0, 0, 0, (px - (320 + ang * 15)) / 200, (py - movex) / 200, 0)
                                End If
                        End Select
                        fine.ShotTrunNum += 1
                        If fine.ShotTrunNum >= fine.ShotTurnMaxNum Then
                            Boss7Moving(i)
                            Exit Sub
                        End If
                    End If
                Case Is > 400
                    fine.ShotWait += 1
                    ' This band's outer gate is > 2. With two increments per call it opens at
                    ' ShotWait 4, one call sooner than in the bands above.
                    If fine.ShotWait > 2 Then
                        Select Case fine.MoveProperty
                            Case 3
                                ' Same border walk as the band above, but FrameX and FrameY are
                                ' not touched. Each shot is aimed at the player from its own spawn
                                ' point over 200.
                                If fine.ShotWait > 8 Then
                                    fine.ShotWait = 0
                                    Select Case fine.WaitNum
                                        Case 0
                                            fine.VelocityX += 130
                                            If fine.VelocityX >= 640 Then
                                                fine.WaitNum = 1
                                                fine.sosu1 = fine.VelocityX
                                                fine.VelocityX = 640
                                            End If
                                        Case 1
                                            fine.VelocityY += 60
                                            If fine.VelocityY >= 480 Then
                                                fine.WaitNum = 2
                                                fine.VelocityX = fine.sosu1
                                            End If
                                        Case 2
                                            fine.VelocityX -= 130
                                            If fine.VelocityX <= 0 Then
                                                fine.WaitNum = 3
                                                fine.VelocityX = 0
                                            End If
                                        Case 3
                                            fine.VelocityY -= 60
                                            If fine.VelocityY <= 0 Then
                                                fine.WaitNum = 0
                                                fine.sosu2 += 1
                                            End If
                                    End Select
                                    AddDrawing(96, fine.VelocityX, fine.VelocityY, 0, 0, 0, (px - fine.VelocityX) / 200, (py - fine.VelocityY) / 200, 100)
                                    fine.ShotTrunNum = 0
                                    ' This method never resets sosu2, so laps counted in the band
                                    ' above still count here. If sosu2 already holds 4, this phase
                                    ' ends on its first shot.
                                    If fine.sosu2 >= 4 Then fine.ShotTrunNum = fine.ShotTurnMaxNum
                                End If
                            Case 4
                                ' Fires every 3 calls (ShotWait 6).
                                If fine.ShotWait > 5 Then
                                    fine.ShotWait = 0
                                    fine.ShotTurnMaxNum = 540
                                    AddDrawing(92, 640, Int(Rnd() * 480), 0, 0, 0, (px - x) / 250, (py - y) / 250, 0)
                                    ' Scales every live type-92 drawing, not only ones fired in
                                    ' this phase.
                                    For i1 = 0 To DrawingNum
                                        If DrawingOn(i1) Then
                                            If Config(ConfigNumber, DrawingConfig(i1)) = 92 Then
                                                DrawingFine(i1).Movex *= 1.01
                                                DrawingFine(i1).Movey *= 1.01
                                            End If
                                        End If
                                    Next
                                    fine.Angle2 += 1
                                    Dim radi2 = ToRadian(fine.Angle2)
                                    Dim movex2 As Integer = 240 * Math.Cos(radi2)
                                    Dim movey2 As Integer = 240 * Math.Sin(radi2)
                                    Dim radi1 = ToRadian(DrawingFine(i).Angle)
                                    Dim movex As Single = 1 * Math.Cos(radi1) + 2 * Math.Cos(1.6666666F * radi1)
                                    Dim movey As Single = 1 * Math.Sin(radi1) + 2 * Math.Sin(1.6666666F * radi1)
                                    ' Same moving-centre curve as phase 5 of the band above, but
                                    ' type 94, and it runs only on fires.
                                    AddDrawing(94, 320 + movex2 + movex, 240 + movey2 + movey, 0, 0, 0, movex, movey, 50)
                                    fine.Angle += 15
                                End If
                            Case 5
                                ' Fires every 2 calls (ShotWait 4).
                                If fine.ShotWait > 3 Then
                                    fine.ShotWait = 0
                                    AddDrawing(92, 640, Int(Rnd() * 480), 0, 0, 0, (px - x) / 150, (py - y) / 150, 0)
                                    AddDrawing(93, 640, Int(Rnd() * 480), 0, 0, 0, (px - x) / 150, (py - y) / 150, 0)
                                    ' Type 92 shots slow and type 93 shots speed up by 1% per
                                    ' fire. After 50 fires that is about 0.61 and 1.64 times their
                                    ' starting speed.
                                    For i1 = 0 To DrawingNum
                                        If DrawingOn(i1) Then
                                            Select Case Config(ConfigNumber, DrawingConfig(i1))
                                                Case 92
                                                    DrawingFine(i1).Movex /= 1.01
                                                    DrawingFine(i1).Movey /= 1.01
                                                Case 93
                                                    DrawingFine(i1).Movex *= 1.01
                                                    DrawingFine(i1).Movey *= 1.01
                                            End Select
                                        End If
                                    Next
                                End If
                            Case 6
                                If fine.ShotWait > 50 Then
                                    fine.ShotWait = 0
                                    ' This runs once per 26 calls, while the lines below add 25
                                    ' turns in the same span, so the turn count gains only 5 per
                                    ' burst. The phase lasts about five times longer than
                                    ' ShotTurnMaxNum suggests.
                                    fine.ShotTrunNum -= 20
                                    ' From 0, the columns go 140, 280, 420, 560, then 700 wraps to
                                    ' 60, then 200, 340, 480, 620, then 760 wraps to 120.
                                    fine.VelocityX += 140
                                    ' Columns step by 140 and wrap past 640. The second shot
                                    ' mirrors the column from the right.
                                    If fine.VelocityX > 640 Then
                                        fine.VelocityX -= 640
                                    End If
                                    ' Rises from the bottom edge at speed 1 in the chosen column.
                                    AddDrawing(95, fine.VelocityX, 480, 0, 0, 0, 0, -1, 50)
                                    ' Starts at the top in the mirrored column and is aimed from
                                    ' there, so its vertical speed is simply py / 200.
                                    AddDrawing(96, 640 - fine.VelocityX, 0, 0, 0, 0, (px - (640 - fine.VelocityX)) / 200, py / 200, 0)
                                End If
                        End Select
                        fine.ShotTrunNum += 1
                        If fine.ShotTrunNum >= fine.ShotTurnMaxNum Then
                            Boss7Moving(i)
                            Exit Sub
                        End If
                    End If
                Case Is > 200
                    fine.ShotWait += 1
                    ' This band has no ShotWait gate, so ShotTrunNum advances on every call.
                    Select Case fine.MoveProperty
                        Case 3
                            If fine.ShotWait > 2 Then
                                fine.ShotWait = 0
                                ' The limit is set to 720 on every fire of this phase.
                                fine.ShotTurnMaxNum = 720
                                DrawingFine(i).VelocityY += 120
                                ' y cycles 120, 240, 360, 480. Each wrap adds 0.04 to the pair's
                                ' horizontal speed.
                                If DrawingFine(i).VelocityY > 480 Then
                                    DrawingFine(i).VelocityY -= 480
                                    ' FrameX is shared with the border walk and the random
                                    ' headings of the bands above, so the pair's base speed starts
                                    ' from whatever FrameX holds. A value of 1 left by an up leg
                                    ' makes it 2 before any wrap.
                                    DrawingFine(i).FrameX += 0.04
                                End If
                                AddDrawing(95, 0, DrawingFine(i).VelocityY, 0, 0, 0, 1 + DrawingFine(i).FrameX, 0.5, 0)
                                AddDrawing(95, 0, DrawingFine(i).VelocityY, 0, 0, 0, 1 + DrawingFine(i).FrameX, -0.5, 0)
                            End If
                        Case 4
                            If fine.ShotWait > 8 Then
                                fine.ShotWait = 0
                                Select Case fine.WaitNum
                                    Case 0
                                        fine.VelocityX += 130
                                        If fine.VelocityX >= 640 Then
                                            fine.WaitNum = 1
                                            fine.sosu1 = fine.VelocityX
                                            fine.VelocityX = 640
                                        End If
                                    Case 1
                                        fine.VelocityY += 60
                                        If fine.VelocityY >= 480 Then
                                            fine.WaitNum = 2
                                            fine.VelocityX = fine.sosu1
                                        End If
                                    Case 2
                                        fine.VelocityX -= 130
                                        If fine.VelocityX <= 0 Then
                                            fine.WaitNum = 3
                                            fine.VelocityX = 0
                                        End If
                                    Case 3
                                        fine.VelocityY -= 60
                                        If fine.VelocityY <= 0 Then
                                            fine.WaitNum = 0
                                            fine.sosu2 += 1
                                        End If
                                End Select
                                AddDrawing(96, fine.VelocityX, fine.VelocityY, 0, 0, 0, (px - fine.VelocityX) / 200, (py - fine.VelocityY) / 200, 100)
                                fine.ShotTrunNum = 0
                                ' This band needs 6 laps instead of 4.
                                If fine.sosu2 >= 6 Then fine.ShotTrunNum = fine.ShotTurnMaxNum

                                ' A second stream from (550, 320) follows the five-thirds curve at
                                ' scale 10, with the curve vector as its speed.
                                Dim radi1 = ToRadian(fine.Angle)
                                fine.Angle += 15
                                Dim movex As Single = 1 * Math.Cos(radi1) + 2 * Math.Cos(1.6666666F * radi1)
                                Dim movey As Single = 1 * Math.Sin(radi1) + 2 * Math.Sin(1.6666666F * radi1)
                                AddDrawing(95, 550 + movex * 10, 320 + movey * 10, 0, 0, 0, movex, movey, 0)
                            End If
                        Case 5
                            ' Phase 5 fires on every call and zeroes ShotWait each time.
                            fine.ShotWait = 0
                            fine.ShotTurnMaxNum = 900
                            Dim radi1 = ToRadian(fine.Angle)
                            Dim radi2 = ToRadian(fine.Angle2)
                            fine.Angle += 15
                            fine.Angle2 += 30
                            Dim movex As Single = 1 * Math.Cos(radi1) + 2 * Math.Cos(1.6666666F * radi1)
                            Dim movey As Single = 1 * Math.Sin(radi1) + 2 * Math.Sin(1.6666666F * radi1)
                            ' The * 120 binds only to the second term, so movex2 = cos +
                            ' 240·cos(1.67·angle). At Angle2 = 0 it is 241, and with Angle = 0 the
                            ' shot spawns at x = 30 + 241 + 320 = 591.
                            Dim movex2 As Single = 1 * Math.Cos(radi2) + 2 * Math.Cos(1.6666666F * radi2) * 120
                            Dim movey2 As Single = 1 * Math.Sin(radi2) + 2 * Math.Sin(1.6666666F * radi2) * 120
                            AddDrawing(95, movex * 10 + movex2 + 320, movey * 10 + movey2 + 240, 0, 0, 0, movex, movey, 50)
                        Case 6
                            ' Phase 6 fires on every call and sets the limit to 900 each time.
                            fine.ShotTurnMaxNum = 900
                            Dim radi1 = ToRadian(fine.Angle)
                            Dim radi2 = ToRadian(fine.Angle2)
                            Dim radi3 = ToRadian(fine.Angle3)
                            ' The three circles, of radius 150, 50 and 10, add together, so the
                            ' spawn lies at most 210 pixels from (320, 240).
                            Dim movex As Single = 150 * Math.Cos(radi1)
                            Dim movex2 As Single = 50 * Math.Cos(radi2)
                            Dim movex3 As Single = 10 * Math.Cos(radi3)
                            Dim movey As Single = 150 * Math.Sin(radi1)
                            Dim movey2 As Single = 50 * Math.Sin(radi2)
                            Dim movey3 As Single = 10 * Math.Sin(radi3)
                            Dim myx = movex + movex2 + movex3
                            Dim myy = movey + movey2 + movey3
                            ' The speed points back toward the centre: an offset of (210, 0) gives
                            ' (-1.05, 0).
                            AddDrawing(97, 320 + myx, 240 + myy, 0, 0, 0, -myx / 200, -myy / 200, 0)
                            ' The step grows by 1 degree per 20 turns, so the three circles spin
                            ' faster as the phase goes on, e.g. 40 degrees per call at ShotTrunNum
                            ' 200.
                            fine.Angle += 30 + fine.ShotTrunNum / 20
                            fine.Angle2 += 20 + fine.ShotTrunNum / 20
                            fine.Angle3 += 50 + fine.ShotTrunNum / 20
                    End Select
                    fine.ShotTrunNum += 1
                    If fine.ShotTrunNum >= fine.ShotTurnMaxNum Then
                        Boss7Moving(i)
                        Exit Sub
                    End If
                ' HP of 200 or less, including 0 and negative values, lands here.
                Case Else
                    fine.ShotWait += 1
                    Select Case fine.MoveProperty
                        Case 3
                            If fine.ShotWait > 2 Then
                                fine.ShotWait = 0
                                ' Same paired stream as phase 3 of the band above, but the limit
                                ' is 540.
                                fine.ShotTurnMaxNum = 540
                                DrawingFine(i).VelocityY += 120
                                If DrawingFine(i).VelocityY > 480 Then
                                    DrawingFine(i).VelocityY -= 480
                                    DrawingFine(i).FrameX += 0.04
                                End If
                                AddDrawing(95, 0, DrawingFine(i).VelocityY, 0, 0, 0, 1 + DrawingFine(i).FrameX, 0.5, 0)
                                AddDrawing(95, 0, DrawingFine(i).VelocityY, 0, 0, 0, 1 + DrawingFine(i).FrameX, -0.5, 0)
                                ' A VelocityX of 0 is taken as unset and starts the sweep at 440.
                                ' The emitter then moves by 5 between 200 and 440 along the top.
                                If fine.VelocityX = 0 Then fine.VelocityX = 440
                                ' 60-degree steps give 6 shots per circle around the emitter.
                                fine.Angle += 60
                                If fine.Stage4BossFlag Then
                                    fine.VelocityX -= 5
                                    If fine.VelocityX <= 200 Then
                                        ' If VelocityX arrives from another band, say 640 with the
                                        ' flag clear, the first step goes to 645 and flips the
                                        ' flag. The emitter then walks back down toward 200.
                                        fine.Stage4BossFlag = Not fine.Stage4BossFlag
                                    End If
                                Else
                                    fine.VelocityX += 5
                                    If fine.VelocityX >= 440 Then
                                        fine.Stage4BossFlag = Not fine.Stage4BossFlag
                                    End If
                                End If
                                Dim radi1 = ToRadian(fine.Angle)
                                Dim movex As Single = 10 * Math.Cos(radi1)
                                Dim movey As Single = 10 * Math.Sin(radi1)
                                ' Shots spawn on a 10-radius ring around the emitter near the top
                                ' edge and move outward at 10 / 15 ≈ 0.67.
                                AddDrawing(96, fine.VelocityX + movex, 0 + movey, 0, 0, 0, movex / 15, movey / 15, 0)
                            End If
                        Case 4
                            fine.ShotWait = 0
                            ' Phase 4 fires on every call and fixes the limit at 720.
                            fine.ShotTurnMaxNum = 720
                            Dim radi1 = ToRadian(fine.Angle)
                            fine.Angle += 15
                            Dim movex As Single = 1 * Math.Cos(radi1) + 2 * Math.Cos(1.6666666F * radi1)
                            Dim movey As Single = 1 * Math.Sin(radi1) + 2 * Math.Sin(1.6666666F * radi1)
                            ' The curve is scaled by 20 around (320, 240), and the shot moves at
                            ' half the curve vector.
                            AddDrawing(95, 320 + movex * 20, 240 + movey * 20, 0, 0, 0, movex / 2, movey / 2, 50)
                            ' Every live drawing, of any type, gets a random push of up to 0.1 per
                            ' axis on each call.
                            For i1 = 0 To DrawingNum
                                If DrawingOn(i1) Then
                                    ' Rnd() / 10 stays below 0.1, and a second Rnd picks the sign,
                                    ' so each axis drifts by a small random step on every call.
                                    DrawingFine(i1).Movex += (Rnd() / 10) * IIf(Int(Rnd() * 2) = 0, -1, 1)
                                    DrawingFine(i1).Movey += (Rnd() / 10) * IIf(Int(Rnd() * 2) = 0, -1, 1)
                                End If
                            Next
                        Case 5, 6
                            ' Phases 5 and 6 share this pattern. With two increments per call, the
                            ' gate opens every 3rd call.
                            If fine.ShotWait > 4 Then
                                fine.ShotWait = 0
                                fine.ShotTurnMaxNum = 540
                                AddDrawing(92, 640, Int(Rnd() * 480), 0, 0, 0, (px - x) / 150, (py - y) / 150, 0)
                                ' Fired from the left edge with the boss-to-player offset
                                ' reversed, so it moves opposite to the shot above.
                                AddDrawing(93, 1, Int(Rnd() * 480), 0, 0, 0, (x - px) / 150, (y - py) / 150, 0)
                            End If
                    End Select
                    fine.ShotTrunNum += 1
                    If fine.ShotTrunNum >= fine.ShotTurnMaxNum Then
                        Boss7Moving(i)
                    End If
            End Select
        End If
    End Sub

End Module
