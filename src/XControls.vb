Imports GTA

''' <summary>
''' The game pad (pad 0), read through the game's pad natives.
''' </summary>
Public Class XControls

    Public ReadOnly BUTTON_BUMPER_RIGHT As Int16 = 6
    Public ReadOnly BUTTON_DPAD_UP As Int16 = 8
    Public ReadOnly BUTTON_DPAD_DOWN As Int16 = 9
    Public ReadOnly BUTTON_DPAD_LEFT As Int16 = 10
    Public ReadOnly BUTTON_DPAD_RIGHT As Int16 = 11
    Public ReadOnly BUTTON_A As Int16 = 16
    Public ReadOnly BUTTON_B As Int16 = 17
    Public ReadOnly BUTTON_STICK_RIGHT As Int16 = 19

    Public rightStick As Vector2
    Private buttonsDown As New Generic.HashSet(Of Int16)

    Public Function isButtonDown(ByVal button As Int16) As Boolean
        Return GTA.Native.Function.Call(Of Boolean)("IS_BUTTON_PRESSED", 0, button)
    End Function

    ''' <summary>
    ''' True only at the first check of this button after it went down.
    ''' </summary>
    Public Function isButtonJustPressed(ByVal button As Int16) As Boolean
        If Not isButtonDown(button) Then
            buttonsDown.Remove(button)
            Return False
        End If
        Return buttonsDown.Add(button)
    End Function

    Public Function usingController() As Boolean
        Return GTA.Native.Function.Call(Of Boolean)("IS_USING_CONTROLLER")
    End Function

    ''' <summary>
    ''' Reads the right stick into rightStick, each axis from -128 to 127.
    ''' </summary>
    Public Sub UpdateAnalogueSticksData()
        Dim leftX As New GTA.Native.Pointer(GetType(Integer))
        Dim leftY As New GTA.Native.Pointer(GetType(Integer))
        Dim rightX As New GTA.Native.Pointer(GetType(Integer))
        Dim rightY As New GTA.Native.Pointer(GetType(Integer))
        GTA.Native.Function.Call("GET_POSITION_OF_ANALOGUE_STICKS", 0, leftX, leftY, rightX, rightY)
        rightStick = New Vector2(rightX.Value, rightY.Value)
    End Sub

End Class
