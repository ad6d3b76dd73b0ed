' Stand-in for the game's .NET script hook: the game's state that a script sets and reads back, and
' the input that the host feeds it. No physics, no drawing to a window, no game logic.
Imports System.Drawing
Imports System.Windows.Forms

Namespace GTA

    Public NotInheritable Class Game
        Public Shared ReadOnly Console As New GameConsole
        ''' <summary>
        ''' Resolution is fixed at 1280×720 in this stub, while the real one is the game's screen
        ''' size.
        ''' </summary>
        Public Shared ReadOnly Resolution As New Size(1280, 720)
        Public Shared TimeScale As Single
        Public Shared LocalPlayer As Player
        Public Shared DefaultCamera As Camera
        Public Shared CurrentCamera As Camera

        ' Input fed by the host: held keys, game keys and pad buttons, the right stick, and the mouse
        ' movement and wheel turn that the next read takes.
        Public Shared ReadOnly KeysHeld As New HashSet(Of Keys)
        Public Shared ReadOnly GameKeysHeld As New HashSet(Of Integer)
        Public Shared ReadOnly PadButtonsHeld As New HashSet(Of Integer)
        Public Shared RightStick As Vector2
        Public Shared MouseMovement As Vector2
        Public Shared MouseWheel As Integer

        Shared Sub New()
            Reset()
        End Sub

        ''' <summary>A new game: no scripts, the player on foot, no input.</summary>
        Public Shared Sub Reset()
            Script.All.Clear()
            World.Objects.Clear()
            Native.Function.Calls.Clear()
            Console.Lines.Clear()
            KeysHeld.Clear()
            GameKeysHeld.Clear()
            PadButtonsHeld.Clear()
            RightStick = Nothing
            MouseMovement = Nothing
            MouseWheel = 0
            TimeScale = 1
            LocalPlayer = New Player
            DefaultCamera = New Camera
            CurrentCamera = DefaultCamera
        End Sub

        Public Shared Function isKeyPressed(ByVal key As Keys) As Boolean
            Return KeysHeld.Contains(key)
        End Function

        Public Shared Function isGameKeyPressed(ByVal key As GameKey) As Boolean
            Return GameKeysHeld.Contains(key)
        End Function

        ''' <summary>
        ''' This stub sleeps the calling thread, unlike the game, which runs on meanwhile; since the
        ''' host ticks every script on one thread, nothing else ticks or draws during the wait.
        ''' </summary>
        Public Shared Sub WaitInCurrentScript(ByVal ms As Integer)
            Threading.Thread.Sleep(ms)
        End Sub
    End Class

    Public Class GameConsole
        Public ReadOnly Lines As New List(Of String)

        Public Sub Print(ByVal text As String)
            Lines.Add(text)
        End Sub
    End Class

    Public Class Player
        Public ReadOnly Character As New Ped
        Public CanControlCharacter As Boolean = True
        Public IgnoredByEveryone As Boolean
    End Class

    Public Class Ped
        Public Position As Vector3
        Public Heading As Single
        Public Health As Integer = 100
        Public isRagdoll, isInWater, isGettingIntoAVehicle As Boolean
        Public CurrentVehicle As Vehicle
        Public ReadOnly Animation As New PedAnimation
        Public ReadOnly Weapons As New WeaponCollection
        Public ReadOnly Task As PedTasks

        Public Sub New()
            Task = New PedTasks(Animation)
        End Sub

        ' Bones have no skeleton here: each stands at the ped's position.
        Public Function GetBonePosition(ByVal bone As Bone) As Vector3
            Return Position
        End Function

        Public Function GetOffsetPosition(ByVal offset As Vector3) As Vector3
            Return Position + offset
        End Function
    End Class

    ''' <summary>The animation last played on a ped.</summary>
    Public Class PedAnimation
        Friend playing As String

        ''' <summary>
        ''' Speed and flags are ignored here; only the set and the name are kept, for isPlaying to
        ''' compare.
        ''' </summary>
        Public Sub Play(ByVal animSet As AnimationSet, ByVal name As String, ByVal speed As Single, ByVal flags As AnimationFlags)
            playing = animSet.Name & "/" & name
        End Sub

        Public Function isPlaying(ByVal animSet As AnimationSet, ByVal name As String) As Boolean
            Return playing = animSet.Name & "/" & name
        End Function
    End Class

    Public Class PedTasks
        Private ReadOnly animation As PedAnimation

        Friend Sub New(ByVal pAnimation As PedAnimation)
            animation = pAnimation
        End Sub

        Public Sub ClearAllImmediately()
            animation.playing = Nothing
        End Sub
    End Class

    Public Class WeaponCollection
        Public Current As Weapon

        Default Public ReadOnly Property Item(ByVal weapon As Weapon) As WeaponSlot
            Get
                Return New WeaponSlot(Me, weapon)
            End Get
        End Property

        Public ReadOnly Property Unarmed As WeaponSlot
            Get
                Return Item(Weapon.Unarmed)
            End Get
        End Property
    End Class

    Public Class WeaponSlot
        Private ReadOnly owner As WeaponCollection
        Private ReadOnly weapon As Weapon

        Friend Sub New(ByVal pOwner As WeaponCollection, ByVal pWeapon As Weapon)
            owner = pOwner
            weapon = pWeapon
        End Sub

        Public Sub [Select]()
            owner.Current = weapon
        End Sub
    End Class

    Public Class Vehicle
        Public ReadOnly Model As Model

        Public Sub New(ByVal pModel As Model)
            Model = pModel
        End Sub
    End Class

    Public Class Model
        Public ReadOnly isBike As Boolean

        Public Sub New(ByVal bike As Boolean)
            isBike = bike
        End Sub
    End Class

    Public Class [Object]
        Public ReadOnly ModelName As String
        Public Position As Vector3
        Public Visible As Boolean = True

        Public Sub New(ByVal model As String)
            ModelName = model
        End Sub

        ''' <summary>
        ''' Empty in this stub: nothing is attached and Position stays where the object was created,
        ''' unlike the game, where the object follows the ped's bone.
        ''' </summary>
        Public Sub AttachToPed(ByVal ped As Ped, ByVal bone As Bone, ByVal offset As Vector3, ByVal rotation As Vector3)
        End Sub

        Public Sub Detach()
        End Sub

        Public Sub NoLongerNeeded()
        End Sub
    End Class

    Public NotInheritable Class World
        Public Shared ReadOnly Objects As New List(Of [Object])

        ''' <summary>
        ''' In this stub only objects made through CreateObject are found, not the world's other
        ''' objects.
        ''' </summary>
        Public Shared Function GetAllObjects(ByVal model As String) As [Object]()
            Return Objects.FindAll(Function(o) o.ModelName = model).ToArray()
        End Function

        Public Shared Function CreateObject(ByVal model As String, ByVal position As Vector3) As [Object]
            Dim obj As New [Object](model) With {.Position = position}
            Objects.Add(obj)
            Return obj
        End Function
    End Class

    Public Class Camera
        Public FOV As Single
        Public Heading As Single
        Public Direction As Vector3
        Public isActive As Boolean

        Public Sub Activate()
            isActive = True
            Game.CurrentCamera = Me
        End Sub

        Public Sub Deactivate()
            isActive = False
            Game.CurrentCamera = Game.DefaultCamera
        End Sub
    End Class

    Public Class AnimationSet
        Public ReadOnly Name As String
        Public isLoaded As Boolean

        Public Sub New(ByVal pName As String)
            Name = pName
        End Sub

        Public Sub LoadToMemory()
            isLoaded = True
        End Sub
    End Class

End Namespace
