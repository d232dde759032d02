Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports DxLibDLL
Imports Xunit

' The game keeps its state in Module Main, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Reaches Module Main's private members by reflection, holds keys and the mouse in the DX Library
''' stand-in, runs RunGame on its own thread, and answers the game's dialogs.
''' </summary>
Friend Module Game
    Private Const Members As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static

    Function GetValue(Of T)(name As String) As T
        Return CType(GetType(Main).GetField(name, Members).GetValue(Nothing), T)
    End Function

    Sub SetValue(name As String, value As Object)
        GetType(Main).GetField(name, Members).SetValue(Nothing, value)
    End Sub

    Function Run(name As String, ParamArray args() As Object) As Object
        Return GetType(Main).GetMethod(name, Members).Invoke(Nothing, args)
    End Function

    Function StandIn(Of T)(name As String) As T
        Return CType(GetType(DX).GetField(name, Members).GetValue(Nothing), T)
    End Function

    Sub Hold(key As Integer)
        StandIn(Of HashSet(Of Integer))("held").Add(key)
    End Sub

    Sub Release(key As Integer)
        StandIn(Of HashSet(Of Integer))("held").Remove(key)
    End Sub

    Sub Mouse(x As Integer, y As Integer, down As Boolean)
        Pointer(x, y)
        GetType(DX).GetField("mouseDown", Members).SetValue(Nothing, down)
    End Sub

    ''' <summary>Moves the pointer that the window saw last, and leaves the button as it is.</summary>
    Sub Pointer(x As Integer, y As Integer)
        GetType(DX).GetField("mouse", Members).SetValue(Nothing, New Point(x, y))
    End Sub

    ''' <summary>
    ''' Holds the mouse button at (x, y) until the condition holds, then lets it go. It is set again
    ''' while waiting, in case the window saw the real pointer meanwhile.
    ''' </summary>
    Function Click(x As Integer, y As Integer, condition As Func(Of Boolean)) As Boolean
        Dim done As Boolean = Until(Function()
                                        Mouse(x, y, True)
                                        Return condition()
                                    End Function)
        Mouse(0, 0, False)
        Return done
    End Function

    Function DataPath(ParamArray names() As String) As String
        Return Path.Combine({AppPath(), "Data"}.Concat(names).ToArray())
    End Function

    ''' <summary>Loads Config.dat as RunGame does and clears the field but for the player.</summary>
    Sub NewField()
        Dim rows As New List(Of String())
        Using sr As New StreamReader(DataPath("Config.dat"), System.Text.Encoding.GetEncoding("shift_jis"))
            Dim line As String = sr.ReadLine()
            Do While line <> ""
                rows.Add(line.Split("\"c))
                line = sr.ReadLine()
            Loop
        End Using
        ReDim Config(11, rows.Count - 1)
        For row As Integer = 0 To rows.Count - 1
            For column As Integer = 0 To 11
                Config(column, row) = rows(row)(column).Replace("VBCRLF", vbCrLf)
            Next
        Next
        Rng = New Random(RandomSeed)
        FPS = New Fine
        ErrorList.Clear()
        SetValue("Pheight", 18)
        SetValue("Pwidth", 60)
        SetValue("OrangeGauge", False)
        Php = 255
        Pfight = 255
        Pnotfight = 0
        Px = 300
        Py = 240
        SetDrawingNum()
        AddDrawing(0)
    End Sub

    ''' <summary>Runs DrawDrawing, one frame of every drawing, the given number of times.</summary>
    Sub Frames(count As Integer)
        For i As Integer = 1 To count
            Run("DrawDrawing")
        Next
    End Sub

    Function Slots(configNum As Integer) As List(Of Integer)
        Dim found As New List(Of Integer)
        For i As Integer = 1 To DrawingNum
            If DrawingOn(i) AndAlso DrawingConfig(i) = configNum Then found.Add(i)
        Next
        Return found
    End Function

    Function Until(condition As Func(Of Boolean), Optional seconds As Double = 30) As Boolean
        Dim waited As Stopwatch = Stopwatch.StartNew()
        Do Until condition()
            If waited.Elapsed.TotalSeconds > seconds Then Return False
            Thread.Sleep(10)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Answers the next dialog the game opens: writes text into its box when given, then presses
    ''' the button with that caption.
    ''' </summary>
    Function Answer(button As String, Optional text As String = Nothing) As Thread
        Dim helper As New Thread(
            Sub()
                Dim dialog As Form = Nothing
                Until(Function()
                          dialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso Find(Of Button)(f).Any(Function(b) b.Text = button))
                          Return dialog IsNot Nothing
                      End Function)
                dialog.Invoke(Sub()
                                  If text IsNot Nothing Then
                                      Dim box As Control = Find(Of TextBox)(dialog).Cast(Of Control).Concat(
                                          Find(Of ComboBox)(dialog).Where(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)).First()
                                      box.Text = text
                                  End If
                                  Find(Of Button)(dialog).First(Function(b) b.Text = button).PerformClick()
                              End Sub)
            End Sub) With {.IsBackground = True}
        helper.Start()
        Return helper
    End Function

    Private Function Find(Of T As Control)(parent As Control) As IEnumerable(Of T)
        Return parent.Controls.OfType(Of T).Concat(parent.Controls.Cast(Of Control).SelectMany(Function(c) Find(Of T)(c)))
    End Function
End Module

''' <summary>
''' Runs RunGame until disposed. One thread runs every game, as Sub Main's does, so that it owns the
''' stand-in's window and handles its events; disposing aborts the game and the thread waits for the next.
''' </summary>
Friend Class GameRun
    Implements IDisposable
    Private Shared ReadOnly games As New Concurrent.BlockingCollection(Of GameRun)
    Private Shared ReadOnly runner As New Thread(AddressOf RunGames) With {.IsBackground = True}
    Private ReadOnly ended As New ManualResetEventSlim()

    Private Shared Sub RunGames()
        For Each game As GameRun In games.GetConsumingEnumerable()
            ' Handles what the window was sent while no game ran, such as the pointer and the
            ' focus that other tests' processes took, then gives it the focus, as a player's click does.
            Application.DoEvents()
            StandIn(Of Form)("window")?.Focus()
            Try
                Main.RunGame()
            Catch ex As ThreadAbortException
                Thread.ResetAbort()
            End Try
            game.ended.Set()
        Next
    End Sub

    Sub New()
        SetDrawingNum()
        SetValue("NoDrawHP", False)
        SetValue("replay", Nothing)
        SetValue("RetryNum", -100)
        If Not runner.IsAlive Then runner.Start()
        games.Add(Me)
    End Sub

    ''' <summary>Clicks Start on the title menu and holds Space through the slides until stage 1 plays.</summary>
    Sub ToStage()
        Assert.True(Until(Function() GetValue(Of Boolean)("NoDrawHP")), "title menu")
        Assert.True(Click(285, 305, Function() Not GetValue(Of Boolean)("NoDrawHP")), "menu left")
        Hold(DX.KEY_INPUT_SPACE)
        Assert.True(Until(Function() GetValue(Of Integer)("RetryNum") = 5, 60), "stage 1")
        Release(DX.KEY_INPUT_SPACE)
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        runner.Abort()
        ended.Wait(10000)
        StandIn(Of HashSet(Of Integer))("held").Clear()
        Mouse(0, 0, False)
    End Sub
End Class
