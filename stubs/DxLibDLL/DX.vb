''' <summary>
''' Stand-in for the DX Library's .NET wrapper (DxLibDLL.DX), a Windows DLL that can't be had
''' here. It keeps only the members the game calls: one 640×480 screen image drawn with
''' System.Drawing and shown in a Windows Forms window, keys and mouse read from that window, and
''' sounds that are loaded into memory and marked playing or stopped without any audio output.
''' </summary>
Public Class DX
    Public Const KEY_INPUT_SPACE As Integer = Keys.Space
    Public Const KEY_INPUT_Z As Integer = Keys.Z
    Public Const KEY_INPUT_UP As Integer = Keys.Up
    Public Const KEY_INPUT_DOWN As Integer = Keys.Down
    Public Const KEY_INPUT_LEFT As Integer = Keys.Left
    Public Const KEY_INPUT_RIGHT As Integer = Keys.Right
    Public Const KEY_INPUT_F As Integer = Keys.F
    Public Const KEY_INPUT_F4 As Integer = Keys.F4
    Public Const DX_GRAPH_FILTER_HSB As Integer = 1
    Public Const DX_PLAYTYPE_LOOP As Integer = 3

    Private Shared window As Form
    Private Shared closed As Boolean
    Private Shared dialogOpen As Boolean
    Private Shared ReadOnly shown As Stopwatch = Stopwatch.StartNew()
    Private Shared ReadOnly screen As New Bitmap(640, 480)
    Private Shared ReadOnly canvas As Graphics = Graphics.FromImage(screen)
    Private Shared ReadOnly graphs As New List(Of Bitmap)
    Private Shared ReadOnly sounds As New List(Of Byte())
    ''' <summary>Sound handle to play type, for the sounds marked playing.</summary>
    Private Shared ReadOnly playing As New Dictionary(Of Integer, Integer)
    Private Shared ReadOnly held As New HashSet(Of Integer)
    Private Shared mouse As Point
    Private Shared mouseDown As Boolean
    Private Shared rate As Double = 1
    Private Shared windowMode As Integer = 1
    Private Shared scalingMode As Integer
    Private Shared alwaysRun As Integer
    Private Shared title As String = ""
    Private Shared background As Color = Color.Black
    Private Shared transColor As Color = Color.Black
    Private Shared fontName As String = FontFamily.GenericSansSerif.Name
    Private Shared fontSize As Integer = 16
    Private Shared font As New Font(fontName, fontSize, GraphicsUnit.Pixel)

    ''' <summary>Opens the window once; later calls keep it.</summary>
    Public Shared Function DxLib_Init() As Integer
        If window Is Nothing Then
            window = New Form With {.Text = title, .FormBorderStyle = FormBorderStyle.FixedSingle, .MaximizeBox = False,
                .StartPosition = FormStartPosition.Manual, .Location = Point.Empty,
                .ClientSize = New Size(CInt(640 * rate), CInt(480 * rate))}
            AddHandler window.Paint, Sub(s, e) e.Graphics.DrawImage(screen, window.ClientRectangle)
            AddHandler window.KeyDown, Sub(s, e) held.Add(e.KeyCode)
            AddHandler window.KeyUp, Sub(s, e) held.Remove(e.KeyCode)
            AddHandler window.MouseMove, Sub(s, e) mouse = New Point(CInt(e.X / rate), CInt(e.Y / rate))
            AddHandler window.MouseDown, Sub(s, e) mouseDown = True
            AddHandler window.MouseUp, Sub(s, e) mouseDown = False
            AddHandler window.FormClosed, Sub(s, e) closed = True
            ' A dialog of the game's own, such as an input box, takes the keys while it is open, and
            ' the button's release, which the window then never sees: from then on it reads as up.
            AddHandler window.LostFocus, Sub(s, e)
                                             dialogOpen = Application.OpenForms.Count > 1
                                             If dialogOpen Then mouseDown = False
                                         End Sub
            window.Show()
        End If
        Return 0
    End Function

    Public Shared Function DxLib_End() As Integer
        If window IsNot Nothing Then window.Close()
        Return 0
    End Function

    ''' <summary>Handles the window's messages; -1 once it is closed.</summary>
    Public Shared Function ProcessMessage() As Integer
        If window IsNot Nothing AndAlso Not closed Then Application.DoEvents()
        Return If(closed, -1, 0)
    End Function

    Public Shared Function WaitTimer(ms As Integer) As Integer
        Dim waited As Stopwatch = Stopwatch.StartNew()
        Do
            Show()
            If waited.ElapsedMilliseconds >= ms Then Return 0
            Threading.Thread.Sleep(1)
        Loop
    End Function

    ''' <summary>
    ''' Shows the screen and handles the window's messages, at most every 15 ms. Only WaitTimer shows
    ''' it: sending the image to the display takes several milliseconds, which then fall within the
    ''' game's own waits.
    ''' </summary>
    Private Shared Sub Show()
        If window Is Nothing OrElse closed OrElse shown.ElapsedMilliseconds < 15 Then Return
        shown.Restart()
        If dialogOpen AndAlso Application.OpenForms.Count = 1 Then
            dialogOpen = False
            window.Focus()
        End If
        Using g As Graphics = window.CreateGraphics()
            g.DrawImage(screen, window.ClientRectangle)
        End Using
        Application.DoEvents()
    End Sub

    Public Shared Function ChangeWindowMode(flag As Integer) As Integer
        windowMode = flag
        Return 0
    End Function

    Public Shared Function SetWindowSizeExtendRate(exRate As Double) As Integer
        rate = exRate
        Return 0
    End Function

    Public Shared Function SetFullScreenScalingMode(mode As Integer) As Integer
        scalingMode = mode
        Return 0
    End Function

    Public Shared Function SetAlwaysRunFlag(flag As Integer) As Integer
        alwaysRun = flag
        Return 0
    End Function

    Public Shared Function SetWindowText(text As String) As Integer
        title = text
        If window IsNot Nothing Then window.Text = text
        Return 0
    End Function

    Public Shared Function SetBackgroundColor(r As Integer, g As Integer, b As Integer) As Integer
        background = Color.FromArgb(r, g, b)
        Return 0
    End Function

    Public Shared Function SetTransColor(r As Integer, g As Integer, b As Integer) As Integer
        transColor = Color.FromArgb(r, g, b)
        Return 0
    End Function

    Public Shared Function SetFontSize(size As Integer) As Integer
        fontSize = size
        font = New Font(fontName, fontSize, GraphicsUnit.Pixel)
        Return 0
    End Function

    Public Shared Function ChangeFont(name As String) As Integer
        fontName = name
        font = New Font(fontName, fontSize, GraphicsUnit.Pixel)
        Return 0
    End Function

    Public Shared Function GetColor(r As Integer, g As Integer, b As Integer) As UInteger
        Return CUInt((r << 16) Or (g << 8) Or b)
    End Function

    Private Shared Function ToColor(color As UInteger) As Color
        Return Drawing.Color.FromArgb(CInt((color >> 16) And 255), CInt((color >> 8) And 255), CInt(color And 255))
    End Function

    Public Shared Function ClearDrawScreen() As Integer
        canvas.Clear(background)
        Return 0
    End Function

    Public Shared Function DrawString(x As Integer, y As Integer, text As String, color As UInteger) As Integer
        Using brush As New SolidBrush(ToColor(color))
            canvas.DrawString(text, font, brush, x, y)
        End Using
        Return 0
    End Function

    Public Shared Function DrawBox(x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer, color As UInteger, fillFlag As Integer) As Integer
        If fillFlag <> 0 Then
            Using brush As New SolidBrush(ToColor(color))
                canvas.FillRectangle(brush, x1, y1, x2 - x1, y2 - y1)
            End Using
        Else
            Using pen As New Pen(ToColor(color))
                canvas.DrawRectangle(pen, x1, y1, x2 - x1 - 1, y2 - y1 - 1)
            End Using
        End If
        Return 0
    End Function

    ''' <summary>Loads a bitmap file and returns its handle, or -1 when it can't.</summary>
    Public Shared Function LoadGraph(fileName As String) As Integer
        Try
            Using image As Image = Image.FromFile(fileName.Replace("\"c, IO.Path.DirectorySeparatorChar))
                graphs.Add(New Bitmap(image))
            End Using
        Catch ex As Exception
            Return -1
        End Try
        Return graphs.Count - 1
    End Function

    Public Shared Function MakeGraph(sizeX As Integer, sizeY As Integer) As Integer
        graphs.Add(New Bitmap(sizeX, sizeY))
        Return graphs.Count - 1
    End Function

    ''' <summary>Frees the image; its handle is not handed out again.</summary>
    Public Shared Function DeleteGraph(grHandle As Integer) As Integer
        If grHandle < 0 OrElse grHandle >= graphs.Count Then Return -1
        graphs(grHandle)?.Dispose()
        graphs(grHandle) = Nothing
        Return 0
    End Function

    Public Shared Function DrawGraph(x As Integer, y As Integer, grHandle As Integer, transFlag As Integer) As Integer
        If grHandle < 0 OrElse grHandle >= graphs.Count OrElse graphs(grHandle) Is Nothing Then Return -1
        Dim graph As Bitmap = graphs(grHandle)
        Using attributes As New Imaging.ImageAttributes()
            If transFlag <> 0 Then attributes.SetColorKey(transColor, transColor)
            canvas.DrawImage(graph, New Rectangle(x, y, graph.Width, graph.Height), 0, 0, graph.Width, graph.Height, GraphicsUnit.Pixel, attributes)
        End Using
        Return 0
    End Function

    ''' <summary>Copies a rectangle of the screen into the image's top left corner.</summary>
    Public Shared Function GetDrawScreenGraph(x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer, grHandle As Integer) As Integer
        Using g As Graphics = Graphics.FromImage(graphs(grHandle))
            g.DrawImage(screen, New Rectangle(0, 0, x2 - x1, y2 - y1), New Rectangle(x1, y1, x2 - x1, y2 - y1), GraphicsUnit.Pixel)
        End Using
        Return 0
    End Function

    ''' <summary>With DX_GRAPH_FILTER_HSB, adds bright (out of 255) to every colour channel.</summary>
    Public Shared Function GraphFilter(grHandle As Integer, filterType As Integer, hueType As Integer, hue As Integer, saturation As Integer, bright As Integer) As Integer
        If filterType <> DX_GRAPH_FILTER_HSB Then Return -1
        Dim graph As Bitmap = graphs(grHandle)
        Dim shift As Single = bright / 255.0F
        Dim matrix As New Imaging.ColorMatrix(New Single()() {
            New Single() {1, 0, 0, 0, 0}, New Single() {0, 1, 0, 0, 0}, New Single() {0, 0, 1, 0, 0},
            New Single() {0, 0, 0, 1, 0}, New Single() {shift, shift, shift, 0, 1}})
        Dim filtered As New Bitmap(graph.Width, graph.Height)
        Using g As Graphics = Graphics.FromImage(filtered), attributes As New Imaging.ImageAttributes()
            attributes.SetColorMatrix(matrix)
            g.DrawImage(graph, New Rectangle(0, 0, graph.Width, graph.Height), 0, 0, graph.Width, graph.Height, GraphicsUnit.Pixel, attributes)
        End Using
        graphs(grHandle) = filtered
        graph.Dispose()
        Return 0
    End Function

    ''' <summary>1 while the key is held in the window.</summary>
    Public Shared Function CheckHitKey(keyCode As Integer) As Integer
        Return If(held.Contains(keyCode), 1, 0)
    End Function

    ''' <summary>Drops the keys read so far, so a key released in a dialog doesn't stay held.</summary>
    Public Shared Function ClearInputCharBuf() As Integer
        held.Clear()
        Return 0
    End Function

    Public Shared Function GetMousePoint(ByRef x As Integer, ByRef y As Integer) As Integer
        x = mouse.X
        y = mouse.Y
        Return 0
    End Function

    Public Shared Function GetMouseInput() As Integer
        Return If(mouseDown, 1, 0)
    End Function

    ''' <summary>Reads the file into memory and returns its handle, or -1 when it can't.</summary>
    Public Shared Function LoadSoundMem(fileName As String) As Integer
        Try
            sounds.Add(IO.File.ReadAllBytes(fileName.Replace("\"c, IO.Path.DirectorySeparatorChar)))
        Catch ex As Exception
            Return -1
        End Try
        Return sounds.Count - 1
    End Function

    Public Shared Function PlaySoundMem(soundHandle As Integer, playType As Integer) As Integer
        If soundHandle < 0 OrElse soundHandle >= sounds.Count Then Return -1
        playing(soundHandle) = playType
        Return 0
    End Function

    Public Shared Function StopSoundMem(soundHandle As Integer) As Integer
        Return If(playing.Remove(soundHandle), 0, -1)
    End Function

    ''' <summary>Frees the sound; its handle is not handed out again.</summary>
    Public Shared Function DeleteSoundMem(soundHandle As Integer) As Integer
        If soundHandle < 0 OrElse soundHandle >= sounds.Count Then Return -1
        playing.Remove(soundHandle)
        sounds(soundHandle) = Nothing
        Return 0
    End Function
End Class
