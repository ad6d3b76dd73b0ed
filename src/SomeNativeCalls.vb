Imports GTA
Imports System.Drawing

''' <summary>
''' The mod's helpers around the game's natives, its settings file, messages, sound and screenshots.
''' </summary>
Public Class SomeNativeCalls

    Public Const modFolder As String = ".\Scripts\Selfie files\"

    Public Enum TMouseWheelState
        none
        scrollUp
        scrollDown
    End Enum

    Public mainSettings As TSettingsFile
    Public mouseWheelState As TMouseWheelState
    Private scriptName As String

    Public Sub New(ByVal pScriptName As String)
        scriptName = pScriptName
        mainSettings = New TSettingsFile(modFolder & pScriptName & ".ini")
    End Sub

    Public Function getScriptName() As String
        Return scriptName
    End Function

    ''' <summary>
    ''' An INI file: [section] lines, each followed by its key=value lines. Values are written and
    ''' read in the invariant culture, keys by their names.
    ''' </summary>
    Public Class TSettingsFile
        Private fileName As String

        Public Sub New(ByVal pFileName As String)
            fileName = pFileName
        End Sub

        Private Function readLines() As Generic.List(Of String)
            If IO.File.Exists(fileName) Then Return New Generic.List(Of String)(IO.File.ReadAllLines(fileName))
            Return New Generic.List(Of String)
        End Function

        ''' <summary>
        ''' Returns the line of the key in the section, or -1. sectionEnd is the line after the
        ''' section's last non-blank line, or -1 when the section is missing.
        ''' </summary>
        Private Function findKey(ByVal lines As Generic.List(Of String), ByVal key As String, ByVal section As String, ByRef sectionEnd As Integer) As Integer
            Dim inSection As Boolean = False
            sectionEnd = -1
            For i As Integer = 0 To lines.Count - 1
                Dim s As String = lines(i).Trim()
                If s.StartsWith("[") Then
                    inSection = String.Equals(s, "[" & section & "]", StringComparison.OrdinalIgnoreCase)
                    If inSection Then sectionEnd = i + 1
                ElseIf inSection AndAlso s <> "" Then
                    If String.Equals(s.Split("="c)(0).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return i
                    sectionEnd = i + 1
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' The key's value as the default's type; the default when the file, the key or a
        ''' readable value is missing.
        ''' </summary>
        Public Function ReadINI(Of T)(ByVal key As String, ByVal section As String, ByVal defaultValue As T) As T
            Dim lines As Generic.List(Of String) = readLines()
            Dim i As Integer = findKey(lines, key, section, 0)
            If i < 0 Then Return defaultValue
            Dim value As String = lines(i).Substring(lines(i).IndexOf("="c) + 1).Trim()
            Try
                If GetType(T).IsEnum Then Return [Enum].Parse(GetType(T), value, True)
                Return Convert.ChangeType(value, GetType(T), Globalization.CultureInfo.InvariantCulture)
            Catch
                Return defaultValue
            End Try
        End Function

        ''' <summary>
        ''' Sets the key in the section, adding the key or the section when missing and creating
        ''' the file when missing. Other lines stay as they are.
        ''' </summary>
        Public Sub WriteINI(ByVal key As String, ByVal section As String, ByVal value As Object)
            Dim lines As Generic.List(Of String) = readLines()
            Dim sectionEnd As Integer
            Dim i As Integer = findKey(lines, key, section, sectionEnd)
            Dim line As String = key & "=" & Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
            If i >= 0 Then
                lines(i) = line
            ElseIf sectionEnd >= 0 Then
                lines.Insert(sectionEnd, line)
            Else
                lines.Add("[" & section & "]")
                lines.Add(line)
            End If
            IO.File.WriteAllLines(fileName, lines)
        End Sub
    End Class

    ''' <summary>
    ''' A message drawn on screen until its time has passed. A new message replaces the last one.
    ''' </summary>
    Public Class TDisplayMsg
        Private sText As String
        Private timeHide As Date

        Public Sub Display(ByVal text As String, ByVal time As Integer)
            sText = text
            timeHide = Now.AddMilliseconds(time)
        End Sub

        Public Sub Tick(ByVal e As GraphicsEventArgs)
            If Now < timeHide AndAlso sText <> "" Then
                e.Graphics.DrawText(sText, Game.Resolution.Width * 0.4, Game.Resolution.Height * 0.85)
            End If
        End Sub
    End Class

    Public Class NIBSoundPlayer
        Private player As Media.SoundPlayer

        Public Sub New(ByVal file As String)
            player = New Media.SoundPlayer(file)
        End Sub

        Public Sub play(ByVal bAsync As Boolean)
            If bAsync Then
                player.Play()
            Else
                player.PlaySync()
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Waits inside the running script, so the game goes on meanwhile.
    ''' </summary>
    Public Shared Sub waitEx(ByVal ms As Integer)
        Game.WaitInCurrentScript(ms)
    End Sub

    ''' <summary>
    ''' Shows the text on screen for time ms and appends it to the log file (the mod's log.txt when
    ''' logFile is empty), as the flags say.
    ''' </summary>
    Public Shared Sub debugMsg(ByVal text As String, ByVal time As Integer, ByVal bShow As Boolean, ByVal bLog As Boolean, ByVal logFile As String)
        If bShow Then GTA.Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", text, time, 1)
        If bLog Then
            If logFile = "" Then logFile = modFolder & "log.txt"
            IO.File.AppendAllText(logFile, Now & " " & text & vbCrLf)
        End If
    End Sub

    ''' <summary>
    ''' x, y, width and height are fractions of the screen.
    ''' </summary>
    Public Shared Sub drawRect(ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal height As Double, ByVal color As Color)
        GTA.Native.Function.Call("DRAW_RECT", x, y, width, height, CInt(color.R), CInt(color.G), CInt(color.B), CInt(color.A))
    End Sub

    Public Sub drawCorona(ByVal pos As Vector3, ByVal radius As Double, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer)
        GTA.Native.Function.Call("DRAW_CORONA", pos.X, pos.Y, pos.Z, radius, 0, 0, r, g, b)
    End Sub

    ''' <summary>
    ''' The same point with Z at the ground below it.
    ''' </summary>
    Public Shared Function getGroundPos(ByVal pos As Vector3) As Vector3
        Dim groundZ As New GTA.Native.Pointer(GetType(Single))
        GTA.Native.Function.Call("GET_GROUND_Z_FOR_3D_COORD", pos.X, pos.Y, pos.Z, groundZ)
        Return New Vector3(pos.X, pos.Y, groundZ.Value)
    End Function

    Public Shared Sub fadeScreenToBlack(ByVal ms As Integer)
        GTA.Native.Function.Call("DO_SCREEN_FADE_OUT", ms)
    End Sub

    Public Shared Sub fadeScreenBackToNormal(ByVal ms As Integer)
        GTA.Native.Function.Call("DO_SCREEN_FADE_IN", ms)
    End Sub

    ''' <summary>
    ''' A place that far from the player, where a new object appears out of sight.
    ''' </summary>
    Public Shared Function getCreationPos(ByVal distance As Double) As Vector3
        Return Game.LocalPlayer.Character.Position.Around(distance)
    End Function

    ''' <summary>
    ''' The mouse movement since the last read, in pixels.
    ''' </summary>
    Public Shared Function getMouseMovementPixel() As Vector2
        Dim x As New GTA.Native.Pointer(GetType(Integer))
        Dim y As New GTA.Native.Pointer(GetType(Integer))
        GTA.Native.Function.Call("GET_MOUSE_INPUT", x, y)
        Return New Vector2(x.Value, y.Value)
    End Function

    Public ReadOnly Property game_camera As Camera
        Get
            Return Game.DefaultCamera
        End Get
    End Property

    Public Function isGameKeyDown(ByVal key As GameKey) As Boolean
        Return Game.isGameKeyPressed(key)
    End Function

    ''' <summary>
    ''' Sets mouseWheelState from the wheel's turn since the last read.
    ''' </summary>
    Public Sub updateMouseWheel()
        Dim delta As New GTA.Native.Pointer(GetType(Integer))
        GTA.Native.Function.Call("GET_MOUSE_WHEEL", delta)
        If delta.Value > 0 Then
            mouseWheelState = TMouseWheelState.scrollUp
        ElseIf delta.Value < 0 Then
            mouseWheelState = TMouseWheelState.scrollDown
        Else
            mouseWheelState = TMouseWheelState.none
        End If
    End Sub

    ''' <summary>
    ''' ped Nothing means the player's character. The set is loaded first if it is not.
    ''' </summary>
    Public Sub securePlayAnim(ByVal ped As Ped, ByVal animSet As AnimationSet, ByVal animName As String, ByVal speed As Double, ByVal flags As AnimationFlags)
        If ped Is Nothing Then ped = Game.LocalPlayer.Character
        If Not animSet.isLoaded Then animSet.LoadToMemory()
        ped.Animation.Play(animSet, animName, speed, flags)
    End Sub

    Public Sub setAnimSpeed(ByVal ped As Ped, ByVal animSetName As String, ByVal animName As String, ByVal speed As Double)
        If ped Is Nothing Then ped = Game.LocalPlayer.Character
        GTA.Native.Function.Call("SET_CHAR_ANIM_SPEED", ped, animSetName, animName, speed)
    End Sub

    Public Sub setAnimPercent(ByVal ped As Ped, ByVal animSetName As String, ByVal animName As String, ByVal percent As Double)
        If ped Is Nothing Then ped = Game.LocalPlayer.Character
        GTA.Native.Function.Call("SET_CHAR_ANIM_CURRENT_TIME", ped, animSetName, animName, percent)
    End Sub

    ''' <summary>
    ''' True while the animation plays and has not yet reached the fraction untilTime.
    ''' </summary>
    Public Function isPlayingAnim(ByVal ped As Ped, ByVal animSetName As String, ByVal animName As String, ByVal untilTime As Double) As Boolean
        If ped Is Nothing Then ped = Game.LocalPlayer.Character
        If Not GTA.Native.Function.Call(Of Boolean)("IS_CHAR_PLAYING_ANIM", ped, animSetName, animName) Then Return False
        Dim time As New GTA.Native.Pointer(GetType(Single))
        GTA.Native.Function.Call("GET_CHAR_ANIM_CURRENT_TIME", ped, animSetName, animName, time)
        Return time.Value < untilTime
    End Function

    Public Sub NoLongerNeededSafely(ByVal obj As GTA.Object)
        Try : obj.NoLongerNeeded() : Catch : End Try
    End Sub

    ''' <summary>
    ''' Captures the game's screen area and writes it at fileName, as a JPEG when bJpeg is set and
    ''' as a PNG otherwise. The FileStream lets the backslashes of the path be mapped.
    ''' </summary>
    Public Shared Sub TakeScreenShot(ByVal bJpeg As Boolean, ByVal fileName As String)
        Using bmp As New Bitmap(Game.Resolution.Width, Game.Resolution.Height)
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
                g.CopyFromScreen(0, 0, 0, 0, Game.Resolution)
            End Using
            Using fs As New IO.FileStream(fileName, IO.FileMode.Create)
                bmp.Save(fs, If(bJpeg, Imaging.ImageFormat.Jpeg, Imaging.ImageFormat.Png))
            End Using
        End Using
    End Sub

End Class
