Public Class ReplayFile
    Public Property ReadFinish As Boolean = False
    Public Property Time As String
    Private rw As Boolean
    Private sw As IO.StreamWriter
    Private sr As IO.StreamReader
    Private bux As Integer
    Private buy As Integer
    Private bubo As Boolean
    Private fibo As Integer

    Public Sub New(ReadOrWrite As Boolean, filename As String)
        rw = ReadOrWrite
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
            ' Takes the lowest free number, so Replay1, Replay2 and so on, filling gaps.
            Do While IO.File.Exists(savedir & tmp)
                num = num + 1
                tmp = "Replay" & num & ".dat"
            Loop
            sw = New IO.StreamWriter(savedir & tmp)
            sw.WriteLine(Now())
            sw.WriteLine(RandomSeed & "," & DrawingNum) '各種乱数を再現する必要がある
            ' With -1 as the last position, a first frame away from (-1,-1) is written in full.
            bux = -1
            buy = -1
        End If
        ' Recording and playback both start the random sequence from the seed the file holds.
        Rng = New Random(RandomSeed)
    End Sub
    '１フレーム分の処理を行う
    Public Sub NextFrame(Optional px As Integer = 0, Optional py As Integer = 0, Optional shot As Boolean = False, Optional fight As Integer = 0)
        If rw Then
            Dim readstr As String = sr.ReadLine()
            '最終行だった場合
            If readstr = "" Then
                ReadFinish = True
                Exit Sub
            End If
            ' A "." repeats the last full line, including the shot, so a held shot still adds its
            ' drawing every frame.
            If readstr = "." Then
                Main.Px = bux
                Main.Py = buy
                If bubo Then
                    If FPS.FacingRight = False Then
                        AddDrawing(7, 0, 0, 0, 0, 0, 0, 0, 0)
                    Else
                        AddDrawing(19, 0, 0, 0, 0, 0, 0, 0, 0)
                    End If
                End If
                Pfight = fibo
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
                bux = CInt(bu(0))
                buy = CInt(bu(1))
                bubo = CBool(bu(2))
                fibo = CInt(bu(3))

                ' Only full lines can set Pnotfight; a "." frame leaves it unchanged.
                If Pfight <= 0 And Pnotfight = 0 Then
                    Pnotfight = 1000
                End If
            End If

        Else
            ' Writes "." only when all four values match the last full line written.
            If (bux = px And buy = py And shot = bubo And fight = fibo) Then
                sw.WriteLine(".")
            Else
                sw.WriteLine(px & "," & py & "," & shot & "," & fight)
                bux = px
                buy = py
                bubo = shot
                fibo = fight
            End If

        End If

    End Sub
    '終了処理
    Public Sub Finish()
        If rw Then
            sr.Close()
        Else
            sw.Close()
        End If
    End Sub
End Class
