Imports System.IO
Imports Xunit

''' <summary>ReplayFile's recordings: where they go, what they hold, and reading them back.</summary>
Public Class ReplayTests
    <Fact>
    Public Sub EveryGameRecordsToTheLowestFreeReplayFile()
        NewField()
        ' NewField resets Rng, the field and the player first, so the seed and DrawingNum in the
        ' header are the values this test compares against.
        Dim free As Integer = 1
        ' Finds the lowest number with no Replay file yet. The recording must take exactly that
        ' name, e.g. Replay3.dat when Replay1 and Replay2 exist.
        Do While File.Exists(DataPath("Replay", "Replay" & free & ".dat"))
            free += 1
        Loop
        Dim recording As New ReplayFile(False, "")
        recording.NextFrame(10, 20, True, 255)
        recording.NextFrame(10, 20, True, 255)
        recording.NextFrame(12, 20, False, 254)
        recording.Finish()
        Dim path As String = DataPath("Replay", "Replay" & free & ".dat")
        Dim lines As String() = File.ReadAllLines(path)
        File.Delete(path)
        ' The first line is skipped. After the seed and DrawingNum header, the second frame,
        ' identical to the first, is written as a lone dot instead of its values.
        Assert.Equal({RandomSeed & "," & DrawingNum, "10,20,True,255", ".", "12,20,False,254"}, lines.Skip(1))
    End Sub

    <Fact>
    Public Sub PlaybackRepeatsPositionsShotsAndFightAndTheSeed()
        NewField()
        RandomSeed = 4321
        Dim recording As New ReplayFile(False, "")
        recording.NextFrame(10, 20, True, 255)
        recording.NextFrame(10, 20, True, 255)
        recording.NextFrame(12, 22, False, 0)
        recording.Finish()
        ' The newest Replay file by write time is taken as the one just finished, since the name
        ' it got is not tracked here.
        Dim path As String = Directory.GetFiles(DataPath("Replay"), "Replay*.dat").OrderBy(Function(f) File.GetLastWriteTime(f)).Last()
        RandomSeed = 1000
        Try
            Dim playback As New ReplayFile(True, path)
            ' The random sequence starts again from the recorded seed.
            Assert.Equal(4321, RandomSeed)
            Assert.Equal(New Random(4321).Next(), Rng.Next())
            ' NewField runs after the constructor, so Rng is reseeded from the restored 4321 and
            ' Slots(7) counts only shots added by playback.
            NewField()
            playback.NextFrame()
            Assert.Equal({10.0F, 20.0F}, {Px, Py})
            Assert.Single(Slots(7))
            playback.NextFrame()
            Assert.Equal(2, Slots(7).Count)
            Assert.Equal(255, Pfight)
            playback.NextFrame()
            Assert.Equal({12.0F, 22.0F}, {Px, Py})
            Assert.Equal(2, Slots(7).Count)
            Assert.Equal(1000, Pnotfight)
            ' This fourth read, past the three recorded frames, sets ReadFinish.
            playback.NextFrame()
            Assert.True(playback.ReadFinish)
            playback.Finish()
        Finally
            File.Delete(path)
            RandomSeed = 1000
        End Try
    End Sub
End Class
