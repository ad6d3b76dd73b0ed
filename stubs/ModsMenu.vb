' Stand-in for the mods-menu script (GUID 54934b85-ffff-ffff-ffff-1051db2f6b29), which lists other
' scripts in its menu. It answers "add" and, when told by the host, sends a registered script the
' commands that show and close that script's menu. Nothing more.
Imports GTA

Public Class ModsMenu
    Inherits Script

    Private registeredGuid As String

    Public Sub New()
        GUID = New Guid("54934b85-ffff-ffff-ffff-1051db2f6b29")
        BindScriptCommand("add", AddressOf add)
    End Sub

    Private Sub add(ByVal sender As Script, ByVal Parameter As ObjectCollection)
        registeredGuid = Parameter(0)
        Game.Console.Print("mods menu: added " & Parameter(1))
        SendScriptCommand(registeredGuid, "modMenuAdded")
    End Sub

    Public Sub Show()
        SendScriptCommand(registeredGuid, "mainMenuShow")
    End Sub

    Public Sub Close()
        SendScriptCommand(registeredGuid, "mainMenuClose")
    End Sub
End Class
