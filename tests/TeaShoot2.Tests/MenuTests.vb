Imports System.Threading
Imports Xunit

''' <summary>The title menu and its Replay button's dialog.</summary>
Public Class MenuTests
    <Fact>
    Public Sub TitleMenuCursorFollowsTheMouseAButtonUnderItBobsAndAClickStarts()
        NewField()
        SetDrawingNum()
        Mouse(290, 310, False)
        Dim menu As New Thread(Sub() Run("StartMenu")) With {.IsBackground = True}
        menu.Start()
        Assert.True(Until(Function() Slots(116).Count = 1 AndAlso DrawingX(Slots(116)(0)) = 280 AndAlso DrawingY(Slots(116)(0)) = 300))
        Assert.All({120, 117, 118, 121, 119}, Sub(row) Assert.Single(Slots(row)))
        Dim start As Integer = Slots(118)(0)
        Assert.True(Until(Function() DrawingY(start) < 298))
        Assert.True(Until(Function() DrawingY(start) > 302))
        Assert.True(Click(290, 310, Function() Not menu.IsAlive))
        Assert.False(GetValue(Of Boolean)("NoDrawHP"))
    End Sub

    <Fact>
    Public Sub CancelInTheReplayDialogKeepsTheMenu()
        NewField()
        SetValue("replayBoolean", False)
        FPS.LibertyBoolean1 = False
        Dim dialog As Thread = Answer("Cancel")
        Run("SelectReplay")
        Assert.True(dialog.Join(5000))
        Assert.False(FPS.LibertyBoolean1)
        Assert.False(GetValue(Of Boolean)("replayBoolean"))
    End Sub
End Class
