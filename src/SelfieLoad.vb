Imports GTA
Imports System.Windows.Forms

Partial Public Class Selfie

    Public Sub New()
        Interval = 10
        AddHandler Tick, AddressOf general_tick
        AddHandler MyBase.KeyDown, AddressOf keyDown
        AddHandler MyBase.KeyUp, AddressOf keyUp
        AddHandler ConsoleCommand, AddressOf console_CMD
        AddHandler PerFrameDrawing, AddressOf GraphicsEventHandler
        ' These names must match the commands the mods-menu script sends: modMenuAdded as its
        ' answer to add, and mainMenuShow and mainMenuClose when it opens or closes this menu.
        BindScriptCommand("modMenuAdded", AddressOf modMenuAdded)
        BindScriptCommand("mainMenuShow", AddressOf mainMenuShow)
        BindScriptCommand("mainMenuClose", AddressOf mainMenuClose)
    End Sub

    ''' <summary>
    ''' Called by the first tick. Every setting has a default, so a missing settings file or key
    ''' still loads the mod.
    ''' </summary>
    Private Sub loadMod()
        ' The script name picks the settings file, .\Scripts\Selfie files\Selfie.ini, and each
        ' ReadINI below reads that whole file again.
        myNative = New SomeNativeCalls("Selfie")
        myControl = New XControls
        DisplayMessage = New SomeNativeCalls.TDisplayMsg

        With myNative.mainSettings
            ' The default's type chooses the parse: 0.0 is a Double, so a value such as 1.5 is
            ' read in the invariant culture, and an unreadable value falls back to 0.0.
            camZDirOffset = .ReadINI("camZDirOffset", "general", 0.0)
            camHeadingOffset = .ReadINI("camHeadingOffset", "general", 0.0)
            camZDirOffset_b = .ReadINI("camZDirOffset_b", "general", 0.0)
            camHeadingOffset_b = .ReadINI("camHeadingOffset_b", "general", 0.0)
            camZDirOffset_v = .ReadINI("camZDirOffset_v", "general", 0.0)
            camHeadingOffset_v = .ReadINI("camHeadingOffset_v", "general", 0.0)
            zoomAmount = .ReadINI("zoomAmount", "general", 0.0)

            ' A Keys default makes ReadINI parse the value as an enum name, ignoring case, so F10
            ' and f10 both work.
            hkSelfieMenu = .ReadINI("hkSelfieMenu", "general", Keys.F10)
            hkTakeSelfie = .ReadINI("hkTakeSelfie", "general", Keys.P)
            hkHideHUD = .ReadINI("hkHideHUD", "general", Keys.H)
            hkZoomIn = .ReadINI("hkZoomIn", "general", Keys.Add)
            hkZoomOut = .ReadINI("hkZoomOut", "general", Keys.Subtract)
            ' The S suffix makes these Short, so the values come back as Int16, the type XControls
            ' takes for pad buttons.
            xhkTakeSelfie = .ReadINI("xhkTakeSelfie", "general", 14S)
            xhkZoomIn = .ReadINI("xhkZoomIn", "general", 7S)
            xhkZoomOut = .ReadINI("xhkZoomOut", "general", 5S)

            sGUID = .ReadINI("GUID", "general", "6f1c3d2a-8b4e-4a57-9c21-5e0d7b3a9f64")
            sCellPhone = .ReadINI("cellPhoneModel", "general", "amb_mobile_1")
            scriptDisplayName = .ReadINI("scriptDisplayName", "general", "Selfie")
            scriptCommandLine = .ReadINI("scriptCommandLine", "general", "selfie")
        End With

        ' The title needs scriptDisplayName, so the menu is built only after the settings are
        ' read; items show in the order added, and the first starts selected.
        mMenu = New Menuz(scriptDisplayName)
        mMenu.addItem("bPlayerRight", "Player right")
        mMenu.addItem("bPlayerLeft", "Player left")
        mMenu.addItem("bPlayerTop", "Player up")
        mMenu.addItem("bPlayerBottom", "Player down")
        mMenu.addItem("facenormal", "Face: normal")
        mMenu.addItem("facehappy", "Face: happy")
        mMenu.addItem("faceangry", "Face: angry")
        mMenu.addItem("facelookaround", "Face: look around")
        mMenu.addItem("facethink", "Face: think")
        mMenu.addItem("facesurprised", "Face: surprised")
        mMenu.addItem("facewhatever", "Face: whatever")
        mMenu.addItem("facepaina", "Face: pain A")
        mMenu.addItem("facepainb", "Face: pain B")
        mMenu.addItem("facepainc", "Face: pain C")
        mMenu.addItem("pose", "Gun pose")
        mMenu.addItem("switch", "Switch camera")
        mMenu.addItem("take", "Take a photo")
        mMenu.addItem("photos", "Photos")
        mMenu.addItem("close", "Close")

        mPhotos = New Menuz("Photos")
        mPhotos.addItem("close", "Close")

        animset = New AnimationSet("selfie")
        animSetMusicCreate = New AnimationSet("amb@music_create")
        animSetMusicDestroy = New AnimationSet("amb@music_destroy")

        ' The sound is looked up in the mod folder, which the host fills from its Selfie files
        ' folder before creating the script.
        photoSound = New SomeNativeCalls.NIBSoundPlayer(SomeNativeCalls.modFolder & "shutter.wav")
        photoFont = New GTA.Font(24)

        ' The preview sits right of the menu; positions are centres, as the drawing takes them.
        screenCenter = New Vector2(Game.Resolution.Width / 2, Game.Resolution.Height / 2)
        ' At 1280×720 this gives a 576×324 preview centred at 870.4, 360, to the right of the
        ' menu.
        photoSize = New Vector2(Game.Resolution.Width * 0.45, Game.Resolution.Height * 0.45)
        photoPos = New Vector2(Game.Resolution.Width * 0.68, Game.Resolution.Height * 0.5)

        waitForModMenuResponse()

        ' Both flags are set only after every step above has returned, including the wait for the
        ' mods menu.
        bModOK = True
        bModLoaded = True
    End Sub

End Class
