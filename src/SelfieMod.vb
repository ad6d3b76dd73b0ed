' Runs a selfie camera for the player character, along with a browser for the saved photos.
' showMenu and startCam attach a scripted camera to the player ped and pose the character with an
' animation frozen at animTime. takeAPhoto only schedules a capture, and scheduledSS takes the
' screenshot on a later tick, once the HUD has been hidden for more than 100 ms. general_tick
' drives all per-frame work in a fixed order: menu ticks, flash fade, pending capture, the 100 ms
' timer (deletion, auto-cancel, pose restore) and camTick (camera follow, pose scrubbing, zoom,
' HUD hiding). Key presses and menu activations all pass through fakeKeyDown, which dispatches on
' menu item names; GraphicsEventHandler draws messages, menus and the photo preview from the same
' shared state.
Imports GTA
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class Selfie
    Inherits GTA.Script

    ''' <summary>
    ''' scriptDisplayName and scriptCommandLine name the entry sent to the mod menu and the console
    ''' command. sGUID is parsed into a Guid in waitForModMenuResponse.
    ''' </summary>
    Dim scriptDisplayName As String
    Dim scriptCommandLine As String
    Dim sGUID As String
    ''' <summary>
    ''' Key, console and tick handling all return early unless both bModOK and bModLoaded are true.
    ''' While bModLoaded is false, general_tick only calls loadMod.
    ''' </summary>
    Dim bModOK As Boolean

    ''' <summary>
    ''' These helpers are Shared, so every Selfie instance uses the same ones. msg is Shared and
    ''' needs DisplayMessage to be assigned before it is called.
    ''' </summary>
    Private Shared TRandom As Random
    Private Shared myNative As SomeNativeCalls
    Private Shared OH As ObjectsHandler
    Private Shared myControl As XControls
    Private Shared DisplayMessage As SomeNativeCalls.TDisplayMsg

    Private mMenu As Menuz
    Private mPhotos As Menuz

    Dim bModLoaded As Boolean
    Dim timerLoadMod As Date

    ''' <summary>
    ''' Shared list of loaded photos. TPhoto adds itself here from its constructor, so list order is
    ''' construction order.
    ''' </summary>
    Private Shared photos As New Generic.List(Of TPhoto)
    Dim camAux As Camera
    ''' <summary>
    ''' Offset of the field of view from 65 degrees, saved to the INI by changeZoom. The clamp there
    ''' keeps it between -29 and 12.
    ''' </summary>
    Dim zoomAmount As Double
    Dim bHoldingGun As Boolean
    Dim screenCenter As Vector2
    ''' <summary>
    ''' Non-Nothing means a photo is being previewed. It enables preview drawing, hold-to-delete and
    ''' Left/Right/T navigation.
    ''' </summary>
    Dim actualPhotoOnScreen As TPhoto
    ''' <summary>
    ''' deletePhotoTick sets this to Now on every 100 ms check while the delete input is released,
    ''' so a hold is timed from its start.
    ''' </summary>
    Dim timeDeletingPhoto As Date
    Dim photoPos As Vector2
    Dim photoSize As Vector2
    Dim photoPreviewFullScreenMode As Boolean
    Dim photoFont As GTA.Font

    Dim hkSelfieMenu As Keys
    Dim hkTakeSelfie As Keys
    Dim hkHideHUD As Keys
    Dim hkZoomIn As Keys
    Dim hkZoomOut As Keys
    Dim xhkTakeSelfie As Int16
    Dim xhkZoomIn As Int16
    ''' <summary>
    ''' Controller button ids checked with myControl.isButtonDown, unlike the hk* fields, which are
    ''' keyboard keys.
    ''' </summary>
    Dim xhkZoomOut As Int16
    Dim bAddedToModsList As Boolean
    Dim bDrawScreenFill As Boolean
    Dim photoSound As SomeNativeCalls.NIBSoundPlayer
    ''' <summary>
    ''' Together with timeWaitTakeAPhoto and photoFileName, this flag is the handoff between
    ''' takeAPhoto, which sets it, and scheduledSS, which captures and then clears it.
    ''' </summary>
    Dim bTakeAPhotoInProcess As Boolean
    Dim timeWaitTakeAPhoto As Date
    Dim photoFileName As String

    Dim cellPhone As GTA.Object
    Dim sCellPhone As String

    ''' <summary>
    ''' Camera aim offsets in three sets: on foot (no suffix), on a bike (_b) and in another vehicle
    ''' (_v). Heading changes in steps of 5 and Z direction in steps of 2 degrees in radians.
    ''' updateCameraPos applies them only in selfie mode.
    ''' </summary>
    Dim camHeadingOffset As Double
    Dim camZDirOffset As Double
    Dim camHeadingOffset_b As Double
    Dim camZDirOffset_b As Double
    Dim camHeadingOffset_v As Double
    Dim camZDirOffset_v As Double
    ''' <summary>
    ''' camTick refreshes these fields each tick. startCam declares locals with the same state
    ''' instead of reading them.
    ''' </summary>
    Dim playerInVehicle As Boolean
    Dim playerInBike As Boolean

    Dim animset As AnimationSet
    Dim animSetMusicCreate As AnimationSet
    Dim animSetMusicDestroy As AnimationSet

    ''' <summary>
    ''' Percentage of the pose animation at which it is held. startCam resets it to 0.5, and camTick
    ''' scrubs it within 0.01 to 0.95.
    ''' </summary>
    Dim animTime As Double
    Dim sAnim As String
    ''' <summary>
    ''' Alpha of the white flash. It is set to 100 after a capture and lowered by 5 per tick in
    ''' screenFadeTick.
    ''' </summary>
    Dim screenFadeAmount As Double
    Dim bSpiderSenseScreenEffect As Boolean

    Dim timer100ms As Date
    ''' <summary>
    ''' Chooses which aim formula updateCameraPos uses. Only selfie mode applies the per-vehicle
    ''' offsets and the extra height on foot.
    ''' </summary>
    Dim bSelfieMode As Boolean
    ''' <summary>
    ''' Recorded in startCam. camTick reselects this weapon on every tick while the camera is
    ''' active.
    ''' </summary>
    Dim weaponToKeep As Weapon
    ''' <summary>
    ''' Limits re-playing a stopped pose animation to once every 2 seconds.
    ''' </summary>
    Dim timeRestoreAnimPlayback As Date
    ''' <summary>
    ''' Set when game key 2 is pressed. For 3 seconds afterwards the pose is restored without
    ''' checking the height above ground.
    ''' </summary>
    Dim timeIgnoreCam As Date
    ''' <summary>
    ''' Sampled every 100 ms. camTick does nothing while it is true.
    ''' </summary>
    Dim gettingIntoVeh As Boolean
    ''' <summary>
    ''' Edge-detection state for game key 1090, so camTick clears tasks only once per press and once
    ''' per release.
    ''' </summary>
    Dim bCancelMoveAnim As Boolean
    ''' <summary>
    ''' Read every tick from hkHideHUD. While true, the main menu tick and all drawing in
    ''' GraphicsEventHandler are skipped.
    ''' </summary>
    Dim bHideHUD As Boolean
    ''' <summary>
    ''' Records that hiding the HUD froze time and player control, so the first tick without it
    ''' restores a TimeScale of 1 and control.
    ''' </summary>
    Dim bResetPlayerControl As Boolean

    ''' <summary>
    ''' camDir and camPos are eased toward their targets on each updateCameraPos call. camPos is an
    ''' offset from the ped in world axes, built as a bone position minus the ped position.
    ''' </summary>
    Dim camDir As Vector3
    Dim camPos As Vector3
    Dim camFOV As Double


    ''' <summary>
    ''' Loads one jpg into a texture and, if a sidecar file named after it with ".txt" exists, reads
    ''' that as the description. The photo is added to the shared list only after both reads
    ''' succeed. Every exception is swallowed, so an unreadable file simply does not appear.
    ''' </summary>
    Private Class TPhoto
        Public fileName As String
        Public description As String
        Public photoTexture As Texture

        Public Sub New(ByVal pFile As String)
            Try
                fileName = pFile
                photoTexture = New Texture(IO.File.ReadAllBytes(fileName))

                If IO.File.Exists(fileName & ".txt") Then
                    description = IO.File.ReadAllText(fileName & ".txt")
                End If

                photos.Add(Me)
            Catch : End Try
        End Sub
    End Class



    ''' <summary>
    ''' Rebuilds the photo list from disk. It clears the current selection first, so no preview
    ''' points at a photo that is no longer in the list. The order comes from GetFiles, which this
    ''' code does not sort.
    ''' </summary>
    Private Sub loadPhotos()
        msg("Loading photos...", 5000)
        ' Gives the "Loading photos..." message a moment on screen before the file work starts;
        ' the final msg call with an empty string clears it.
        SomeNativeCalls.waitEx(500)
        actualPhotoOnScreen = Nothing
        photos.Clear()
        Try
            If Not IO.Directory.Exists(".\Scripts\Selfie files\Photos\") Then IO.Directory.CreateDirectory(".\Scripts\Selfie files\Photos\")

            Dim myDirectoryInfo As New IO.DirectoryInfo(".\Scripts\Selfie files\Photos\")
            Dim photoFiles As IO.FileInfo() = myDirectoryInfo.GetFiles("photo_*.jpg")

            For Each pFile As IO.FileInfo In photoFiles
                ' Constructing the photo is enough: the constructor adds it to photos.
                Try : Dim p As New TPhoto(pFile.FullName) : Catch : End Try
            Next


        Catch : End Try
        msg("", 100)
    End Sub

    ''' <summary>
    ''' Called about every 100 ms from timer100msTick. Holding Delete or clicking the right stick
    ''' deletes the previewed photo after the countdown.
    ''' </summary>
    Private Sub deletePhotoTick()
        If actualPhotoOnScreen Is Nothing Then Exit Sub
        If Not Game.isKeyPressed(Keys.Delete) AndAlso Not myControl.isButtonDown(myControl.BUTTON_STICK_RIGHT) Then
            timeDeletingPhoto = Now
        Else
            Dim secsToDelete As Int16 = 2
            ' The Double result is rounded when stored in Int16. Held 1.3 s gives 0.7 and shows "1
            ' sec". At 1.5 s, 0.5 rounds to even 0, so deletion starts once roughly 1.5 s have
            ' passed.
            Dim secs As Int16 = secsToDelete - Now.Subtract(timeDeletingPhoto).TotalSeconds
            If secs <= 0 Then 'Borrar foto!
                ' The index is taken before removal so that the following photo, which slides into
                ' that slot, can be selected afterwards.
                Dim idx As Int32 = photos.IndexOf(actualPhotoOnScreen)
                Try
                    IO.File.Delete(actualPhotoOnScreen.fileName)
                    SomeNativeCalls.waitEx(250)
                    ' The file's absence is checked after a short wait. If the delete did not
                    ' take, the photo stays in the list and idx still points at it, so it stays
                    ' selected.
                    If Not IO.File.Exists(actualPhotoOnScreen.fileName) Then
                        msg("Photo deleted.")
                        Dim oldPhoto As TPhoto = actualPhotoOnScreen
                        actualPhotoOnScreen = Nothing
                        photos.Remove(oldPhoto)
                    Else
                        msg("Photo not deleted, file still there o.O")
                    End If
                Catch ex As Exception
                    msg("Error deleting photo: " & ex.Message)
                End Try
                SomeNativeCalls.waitEx(1500)
                ' Restarting the timer means a key that is still held needs another full hold to
                ' delete the next photo.
                timeDeletingPhoto = Now

                ' With photos A, B and C, deleting B (idx 1) leaves [A, C] and selects C. Deleting
                ' C (idx 2) leaves two photos, and since 2 > 1 it wraps to A. An empty list
                ' returns to the camera menu.
                If idx <= photos.Count - 1 Then 'A next sibling photo, select it
                    actualPhotoOnScreen = photos(idx)
                Else
                    If photos.Count > 0 Then 'No next, but count > 0, so select the first photo
                        actualPhotoOnScreen = photos(0)
                    Else 'No more photos, go back to the menu
                        showMenu()
                    End If
                End If

            Else
                msg("Deleting the photo in " & secs & " sec.", 200)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Registers this script with the mod menu script through SendScriptCommand under the GUID.
    ''' Wait(100) yields so modMenuAdded can set bAddedToModsList when the reply arrives.
    ''' </summary>
    Private Sub waitForModMenuResponse()
        Try
            GUID = New Guid(sGUID)
            Dim startTime As Date = Now

            ' The "add" request is resent every 100 ms until modMenuAdded sets the flag or 1 s
            ' passes, so about ten tries. An sGUID that is not a valid Guid throws before any
            ' attempt and is reported.
            While Not bAddedToModsList AndAlso Now.Subtract(startTime).TotalMilliseconds < 1000
                SendScriptCommand("54934b85-ffff-ffff-ffff-1051db2f6b29", "add", GUID.ToString, scriptDisplayName, "")
                Wait(100)
            End While

        Catch ex As Exception
            SomeNativeCalls.debugMsg(myNative.getScriptName & " error adding menu item: " & ex.Message, 5000, True, True, "")
        End Try
    End Sub

    Private Sub modMenuAdded(ByVal sender As GTA.Script, ByVal Parameter As GTA.ObjectCollection)
        bAddedToModsList = True
    End Sub

    ''' <summary>
    ''' Returns from any state to the live camera menu. It ends the preview, puts the phone away if
    ''' the camera was active, and hides both menus. The menu reappears only if startCam succeeds;
    ''' startCam returns False while the player is entering a vehicle or if no camera could be
    ''' created.
    ''' </summary>
    Private Sub showMenu()
        actualPhotoOnScreen = Nothing
        deactivate(False)
        mPhotos.Hide()
        mMenu.Hide()
        If startCam() Then
            mMenu.Show()
        End If
    End Sub

    Private Sub mainMenuShow(sender As GTA.Script, Parameter As ObjectCollection)
        showMenu()
    End Sub

    ''' <summary>
    ''' Only hides the menu; an active camera stays active.
    ''' </summary>
    Private Sub mainMenuClose(sender As GTA.Script, Parameter As ObjectCollection)
        mMenu.Hide()
    End Sub

    ''' <summary>
    ''' The text is drawn later by DisplayMessage.Tick in GraphicsEventHandler. Callers pass an
    ''' empty string with a short time to blank it.
    ''' </summary>
    Public Shared Sub msg(ByVal smsg As String, Optional ByVal time As Integer = 3000)
        DisplayMessage.Display(smsg, time)
    End Sub

    ''' <summary>
    ''' Prints through the game's own text native. This code calls it only with an empty string, to
    ''' clear that text during captures and HUD hiding.
    ''' </summary>
    Private Sub msgEx(ByVal smsg As String, Optional ByVal time As Integer = 3000)
        GTA.Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", smsg, time, 1)
    End Sub

    ''' <summary>
    ''' Forwards to fakeKeyDown so real key presses and the Enter that general_tick injects share
    ''' one dispatcher.
    ''' </summary>
    Private Sub keyDown(ByVal sender As Object, ByVal e As GTA.KeyEventArgs)
        If Not bModOK OrElse Not bModLoaded Then Exit Sub
        fakeKeyDown(e.Key)
    End Sub


    ''' <summary>
    ''' All six offsets are written every time, whichever set changed.
    ''' </summary>
    Private Sub saveCamOffset()
        myNative.mainSettings.WriteINI("camZDirOffset", "general", camZDirOffset)
        myNative.mainSettings.WriteINI("camHeadingOffset", "general", camHeadingOffset)
        myNative.mainSettings.WriteINI("camZDirOffset_b", "general", camZDirOffset_b)
        myNative.mainSettings.WriteINI("camHeadingOffset_b", "general", camHeadingOffset_b)
        myNative.mainSettings.WriteINI("camZDirOffset_v", "general", camZDirOffset_v)
        myNative.mainSettings.WriteINI("camHeadingOffset_v", "general", camHeadingOffset_v)
    End Sub

    ''' <summary>
    ''' Moves back with wrap-around: with three photos, index 0 goes to -1 and wraps to 2. nextPhoto
    ''' mirrors this, so 2 goes to 3 and wraps to 0.
    ''' </summary>
    Private Sub previousPhoto()
        Dim idx As Int16 = photos.IndexOf(actualPhotoOnScreen)
        idx -= 1
        If idx < 0 Then idx = photos.Count - 1
        actualPhotoOnScreen = photos(idx)
    End Sub

    Private Sub nextPhoto()
        Dim idx As Int16 = photos.IndexOf(actualPhotoOnScreen)
        idx += 1
        If idx > photos.Count - 1 Then idx = 0
        actualPhotoOnScreen = photos(idx)
    End Sub

    ''' <summary>
    ''' Dispatch order matters. The menu hotkey opens the menu and stops. Preview navigation does
    ''' not stop, so the same key still reaches a menu. The selfie hotkey fires only while the
    ''' camera is active. Finally the key goes to the photo menu or the main menu, and a true
    ''' keydown result counts as activating the current item.
    ''' </summary>
    Private Sub fakeKeyDown(ByVal key As Keys)
        If Not bModOK OrElse Not bModLoaded Then Exit Sub

        If key = hkSelfieMenu AndAlso Not mMenu.bMenuON Then
            showMenu()
            Exit Sub
        End If

        If actualPhotoOnScreen IsNot Nothing Then
            If key = Keys.T Then 'Toggle full screen photo preview
                toggleFullScreen()
            ElseIf key = Keys.Left Then
                previousPhoto()
            ElseIf key = Keys.Right Then
                nextPhoto()
            End If
        End If

        If key = hkTakeSelfie AndAlso Exists(camAux) AndAlso camAux.isActive Then
            takeAPhoto()
            Exit Sub
        End If

        If mPhotos.bMenuON Then
            If key = hkZoomIn Then
                ' A lower field of view zooms in, so hkZoomIn subtracts 2 degrees and hkZoomOut
                ' adds 2.
                changeZoom(-2)
            ElseIf key = hkZoomOut Then
                changeZoom(2)
            End If

            If mPhotos.keydown(key) Then
                If mPhotos.actualItem.name = "close" Then
                    showMenu()
                End If
            ElseIf key = Keys.Back Then
                showMenu()
            End If

        ElseIf mMenu.bMenuON Then
            If mMenu.keydown(key) Then
                ' Each arrow item adjusts only the offset set for the current state (bike, other
                ' vehicle or on foot) and saves it at once.
                If mMenu.actualItem.name = "bPlayerRight" Then
                    If playerInBike Then
                        camHeadingOffset_b += 5
                    ElseIf playerInVehicle Then
                        camHeadingOffset_v += 5
                    Else
                        camHeadingOffset += 5
                    End If
                    saveCamOffset()
                ElseIf mMenu.actualItem.name = "bPlayerLeft" Then
                    If playerInBike Then
                        camHeadingOffset_b -= 5
                    ElseIf playerInVehicle Then
                        camHeadingOffset_v -= 5
                    Else
                        camHeadingOffset -= 5
                    End If
                    saveCamOffset()

                ElseIf mMenu.actualItem.name = "bPlayerTop" Then
                    If playerInBike Then
                        ' Two degrees in radians is about 0.0349. updateCameraPos scales the Z
                        ' offset by 0.5, so each press moves the aim point about 0.017 vertically.
                        camZDirOffset_b -= Helper.DegreeToRadian(2)
                    ElseIf playerInVehicle Then
                        camZDirOffset_v -= Helper.DegreeToRadian(2)
                    Else
                        camZDirOffset -= Helper.DegreeToRadian(2)
                    End If
                    saveCamOffset()

                ElseIf mMenu.actualItem.name = "bPlayerBottom" Then
                    If playerInBike Then
                        camZDirOffset_b += Helper.DegreeToRadian(2)
                    ElseIf playerInVehicle Then
                        camZDirOffset_v += Helper.DegreeToRadian(2)
                    Else
                        camZDirOffset += Helper.DegreeToRadian(2)
                    End If
                    saveCamOffset()

                ElseIf mMenu.actualItem.name = "facenormal" Then
                    ' The face items each play a clip from the FACIALS@M_HI set; only the clip
                    ' name differs between them.
                    GTA.Native.Function.Call( _
                   "TASK_PLAY_ANIM_FACIAL", Player.Character, "PLYR_MOOD_NORMAL", "FACIALS@M_HI", 1.0, 1, 0, -1)

                ElseIf mMenu.actualItem.name = "facehappy" Then
                    GTA.Native.Function.Call( _
                   "TASK_PLAY_ANIM_FACIAL", Player.Character, "PLYR_MOOD_HAPPY", "FACIALS@M_HI", 1.0, 1, 0, -1)

                ElseIf mMenu.actualItem.name = "faceangry" Then
                    GTA.Native.Function.Call( _
                   "TASK_PLAY_ANIM_FACIAL", Player.Character, "PLYR_MOOD_ANGRY", "FACIALS@M_HI", 1.0, 1, 0, -1)

                ElseIf mMenu.actualItem.name = "facelookaround" Then
                    GTA.Native.Function.Call( _
                   "TASK_PLAY_ANIM_FACIAL", Player.Character, "lookaround", "FACIALS@M_HI", 1.0, 1, 0, -1)

                ElseIf mMenu.actualItem.name = "facethink" Then
                    GTA.Native.Function.Call( _
                   "TASK_PLAY_ANIM_FACIAL", Player.Character, "gest_think_loop", "FACIALS@M_HI", 1.0, 1, 0, -1)

                ElseIf mMenu.actualItem.name = "facesurprised" Then
                    GTA.Native.Function.Call( _
                   "TASK_PLAY_ANIM_FACIAL", Player.Character, "gest_surprised_loop", "FACIALS@M_HI", 1.0, 1, 0, -1)

                ElseIf mMenu.actualItem.name = "facewhatever" Then
                    GTA.Native.Function.Call( _
                   "TASK_PLAY_ANIM_FACIAL", Player.Character, "whatever", "FACIALS@M_HI", 1.0, 1, 0, -1)

                ElseIf mMenu.actualItem.name = "facepaina" Then
                    GTA.Native.Function.Call( _
                    "TASK_PLAY_ANIM_FACIAL", Player.Character, "angry_a", "FACIALS@M_HI", 1.0, 1, 0, -1)

                ElseIf mMenu.actualItem.name = "facepainb" Then
                    GTA.Native.Function.Call( _
                    "TASK_PLAY_ANIM_FACIAL", Player.Character, "angry_b", "FACIALS@M_HI", 1.0, 1, 0, -1)

                ElseIf mMenu.actualItem.name = "facepainc" Then
                    GTA.Native.Function.Call( _
                    "TASK_PLAY_ANIM_FACIAL", Player.Character, "angry_c", "FACIALS@M_HI", 1.0, 1, 0, -1)

                ElseIf mMenu.actualItem.name = "pose" Then
                    ' Toggles the gun pose and restarts the camera without the put-away sequence,
                    ' so startCam picks "base_gun". That pose is used only when the current weapon
                    ' is not Unarmed.
                    bHoldingGun = Not bHoldingGun
                    mMenu.actualItem.descriptionAdd = bHoldingGun
                    deactivate(True)
                    startCam()

                ElseIf mMenu.actualItem.name = "switch" Then
                    switchCameraMode()

                ElseIf mMenu.actualItem.name = "close" Then
                    deactivate(False)
                    mMenu.Hide()

                ElseIf mMenu.actualItem.name = "take" Then
                    takeAPhoto()

                ElseIf mMenu.actualItem.name = "photos" Then
                    ' Switches from the live camera to the photo browser. On foot, the put-away
                    ' clip plays until isPlayingAnim(..., 0.2) turns false, and the phone moves to
                    ' bone 1232. The clip is then held at speed 0 and 20 percent, so the character
                    ' keeps the phone in hand while browsing.
                    If actualPhotoOnScreen Is Nothing Then
                        mMenu.Hide()
                        If Exists(camAux) AndAlso camAux.isActive Then camAux.Deactivate()

                        If Not Exists(Player.Character.CurrentVehicle) Then
                            Player.Character.Weapons.Unarmed.Select()
                            myNative.securePlayAnim(Nothing, animSetMusicDestroy, "walk_put_mp3_away", 8, AnimationFlags.Unknown09 Or AnimationFlags.Unknown11)
                            myNative.setAnimSpeed(Nothing, animSetMusicDestroy.Name, "walk_put_mp3_away", 1)
                            Do While myNative.isPlayingAnim(Nothing, animSetMusicDestroy.Name, "walk_put_mp3_away", 0.2)
                                Wait(10)
                            Loop
                        End If

                        If Exists(cellPhone) Then
                            cellPhone.Detach()
                            cellPhone.AttachToPed(Player.Character, 1232, New Vector3(0.12, 0.05, -0.09), New Vector3(Helper.DegreeToRadian(5), Helper.DegreeToRadian(-60), Helper.DegreeToRadian(180)))
                            cellPhone.Visible = True
                        End If
                        If Not Exists(Player.Character.CurrentVehicle) Then
                            myNative.setAnimSpeed(Nothing, animSetMusicDestroy.Name, "walk_put_mp3_away", 0)
                            myNative.setAnimPercent(Nothing, animSetMusicDestroy.Name, "walk_put_mp3_away", 0.2)
                        End If

                        loadPhotos()
                        ' With no saved photos, the user goes straight back to the camera menu
                        ' instead of an empty browser.
                        If photos.Count > 0 Then
                            actualPhotoOnScreen = photos(0)
                            deactivate(True)
                            mPhotos.Show()
                        Else
                            msg("You don't have any photo.", 5000)
                            showMenu()
                        End If
                    End If
                End If
            Else
                ' Back on the main menu, when no item was activated, closes everything with the
                ' full put-away sequence.
                If key = Keys.Back Then
                    deactivate(False)
                    mMenu.Hide()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Flips the camera mode behind a fade and a black full-screen fill, so the camera's jump is
    ''' hidden. updateCameraPos eases only halfway per call, so later camTick calls finish the move.
    ''' </summary>
    Private Sub switchCameraMode()
        bSelfieMode = Not bSelfieMode
        SomeNativeCalls.fadeScreenToBlack(100)
        SomeNativeCalls.waitEx(250)
        bDrawScreenFill = True
        SomeNativeCalls.waitEx(50)
        camAux.Deactivate()
        updateCameraPos()
        camAux.Activate()
        SomeNativeCalls.fadeScreenBackToNormal(100)
        bDrawScreenFill = False
    End Sub

    ''' <summary>
    ''' Only prepares the file name and raises the flag. scheduledSS takes the shot on a later tick.
    ''' Hiding the menu here keeps it out of the picture, and a second call is ignored while a
    ''' capture is pending.
    ''' </summary>
    Private Sub takeAPhoto()
        If bTakeAPhotoInProcess Then Exit Sub

        Dim photoPath As String = ".\Scripts\Selfie files\Photos\"
        Try
            If Not IO.Directory.Exists(photoPath) Then
                IO.Directory.CreateDirectory(photoPath)
                ' Gives the new folder a moment to appear before the existence check below.
                Wait(50)
            End If

            If IO.Directory.Exists(photoPath) Then
                ' Date and time fields are not zero-padded and stop at seconds, so a second photo in
                ' the same second gets the milliseconds too. The "photo_" prefix and ".jpg" suffix
                ' match the pattern loadPhotos searches for.
                photoPath &= "photo_" & Now.Day & "." & Now.Month & "." & Now.Year & "-" & Now.Hour & "." & Now.Minute & "." & Now.Second
                If IO.File.Exists(photoPath & ".jpg") Then photoPath &= "." & Now.Millisecond
                photoPath &= ".jpg"

                photoFileName = photoPath

                bTakeAPhotoInProcess = True
                timeWaitTakeAPhoto = Now
                mMenu.Hide()
            Else
                ' Sends the missing-directory case through the same error report as the file
                ' exceptions.
                Throw New Exception("Error creating directory.")
            End If
        Catch ex As Exception
            SomeNativeCalls.debugMsg("Error saving file: " & ex.Message, 5000, True, True, "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs every tick. While a capture is pending, it hides help text, HUD, radar and both message
    ''' channels, and blocks player control. The screenshot is taken only after more than 100 ms, so
    ''' those hidden frames have already been drawn.
    ''' </summary>
    Private Sub scheduledSS()
        If bTakeAPhotoInProcess Then
            GTA.Native.Function.Call("HIDE_HELP_TEXT_THIS_FRAME")
            GTA.Native.Function.Call("HIDE_HUD_AND_RADAR_THIS_FRAME")
            msg("", 10)
            msgEx("", 10)
            Player.CanControlCharacter = False
            If Now.Subtract(timeWaitTakeAPhoto).TotalMilliseconds > 100 Then
                If Exists(photoSound) Then
                    photoSound.play(True)
                End If
                SomeNativeCalls.TakeScreenShot(True, photoFileName)


                Try
                    If IO.File.Exists(photoFileName) Then
                        ' The TPhoto constructor adds the new shot to the shared photos list.
                        Dim newPhoto As New TPhoto(photoFileName)
                    End If
                Catch : End Try

                bSpiderSenseScreenEffect = False
                ' Starts the white flash. screenFadeTick lowers the alpha from 95 down to 0 over
                ' 20 ticks. Clearing bSpiderSenseScreenEffect keeps the corona from being drawn
                ' with it.
                screenFadeAmount = 100
                Player.CanControlCharacter = True
                SomeNativeCalls.waitEx(200)
                mMenu.Show()

                bTakeAPhotoInProcess = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the live selfie view: it resets the face, creates or reuses the camera, finds or
    ''' spawns the phone, plays the take-out clip on foot, freezes the pose at animTime 0.5,
    ''' attaches the camera and activates it. It returns False, changing nothing, while the player
    ''' is entering a vehicle, and also returns False if the camera cannot be created.
    ''' </summary>
    Private Function startCam() As Boolean

        If Player.Character.isGettingIntoAVehicle Then Return False

        GTA.Native.Function.Call("TASK_PLAY_ANIM_FACIAL", Player.Character, "PLYR_MOOD_NORMAL", "FACIALS@M_HI", 4.0, 0, 0, -1)

        If Not Exists(camAux) Then
            camAux = New Camera()
            SomeNativeCalls.waitEx(50)
        End If

        If Not Exists(camAux) Then
            SomeNativeCalls.debugMsg("Selfie: Error creating camera...", 5000, True, True, "")
            Return False
        End If

        If camAux.isActive Then camAux.Deactivate()
        camAux.FOV = 60

        If Not Exists(cellPhone) Then
            ' Reuses the first existing world object of the phone model. A new one is created near
            ' the player only if none is found.
            Dim objs() As GTA.Object = World.GetAllObjects(sCellPhone)
            Dim obj As GTA.Object
            For i As Integer = 0 To objs.Length - 1
                obj = objs(i)
                Try
                    If Exists(obj) Then
                        cellPhone = obj
                        Exit For
                    End If
                Catch
                End Try
            Next
        End If
        If Not Exists(cellPhone) Then cellPhone = World.CreateObject(sCellPhone, SomeNativeCalls.getCreationPos(15))

        Dim playerInVeh As Boolean = Exists(Player.Character.CurrentVehicle)
        Dim playerInBike As Boolean = playerInVeh AndAlso Player.Character.CurrentVehicle.Model.isBike
        If playerInVeh AndAlso Not playerInBike Then
            GTA.Native.Function.Call("REMOVE_CAR_WINDOW", Player.Character.CurrentVehicle, 0)
        End If

        ' On foot, the take-out clip is skipped if it or the put-away clip is already playing. The
        ' first loop waits until isPlayingAnim(..., 0.04) turns false before the phone is placed
        ' on bone 1232. The second loop waits for the 0.12 mark.
        If Not playerInVeh AndAlso Not Player.Character.Animation.isPlaying(animSetMusicCreate, "walk_start_mp3") AndAlso Not Player.Character.Animation.isPlaying(animSetMusicDestroy, "walk_put_mp3_away") Then
            myNative.securePlayAnim(Nothing, animSetMusicCreate, "walk_start_mp3", 8, AnimationFlags.Unknown09 Or AnimationFlags.Unknown11)
            myNative.setAnimSpeed(Nothing, animSetMusicCreate.Name, "walk_start_mp3", 1)
            Do While myNative.isPlayingAnim(Nothing, animSetMusicCreate.Name, "walk_start_mp3", 0.04)
                Wait(10)
            Loop
        End If

        If Exists(cellPhone) Then
            cellPhone.Detach()
            cellPhone.AttachToPed(Player.Character, 1232, New Vector3(0.12, 0.05, -0.09), New Vector3(Helper.DegreeToRadian(5), Helper.DegreeToRadian(-60), Helper.DegreeToRadian(180)))
            cellPhone.Visible = True
        End If

        Do While myNative.isPlayingAnim(Nothing, animSetMusicCreate.Name, "walk_start_mp3", 0.12)
            Wait(10)
        Loop

        animTime = 0.5
        If playerInBike Then
            sAnim = "baseb"
        ElseIf playerInVeh Then
            sAnim = "basev"
        Else
            sAnim = "base"
            If bHoldingGun AndAlso Player.Character.Weapons.Current <> Weapon.Unarmed Then
                sAnim &= "_gun"
            End If
        End If

        myNative.securePlayAnim(Nothing, animset, sAnim, 8, AnimationFlags.None)
        ' A near-zero speed holds the pose still. camTick then sets the percentage every tick, so
        ' animTime alone controls the pose.
        myNative.setAnimSpeed(Nothing, animset.Name, sAnim, 0.00001)
        myNative.setAnimPercent(Nothing, animset.Name, sAnim, animTime)

        If Exists(cellPhone) Then
            cellPhone.Detach()
            ' Moves the phone from bone 1232 to bone 1219 with a new offset and rotation for the
            ' held pose, then marks it no longer needed.
            cellPhone.AttachToPed(Player.Character, 1219, New Vector3(0.04, 0.0, 0.02), New Vector3(Helper.DegreeToRadian(5), Helper.DegreeToRadian(-185), Helper.DegreeToRadian(210)))
            cellPhone.Visible = True
            cellPhone.NoLongerNeeded()
        End If
        camDir = Vector3.Normalize(Player.Character.GetBonePosition(CType(13778, Bone)) - Player.Character.GetBonePosition(CType(1205, Bone)))

        GTA.Native.Function.Call("unATTACH_CAM", camAux)
        GTA.Native.Function.Call("ATTACH_CAM_TO_ped", camAux, Player.Character)
        ' With 0 here, the numbers given to SET_CAM_ATTACH_OFFSET in updateCameraPos are not made
        ' relative; camPos is a world-axis offset from the ped.
        GTA.Native.Function.Call("SET_CAM_ATTACH_OFFSET_IS_RELATIVE", camAux, 0)
        camPos = Player.Character.GetBonePosition(CType(0, Bone)) - Player.Character.GetBonePosition(CType(13778, Bone))
        updateCameraPos()

        ' The zoom is saved as an offset, so a zoomAmount of -10 gives a field of view of 55.
        camFOV = 65 + zoomAmount
        camAux.FOV = camFOV

        GTA.Native.Function.Call("SET_PLAYER_MOOD_NORMAL", Player)

        ' camTick reselects this weapon every tick, so the weapon held when the camera started
        ' stays in hand.
        weaponToKeep = Player.Character.Weapons.Current

        camAux.Activate()
        Return True
    End Function

    ''' <summary>
    ''' Computes a target aim and position from the current bones, then moves camDir and camPos
    ''' halfway toward it. From 0 toward a target of 1, successive calls give 0.5, 0.75 and 0.875,
    ''' so the camera trails the body smoothly.
    ''' </summary>
    Private Sub updateCameraPos()
        ' The base point is 0.05 above bone 13778. Selfie mode on foot adds 0.1, for 0.15 in
        ' total.
        Dim camPosBone As Vector3 = Player.Character.GetBonePosition(CType(13778, Bone)) + Vector3.WorldUp * 0.05
        Dim camHeadingOffsetLocal As Double = camHeadingOffset
        Dim camZDirOffsetLocal As Double = camZDirOffset
        If bSelfieMode Then
            If playerInBike Then
                camHeadingOffsetLocal = camHeadingOffset_b
                camZDirOffsetLocal = camZDirOffset_b
            ElseIf playerInVehicle Then
                camHeadingOffsetLocal = camHeadingOffset_v
                camZDirOffsetLocal = camZDirOffset_v
            End If

            If Not playerInVehicle Then
                camPosBone += Vector3.WorldUp * 0.1
            End If
        End If

        Dim playerPos As Vector3 = Player.Character.GetOffsetPosition(Vector3.Zero)

        If Not bSelfieMode Then
            ' Non-selfie aim runs from bone 1205 toward the raised base point, and the camera sits
            ' 0.1 further along that direction.
            camDir += (Vector3.Normalize(camPosBone - Player.Character.GetBonePosition(CType(1205, Bone))) - camDir) * 0.5
            camPos += (camPosBone + camDir * 0.1 - playerPos - camPos) * 0.5
        Else
            ' Selfie aim runs from the raised base point toward bone 1205, shifted in ped space by
            ' heading × 0.01 to the right and Z offset × 0.5 up. A heading offset of 20 shifts the
            ' target 0.2 to the ped's right.
            camDir += (Vector3.Normalize(Player.Character.GetBonePosition(CType(1205, Bone)) + _
                           Player.Character.GetOffsetPosition(Vector3.RelativeRight * camHeadingOffsetLocal * 0.01) - playerPos + _
                           Player.Character.GetOffsetPosition(Vector3.RelativeTop * camZDirOffsetLocal * 0.5) - playerPos - _
                           camPosBone _
                       ) - camDir) * 0.5
            camPos += (camPosBone - playerPos - camPos) * 0.5
        End If
        camAux.Direction = camDir
        GTA.Native.Function.Call("SET_CAM_ATTACH_OFFSET", camAux, camPos.X, camPos.Y, camPos.Z)
    End Sub

    ''' <summary>
    ''' Does nothing unless the camera is active. True, used when entering a preview or re-posing,
    ''' only turns the camera off and releases head IK. False also plays the pose out at speed 2,
    ''' puts the phone away on foot, waits for the 0.87 mark, then hides, detaches and releases the
    ''' phone.
    ''' </summary>
    Private Sub deactivate(ByVal bPhotoPreview As Boolean)
        If Exists(camAux) AndAlso camAux.isActive Then
            camAux.Deactivate()

            If Not bPhotoPreview Then
                myNative.setAnimSpeed(Nothing, animset.Name, sAnim, 2)

                If Not Player.Character.isRagdoll AndAlso Not Exists(Player.Character.CurrentVehicle) Then
                    myNative.securePlayAnim(Nothing, animSetMusicDestroy, "walk_put_mp3_away", 8, AnimationFlags.Unknown09 Or AnimationFlags.Unknown11)
                    myNative.setAnimSpeed(Nothing, animSetMusicDestroy.Name, "walk_put_mp3_away", 1.5)
                End If

                If Exists(cellPhone) Then
                    cellPhone.AttachToPed(Player.Character, 1232, New Vector3(0.12, 0.05, -0.09), New Vector3(Helper.DegreeToRadian(5), Helper.DegreeToRadian(-60), Helper.DegreeToRadian(180)))
                    cellPhone.Visible = True
                End If

                Do While myNative.isPlayingAnim(Nothing, animSetMusicDestroy.Name, "walk_put_mp3_away", 0.87)
                    Wait(10)
                Loop

                If Exists(cellPhone) Then
                    cellPhone.Visible = False
                    cellPhone.Detach()
                    ' Moves the hidden phone to a point around the world origin before it is
                    ' released.
                    cellPhone.Position = Vector3.Zero.Around(5)
                    myNative.NoLongerNeededSafely(cellPhone)
                End If

            End If

            GTA.Native.Function.Call("BLOCK_CHAR_HEAD_IK", Player.Character, False)
        End If
    End Sub

    Private Sub keyUp(ByVal sender As Object, ByVal e As GTA.KeyEventArgs)
        If Not bModOK OrElse Not bModLoaded Then Exit Sub

    End Sub

    ''' <summary>
    ''' Draws a full-screen white rectangle whose alpha is screenFadeAmount after the 5-step
    ''' decrease. The corona above bone 1205 is drawn only while the flag is set and the alpha is
    ''' above 50.
    ''' </summary>
    Private Sub screenFadeTick()
        If screenFadeAmount > 0 Then
            screenFadeAmount -= 5
            SomeNativeCalls.drawRect(0.5, 0.5, 1, 1, Color.FromArgb(screenFadeAmount, 255, 255, 255))
            If bSpiderSenseScreenEffect AndAlso screenFadeAmount > 50 Then
                myNative.drawCorona(Player.Character.GetBonePosition(CType(1205, Bone)) + Vector3.WorldUp * 0.15, 30, 255, 75, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Per-tick driver. scheduledSS runs before camTick, so a pending capture's HUD hiding applies
    ''' in the same tick.
    ''' </summary>
    Private Sub general_tick(sender As Object, e As EventArgs)

        If Not bModLoaded Then
            loadMod() 'Load all once 
            Exit Sub
        ElseIf Not bModOK OrElse Not bModLoaded Then
            Exit Sub
        End If

        ' While the HUD is hidden, only the photo menu is ticked. A true result from either menu
        ' tick is sent to fakeKeyDown as an Enter press.
        If (Not bHideHUD AndAlso mMenu.main_tick()) OrElse mPhotos.main_tick() Then
            fakeKeyDown(Keys.Enter)
        End If

        screenFadeTick()

        scheduledSS()

        timer100msTick()

        camTick()

        ' While the photo menu is open, D-pad left and right and the right bumper mirror the Left,
        ' Right and T keys.
        If mPhotos.bMenuON Then
            If myControl.isButtonJustPressed(myControl.BUTTON_DPAD_LEFT) Then
                previousPhoto()
            ElseIf myControl.isButtonJustPressed(myControl.BUTTON_DPAD_RIGHT) Then
                nextPhoto()
            ElseIf myControl.isButtonJustPressed(myControl.BUTTON_BUMPER_RIGHT) Then
                toggleFullScreen()
            End If
        End If
    End Sub

    Private Sub toggleFullScreen()
        photoPreviewFullScreenMode = Not photoPreviewFullScreenMode
    End Sub

    ''' <summary>
    ''' Its body runs at most once per 100 ms. Ragdoll, negative health, arrest, the B button or
    ''' being in water ends the camera with the full put-away sequence.
    ''' </summary>
    Private Sub timer100msTick()
        If Now.Subtract(timer100ms).TotalMilliseconds > 100 Then
            timer100ms = Now
            deletePhotoTick()

            If Exists(camAux) AndAlso camAux.isActive Then
                gettingIntoVeh = Player.Character.isGettingIntoAVehicle

                If Player.Character.isRagdoll OrElse Player.Character.Health < 0 OrElse GTA.Native.Function.Call(Of Boolean)("IS_PLAYER_BEING_ARRESTED") OrElse _
                    myControl.isButtonDown(myControl.BUTTON_B) OrElse Player.Character.isInWater Then
                    deactivate(False)
                    mMenu.Hide()
                End If

                If Not Player.Character.Animation.isPlaying(animset, sAnim) Then
                    If Now.Subtract(timeRestoreAnimPlayback).TotalMilliseconds > 2000 Then
                        timeRestoreAnimPlayback = Now
                        ' The pose is re-played only within 3 s of game key 2 or when the ped is
                        ' less than 1.5 above the ground. Ground at 10 with the ped at 11 gives
                        ' -1, so the pose is restored; the ped at 12 gives -2, so it is not.
                        If Now.Subtract(timeIgnoreCam).TotalMilliseconds < 3000 OrElse SomeNativeCalls.getGroundPos(Player.Character.Position).Z - Player.Character.Position.Z > -1.5 Then
                            If Exists(Player.Character.CurrentVehicle) Then
                                myNative.securePlayAnim(Nothing, animset, sAnim, 8, AnimationFlags.None)
                            Else
                                myNative.securePlayAnim(Nothing, animset, sAnim, 8, AnimationFlags.Unknown09 Or AnimationFlags.Unknown11)
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clamps the field of view to between 36 and 77 and saves it as an offset from 65. At 37 with
    ''' an offset of -2, 35 clamps to 36 and the saved zoomAmount is -29.
    ''' </summary>
    Private Sub changeZoom(ByVal offset As Double)
        camFOV += offset
        If camFOV > 77 Then
            camFOV = 77
        ElseIf camFOV < 36 Then
            camFOV = 36
        End If
        zoomAmount = camFOV - 65
        myNative.mainSettings.WriteINI("zoomAmount", "general", zoomAmount)
        camAux.FOV = camFOV
    End Sub

    ''' <summary>
    ''' Live-camera work for each tick. It does nothing while the player is entering a vehicle, and
    ''' game key 3 closes the camera and both menus.
    ''' </summary>
    Private Sub camTick()
        If Exists(camAux) AndAlso camAux.isActive Then
            If gettingIntoVeh Then Exit Sub

            If Game.isGameKeyPressed(CType(3, GameKey)) Then
                deactivate(False)
                mMenu.Hide()
                mPhotos.Hide()
                Exit Sub
            End If
            playerInVehicle = Exists(Player.Character.CurrentVehicle)
            playerInBike = playerInVehicle AndAlso Player.Character.CurrentVehicle.Model.isBike
            bHideHUD = Game.isKeyPressed(hkHideHUD)
            ' While hkHideHUD is held, time scale 0 freezes the game, player control is taken away
            ' and HUD and messages are hidden. bResetPlayerControl lets the release undo this.
            If bHideHUD Then
                Game.TimeScale = 0
                Player.CanControlCharacter = False
                Player.IgnoredByEveryone = False
                bResetPlayerControl = True

                GTA.Native.Function.Call("HIDE_HELP_TEXT_THIS_FRAME")
                GTA.Native.Function.Call("HIDE_HUD_AND_RADAR_THIS_FRAME")
                msg("", 10)
                msgEx("", 10)
            ElseIf bResetPlayerControl Then
                Game.TimeScale = 1
                Player.CanControlCharacter = True
                bResetPlayerControl = False
            End If

            ' The controller zoom buttons change the field of view by 0.5 per tick, so holding
            ' them zooms steadily. The mouse wheel below steps by 2.
            If myControl.isButtonDown(xhkZoomIn) Then
                changeZoom(-0.5)
            ElseIf myControl.isButtonDown(xhkZoomOut) Then
                changeZoom(0.5)
            End If
            updateCameraPos()

            Dim last_sAnim As String = sAnim
            If playerInBike Then
                sAnim = "baseb"
            ElseIf playerInVehicle Then
                sAnim = "basev"
            Else
                sAnim = "base"
                If bHoldingGun AndAlso Player.Character.Weapons.Current <> Weapon.Unarmed Then
                    sAnim &= "_gun"
                End If

                ' On foot, the character turns to myNative.game_camera's heading.
                Player.Character.Heading = myNative.game_camera.Heading
            End If

            ' The pose is re-played only when the state changes, for example from "base" to
            ' "baseb" on mounting a bike.
            If sAnim <> last_sAnim Then
                If playerInVehicle Then
                    myNative.securePlayAnim(Nothing, animset, sAnim, 8, AnimationFlags.None)
                Else
                    myNative.securePlayAnim(Nothing, animset, sAnim, 8, AnimationFlags.None)
                End If
            End If

            ' On the press of game key 1090 on foot, tasks are cleared and the pose is re-played
            ' with AnimationFlags.Unknown09 and Unknown11. On release, tasks are cleared again and
            ' the pose is re-played with no flags. Each happens once per edge.
            Dim bShouldCancelMoveAnim As Boolean = Not playerInVehicle AndAlso myNative.isGameKeyDown(CType(1090, GameKey))
            If bShouldCancelMoveAnim Then
                If Not bCancelMoveAnim Then
                    bCancelMoveAnim = True
                    Player.Character.Task.ClearAllImmediately()
                    myNative.securePlayAnim(Nothing, animset, sAnim, 8, AnimationFlags.Unknown09 Or AnimationFlags.Unknown11)
                    SomeNativeCalls.waitEx(50)
                End If
            ElseIf bCancelMoveAnim Then
                bCancelMoveAnim = False
                Player.Character.Task.ClearAllImmediately()
                myNative.securePlayAnim(Nothing, animset, sAnim, 8, AnimationFlags.None)
                SomeNativeCalls.waitEx(50)
            End If

            ' On foot, the phone is hidden once the pose is past 70 percent.
            If Not playerInVehicle AndAlso Exists(cellPhone) Then
                If animTime > 0.7 Then
                    cellPhone.Visible = False
                Else
                    cellPhone.Visible = True
                End If
            End If

            If Game.isGameKeyPressed(CType(2, GameKey)) Then
                timeIgnoreCam = Now
            End If

            ' While the pose plays, head IK stays blocked and the frame is held at animTime. On
            ' foot, vertical mouse movement scrubs the pose; in a vehicle, horizontal movement
            ' does, reversed outside selfie mode. A 100-pixel move changes animTime by 0.035
            ' before the clamp.
            If Player.Character.Animation.isPlaying(animset, sAnim) Then
                GTA.Native.Function.Call("BLOCK_CHAR_HEAD_IK", Player.Character, True)
                Dim xAnimAxis As Double = 1
                If Not bSelfieMode Then xAnimAxis = -1
                myNative.setAnimSpeed(Nothing, animset.Name, sAnim, 0.0001)
                myNative.setAnimPercent(Nothing, animset.Name, sAnim, animTime)

                If Not myControl.usingController() Then
                    If playerInVehicle Then
                        animTime += SomeNativeCalls.getMouseMovementPixel().X * -0.00035 * xAnimAxis
                    Else
                        animTime += SomeNativeCalls.getMouseMovementPixel().Y * -0.00035
                    End If
                Else
                    myControl.UpdateAnalogueSticksData()
                    If playerInVehicle Then
                        animTime += myControl.rightStick.X * -0.00015 * xAnimAxis
                    Else
                        animTime += myControl.rightStick.Y * -0.00015
                    End If
                End If
                If animTime < 0.01 Then
                    animTime = 0.01
                ElseIf animTime > 0.95 Then
                    animTime = 0.95
                End If
            End If

            myNative.updateMouseWheel()
            ' Reselects weaponToKeep whenever the current weapon differs from it.
            If Player.Character.Weapons.Current <> weaponToKeep Then
                Player.Character.Weapons(weaponToKeep).Select()
            End If
            If myNative.mouseWheelState = SomeNativeCalls.TMouseWheelState.scrollUp Then
                changeZoom(2)
            ElseIf myNative.mouseWheelState = SomeNativeCalls.TMouseWheelState.scrollDown Then
                changeZoom(-2)
            End If

        Else
            ' When the camera is off, the hide-HUD state is dropped. If time and control were
            ' frozen, they are restored, so closing the camera mid-hide does not leave the game
            ' paused.
            bHideHUD = False
            If bResetPlayerControl Then
                Game.TimeScale = 1
                Player.CanControlCharacter = True
                bResetPlayerControl = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' "?" prints this script's help line; typing scriptCommandLine opens the menu.
    ''' </summary>
    Private Sub console_CMD(ByVal sender As Object, ByVal e As GTA.ConsoleEventArgs)
        If Not bModOK OrElse Not bModLoaded Then Exit Sub

        If e.Command = "?" Then
            Game.Console.Print(scriptCommandLine & " - Show " & scriptDisplayName & " menu")

        ElseIf e.Command = scriptCommandLine Then
            showMenu()
        End If
    End Sub

    ''' <summary>
    ''' Drawing runs only after loading and while the HUD is not hidden. During a camera switch, the
    ''' black fill is drawn last and returns early, so no photo shows through it.
    ''' </summary>
    Private Sub GraphicsEventHandler(ByVal sender As Object, ByVal e As GTA.GraphicsEventArgs)
        If Not bModLoaded OrElse bHideHUD Then Exit Sub

        DisplayMessage.Tick(e)

        mMenu.Tick(e.Graphics)
        mPhotos.Tick(e.Graphics)

        If bDrawScreenFill Then
            e.Graphics.DrawRectangle(screenCenter.X, screenCenter.Y, Game.Resolution.Width, Game.Resolution.Height, Color.Black)
            Exit Sub
        End If

        If actualPhotoOnScreen IsNot Nothing Then
            If Not photoPreviewFullScreenMode Then
                ' Twenty-five black rectangles at alpha 10 grow by 1 to 25 pixels. The area just
                ' beyond the photo is covered by the most layers and the outermost band by one, so
                ' they build a shadow that fades outward behind the sprite.
                For a As Int16 = 1 To 25
                    e.Graphics.DrawRectangle(photoPos.X, photoPos.Y, photoSize.X + a, photoSize.Y + a, Color.FromArgb(10, 0, 0, 0))
                Next
                e.Graphics.DrawSprite(actualPhotoOnScreen.photoTexture, photoPos.X, photoPos.Y, photoSize.X, photoSize.Y, 0)
            Else
                ' Full-screen mode passes the screen center with the full resolution, so these
                ' drawing calls position by center.
                e.Graphics.DrawSprite(actualPhotoOnScreen.photoTexture, screenCenter.X, screenCenter.Y, Game.Resolution.Width, Game.Resolution.Height, 0)
            End If
            ' A counter at 95 percent of the screen width shows, for example, "2 from 7" for the
            ' second of seven photos.
            e.Graphics.DrawText((photos.IndexOf(actualPhotoOnScreen) + 1) & " from " & photos.Count, Game.Resolution.Width * 0.95, 25, photoFont)
        End If

    End Sub

End Class
