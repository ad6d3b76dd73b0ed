' Stand-in for the game's .NET script hook: the base class of a script. The host (the example or a
' test) raises its events; script commands go straight to the script that bound them.
Imports System.Windows.Forms

Namespace GTA

    Public Delegate Sub ScriptCommandDelegate(ByVal sender As Script, ByVal Parameter As ObjectCollection)

    Public MustInherit Class Script
        Public Shared ReadOnly All As New List(Of Script)

        Public GUID As Guid
        Public Interval As Integer
        Private ReadOnly commands As New Dictionary(Of String, ScriptCommandDelegate)

        Public Event Tick As EventHandler
        Public Event KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Public Event KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        Public Event ConsoleCommand(ByVal sender As Object, ByVal e As ConsoleEventArgs)
        Public Event PerFrameDrawing(ByVal sender As Object, ByVal e As GraphicsEventArgs)

        Public Sub New()
            All.Add(Me)
        End Sub

        Public ReadOnly Property Player As Player
            Get
                Return Game.LocalPlayer
            End Get
        End Property

        Public Sub Wait(ByVal ms As Integer)
            Game.WaitInCurrentScript(ms)
        End Sub

        ''' <summary>
        ''' In this stub any object that is not Nothing counts as existing; the script hook's own
        ''' check also asks the game whether the object is still there.
        ''' </summary>
        Public Shared Function Exists(ByVal obj As Object) As Boolean
            Return obj IsNot Nothing
        End Function

        Public Sub BindScriptCommand(ByVal command As String, ByVal handler As ScriptCommandDelegate)
            commands(command) = handler
        End Sub

        Public Function SendScriptCommand(ByVal scriptGuid As String, ByVal command As String, ByVal ParamArray parameters() As Object) As Boolean
            Dim target As New Guid(scriptGuid)
            For Each s As Script In All.ToArray()
                If s.GUID = target AndAlso s.commands.ContainsKey(command) Then
                    s.commands(command)(Me, New ObjectCollection(parameters))
                    Return True
                End If
            Next
            Return False
        End Function

        ' The host's calls.
        Public Sub DoTick()
            RaiseEvent Tick(Me, EventArgs.Empty)
        End Sub

        Public Sub DoKey(ByVal key As Keys, ByVal down As Boolean)
            If down Then
                RaiseEvent KeyDown(Me, New KeyEventArgs(key))
            Else
                RaiseEvent KeyUp(Me, New KeyEventArgs(key))
            End If
        End Sub

        Public Sub DoConsole(ByVal command As String)
            RaiseEvent ConsoleCommand(Me, New ConsoleEventArgs(command))
        End Sub

        Public Sub DoDraw(ByVal g As Graphics)
            RaiseEvent PerFrameDrawing(Me, New GraphicsEventArgs(g))
        End Sub
    End Class

    Public Class ObjectCollection
        Inherits List(Of Object)

        Public Sub New(ByVal items As IEnumerable(Of Object))
            MyBase.New(items)
        End Sub
    End Class

    Public Class KeyEventArgs
        Inherits EventArgs
        Public ReadOnly Key As Keys

        Public Sub New(ByVal pKey As Keys)
            Key = pKey
        End Sub
    End Class

    Public Class ConsoleEventArgs
        Inherits EventArgs
        Public ReadOnly Command As String

        Public Sub New(ByVal pCommand As String)
            Command = pCommand
        End Sub
    End Class

    Public Class GraphicsEventArgs
        Inherits EventArgs
        Public ReadOnly Graphics As Graphics

        Public Sub New(ByVal g As Graphics)
            Graphics = g
        End Sub
    End Class

End Namespace
