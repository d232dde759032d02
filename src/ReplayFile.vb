''' <summary>
''' Records or replays the player's per-frame input through a text file. Constructed for writing, it
''' picks the first unused ReplayN.dat name and writes the current time, then the random seed and
''' drawing count; constructed for reading, it reads those two header lines back into the same
''' shared values. Both modes then reseed Rng from that seed. Each NextFrame call writes or reads
''' one line, where "." means the same input as the previous frame. Finish closes the stream.
''' </summary>
Public Class ReplayFile
    Public Property ReadFinish As Boolean = False
    Public Property Time As String
    Private reading As Boolean
    Private sw As IO.StreamWriter
    Private sr As IO.StreamReader
    Private lastX As Integer
    Private lastY As Integer
    Private lastShot As Boolean
    Private lastFight As Integer

    ''' <summary>
    ''' ReadOrWrite True means playback; filename is only used in that case.
    ''' </summary>
    Public Sub New(ReadOrWrite As Boolean, filename As String)
        reading = ReadOrWrite
        If ReadOrWrite Then
            sr = New IO.StreamReader(filename)
            Time = sr.ReadLine()
            Dim bu As String = sr.ReadLine()
            RandomSeed = bu.Split(",")(0)
            DrawingNum = bu.Split(",")(1)
            SetDrawingNum(False)
        Else
            Dim savedir As String = AppPath() & "\Data\Replay\"
            Dim tmp As String = "Replay1.dat"
            Dim num As Integer = 1
            ' If Replay1.dat and Replay2.dat already exist, the loop stops at Replay3.dat.
            Do While IO.File.Exists(savedir & tmp)
                num = num + 1
                tmp = "Replay" & num & ".dat"
            Loop
            sw = New IO.StreamWriter(savedir & tmp)
            sw.WriteLine(Now())
            sw.WriteLine(RandomSeed & "," & DrawingNum) '各種乱数を再現する必要がある
            ' Starting at -1 makes the first recorded frame get written in full, unless its input
            ' is exactly -1,-1,False,0.
            lastX = -1
            lastY = -1
        End If
        ' Recording and playback both start the random sequence from the seed the file holds.
        Rng = New Random(RandomSeed)
    End Sub
    '１フレーム分の処理を行う
    Public Sub NextFrame(Optional px As Integer = 0, Optional py As Integer = 0, Optional shot As Boolean = False, Optional fight As Integer = 0)
        If reading Then
            Dim readstr As String = sr.ReadLine()
            '最終行だった場合
            If readstr = "" Then
                ReadFinish = True
                Exit Sub
            End If
            ' A repeated frame reuses the previous input, so a held shot fires again.
            If readstr = "." Then
                Main.Px = lastX
                Main.Py = lastY
                If lastShot Then
                    If FPS.FacingRight = False Then
                        AddDrawing(7, 0, 0, 0, 0, 0, 0, 0, 0)
                    Else
                        AddDrawing(19, 0, 0, 0, 0, 0, 0, 0, 0)
                    End If
                End If
                Pfight = lastFight
            Else
                Dim bu As String() = readstr.Split(",")
                Main.Px = CSng(bu(0))
                Main.Py = CSng(bu(1))
                If CBool(bu(2)) Then
                    If FPS.FacingRight = False Then
                        AddDrawing(7, 0, 0, 0, 0, 0, 0, 0, 0)
                    Else
                        AddDrawing(19, 0, 0, 0, 0, 0, 0, 0, 0)
                    End If
                End If
                Pfight = CInt(bu(3))
                lastX = CInt(bu(0))
                lastY = CInt(bu(1))
                lastShot = CBool(bu(2))
                lastFight = CInt(bu(3))

                If Pfight <= 0 And Pnotfight = 0 Then
                    Pnotfight = 1000
                End If
            End If

        Else
            If (lastX = px And lastY = py And shot = lastShot And fight = lastFight) Then
                sw.WriteLine(".")
            Else
                ' Written as x,y,shot,fight, for example "120,80,True,3"; the reading branch
                ' splits the fields in this order.
                sw.WriteLine(px & "," & py & "," & shot & "," & fight)
                lastX = px
                lastY = py
                lastShot = shot
                lastFight = fight
            End If

        End If

    End Sub
    '終了処理
    Public Sub Finish()
        ' Only the stream opened by the constructor for the chosen mode exists.
        If reading Then
            sr.Close()
        Else
            sw.Close()
        End If
    End Sub
End Class
