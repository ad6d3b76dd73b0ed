' Stand-in for the game's .NET script hook: native calls. Each call is recorded; the pad, mouse and
' controller natives answer from the host's input, every other one with its type's default.
Namespace GTA.Native

    Public Class Pointer
        Public Value As Object

        Public Sub New(ByVal type As Type)
            Value = Activator.CreateInstance(type)
        End Sub
    End Class

    Public NotInheritable Class [Function]
        Public Shared ReadOnly Calls As New List(Of String)

        Public Shared Sub [Call](ByVal name As String, ByVal ParamArray args() As Object)
            [Call](Of Object)(name, args)
        End Sub

        Public Shared Function [Call](Of T)(ByVal name As String, ByVal ParamArray args() As Object) As T
            Calls.Add(name & "(" & String.Join(", ", args) & ")")
            Select Case name
                Case "IS_BUTTON_PRESSED"
                    ' The pad number in args(0) is ignored, so every pad answers from the same
                    ' held buttons, unlike the game, which reads each pad separately.
                    Return CType(CObj(Game.PadButtonsHeld.Contains(args(1))), T)
                Case "IS_USING_CONTROLLER"
                    Return CType(CObj(Game.PadButtonsHeld.Count > 0 OrElse Game.RightStick.X <> 0 OrElse Game.RightStick.Y <> 0), T)
                Case "GET_POSITION_OF_ANALOGUE_STICKS"
                    args(3).Value = CInt(Game.RightStick.X)
                    args(4).Value = CInt(Game.RightStick.Y)
                Case "GET_MOUSE_INPUT"
                    args(0).Value = CInt(Game.MouseMovement.X)
                    args(1).Value = CInt(Game.MouseMovement.Y)
                    Game.MouseMovement = Nothing
                Case "GET_MOUSE_WHEEL"
                    args(0).Value = Game.MouseWheel
                    Game.MouseWheel = 0
            End Select
            Return Nothing
        End Function
    End Class

End Namespace
