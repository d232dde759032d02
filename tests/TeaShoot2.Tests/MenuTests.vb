Imports System.Threading
Imports System.Windows.Forms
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
    Public Sub CancelInTheReplayDialogKeepsTheMenuThoughTheClickWasLetGoInTheDialog()
        Using game As New GameRun()
            Assert.True(Until(Function() GetValue(Of Boolean)("NoDrawHP")))
            Dim dialog As Thread = Answer("Cancel")
            ' The click on REPLAY is still held when the dialog opens and is let go in it, so the
            ' window never sees the release. The pointer stays on REPLAY, whatever the window saw
            ' of the real one meanwhile.
            Mouse(300, 355, True)
            Assert.True(Until(Function()
                                  Pointer(300, 355)
                                  Return Not dialog.IsAlive
                              End Function, 5))
            ' The answered dialog may still be closing; one that the game opened again is new.
            Dim answered As Form() = Application.OpenForms.Cast(Of Form).ToArray()
            Dim reopened As Boolean = Until(Function()
                                                Pointer(300, 355)
                                                Return Application.OpenForms.Cast(Of Form).Except(answered).Any()
                                            End Function, 2)
            If reopened Then
                Mouse(0, 0, False)
                Answer("Cancel").Join(5000)
            End If
            Assert.False(reopened, "the dialog opened again")
            Assert.True(GetValue(Of Boolean)("NoDrawHP"))
            Assert.False(GetValue(Of Boolean)("replayBoolean"))
            Assert.True(Click(285, 305, Function() Not GetValue(Of Boolean)("NoDrawHP")), "the next click")
        End Using
    End Sub
End Class
