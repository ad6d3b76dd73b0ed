Imports GTA
Imports System.Windows.Forms

''' <summary>
''' The host's part: installs the mod's files into .\Scripts, creates the scripts, raises their
''' events in a loop and feeds them the input that each line of standard input names. After each
''' line it prints what the last frame drew, what the game console printed and the natives called.
''' </summary>
Public Module Program

    Public mods As ModsMenu
    Public lastFrame As New GTA.Graphics

    Sub Main()
        Start()
        Dim line As String = Console.ReadLine()
        Do While line IsNot Nothing
            Feed(line)
            Report()
            line = Console.ReadLine()
        Loop
    End Sub

    ''' <summary>A new game with the scripts loaded, in the current folder as the game's.</summary>
    Public Sub Start()
        Game.Reset()
        My.Computer.FileSystem.CopyDirectory(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Selfie files"), IO.Path.Combine("Scripts", "Selfie files"), True)
        mods = New ModsMenu
        Dim selfieScript As New Selfie
        Frames(100)
    End Sub

    ''' <summary>Ticks and draws every script, frame after frame, for ms milliseconds (at least once).</summary>
    Public Sub Frames(ByVal ms As Integer)
        Dim endTime As Date = Now.AddMilliseconds(ms)
        Do
            lastFrame = New GTA.Graphics
            For Each s As Script In Script.All.ToArray()
                s.DoTick()
            Next
            For Each s As Script In Script.All.ToArray()
                s.DoDraw(lastFrame)
            Next
            Threading.Thread.Sleep(10)
        Loop While Now < endTime
    End Sub

    Private Sub Key(ByVal k As Keys, ByVal down As Boolean)
        If down Then Game.KeysHeld.Add(k) Else Game.KeysHeld.Remove(k)
        For Each s As Script In Script.All.ToArray()
            s.DoKey(k, down)
        Next
    End Sub

    Private Sub Hold(ByVal held As HashSet(Of Integer), ByVal words As String())
        held.Add(words(1))
        Frames(If(words.Length > 2, CInt(words(2)), 100))
        held.Remove(words(1))
    End Sub

    Public Sub Feed(ByVal line As String)
        Dim w As String() = line.Trim().Split(" "c)
        Select Case w(0)
            Case "key", "hold"
                Dim k As Keys = [Enum].Parse(GetType(Keys), w(1), True)
                Key(k, True)
                Frames(If(w(0) = "hold", CInt(w(2)), 0))
                Key(k, False)
            Case "gamekey"
                Hold(Game.GameKeysHeld, w)
            Case "pad"
                Hold(Game.PadButtonsHeld, w)
            Case "stick"
                Game.RightStick = New Vector2(w(1), w(2))
            Case "mouse"
                Game.MouseMovement = New Vector2(w(1), w(2))
            Case "wheel"
                Game.MouseWheel = If(w(1) = "up", 1, -1)
            Case "console"
                For Each s As Script In Script.All.ToArray()
                    s.DoConsole(line.Trim().Substring(8))
                Next
            Case "vehicle"
                Game.LocalPlayer.Character.CurrentVehicle = If(w(1) = "none", Nothing, New Vehicle(New Model(w(1) = "bike")))
            Case "mods"
                If w(1) = "show" Then mods.Show() Else mods.Close()
            Case "wait"
                Frames(w(1))
        End Select
        Frames(150)
    End Sub

    Private Sub Report()
        Console.WriteLine("drew:")
        For Each d As String In lastFrame.Drawn
            Console.WriteLine("  " & d)
        Next
        Console.WriteLine("console:")
        For Each c As String In Game.Console.Lines
            Console.WriteLine("  " & c)
        Next
        Console.WriteLine("natives:")
        For Each n As String In Native.Function.Calls.Distinct()
            Console.WriteLine("  " & n)
        Next
        Game.Console.Lines.Clear()
        Native.Function.Calls.Clear()
    End Sub

End Module
