''' <summary>
''' Holds per-object state for a frame-based game, as properties with defaults covering animation,
''' movement, shots, angles, HP display and general-purpose values. The one method, NowFPS,
''' estimates frames per second from FrameStart and FrameCount, which other code must set and update
''' for it to give a meaningful figure.
''' </summary>
Public Class Fine
    Public Property Num As Integer = 0
    Public Property FrameStart As Long = 0
    Public Property FrameCount As Integer = 0
    Public Property WaitNum As Integer = 0
    Public Property FPSnum As Integer = 0
    Public Property AnimePattern As Integer = 0
    Public Property AnimeNoDraw As Boolean = False
    Public Property AnimeNum As Integer = 0
    Public Property AnimeBack As Integer = 0
    Public Property DrawNum As Integer = 0
    Public Property ScrollNum As Integer = 0
    Public Property LoadX As Integer = 0
    Public Property NoLoad As Boolean = False
    Public Property ShotWait As Integer = 0
    Public Property ShotWait2 As Integer = 0
    Public Property Movex As Single = 0.0F
    Public Property Movey As Single = 0.0F
    Public Property MoveProperty As Integer = 0
    Public Property MoveFinishX As Integer = 0
    Public Property MoveFinishY As Integer = 0
    Public Property ShotTrunNum As Integer = 0
    Public Property ShotTurnMaxNum As Integer = 0
    Public Property ShotX As Single = 0.0F
    Public Property ShotY As Single = 0.0F
    Public Property FrameX As Single = 0.0F
    Public Property FrameY As Single = 0.0F
    Public Property ShowHP As Boolean = False
    Public Property ShowHPMAX As Integer = 0
    Public Property DieEvents As Integer = 0
    Public Property FacingRight As Boolean = False
    Public Property DieNum As Integer = 0
    Public Property Stage4BossFlag As Boolean = False
    Public Property Angle As Integer = 0
    Public Property Angle2 As Integer = 0
    Public Property Angle3 As Integer = 0
    Public Property Angle4 As Integer = 0
    Public Property DrawDraw As Integer = 0
    ''' <summary>
    ''' These three integers start at -1, while every other integer property here starts at 0, so a
    ''' new instance can be told apart from one assigned 0.
    ''' </summary>
    Public Property Xtype As Integer = -1
    Public Property Xtype2 As Integer = -1
    Public Property BossAddress As Integer = -1
    Public Property LibertyNum1 As Single = 0.0F
    Public Property LibertyNum2 As Single = 0.0F
    Public Property LibertyNum3 As Single = 0.0F
    Public Property LibertyNum4 As Single = 0.0F
    Public Property LibertyNum5 As Single = 0.0F
    Public Property NotTypeUseMove As Boolean = False
    Public Property DeleteConstMember As Boolean = False
    Public Property Waiting As Integer = 0
    Public Property LibertyBoolean1 As Boolean = False
    Public Property LibertyBoolean2 As Boolean = False
    Public Property LibertyBoolean3 As Boolean = False
    Public Property DrawText As String = ""
    Public Property UseDrawText As Boolean = False
    ''' <summary>
    ''' No initializer is given, but an Integer property still starts at 0.
    ''' </summary>
    Public Property PictureNum As Integer
    Public Property sosu1 As Integer = 0
    Public Property sosu2 As Integer = 0
    Public Property VelocityX As Single = 0.0F
    Public Property VelocityY As Single = 0.0F
    ''' <summary>
    ''' Returns an estimated frame rate once more than half a second has passed since FrameStart, or
    ''' -1 before that.
    ''' </summary>
    Public Function NowFPS() As Long
        ' Timer gives seconds since midnight as a Double, and FrameStart is read on that same
        ' scale.
        If Timer - Me.FrameStart > 0.5 Then
            ' Doubling scales a half-second count to one second, so 31 frames gives 62; if more
            ' than 0.5 seconds have passed, the figure runs high.
            Return Me.FrameCount * 2
        Else
            ' -1 tells the caller that no reading is ready yet.
            Return -1
        End If
    End Function
End Class
