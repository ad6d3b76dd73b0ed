Imports System.Windows.Forms

''' <summary>
''' One test a job, each through the typed input of the example.
''' </summary>
Public Class JobTests
    Inherits GameTest

    <Fact> Public Sub LoadRegistersOnceWithTheModsMenu()
        ' The constructor's Start alone leaves exactly one console line, the registration with the
        ' mods menu, and the menu stays closed until something opens it.
        Assert.Equal({"mods menu: added Selfie"}, Game.Console.Lines)
        Assert.False(MenuShown())
    End Sub

    <Fact> Public Sub AnInvalidGuidIsReportedAndTheModStillWorks()
        ' A GUID that cannot be parsed is written before a second Start, which must then add no
        ' console line, log the error to log.txt instead, and still let F10 open the menu.
        IO.File.WriteAllText("Scripts/Selfie files/Selfie.ini", "[general]" & vbLf & "GUID=not-a-guid" & vbLf)
        Program.Start()
        Assert.Empty(Game.Console.Lines)
        Assert.Contains("Selfie error adding menu item: ", IO.File.ReadAllText("Scripts/Selfie files/log.txt"))
        Feed("key F10")
        Assert.True(MenuShown())
    End Sub

    <Fact> Public Sub OpenByHotkeyConsoleAndModsMenu()
        ' Each opener must show the menu and activate the scripted camera; Assert.Single inside
        ' the loop checks that the world holds exactly one object on each of the three openings,
        ' and Back closes the menu so the next opener starts from closed.
        For Each opener As String In {"key F10", "console selfie", "mods show"}
            Feed(opener)
            Assert.True(MenuShown(), opener)
            Assert.True(Game.CurrentCamera.isActive, opener)
            Assert.Single(World.Objects)
            Feed("key Back")
            Assert.False(MenuShown())
        Next
        ' "console ?" lists the console commands, and that list must include the help text for
        ' selfie.
        Feed("console ?")
        Assert.Contains("selfie - Show Selfie menu", Game.Console.Lines)
    End Sub

    <Fact> Public Sub CloseByItemKeysPadAndModsMenu()
        ' The first closer relies on wrapping: Up from the first item lands on the last one, which
        ' Enter then selects; closer(0) labels the failing case in the assert message.
        For Each closer As String() In {New String() {"key Up", "key Enter"}, New String() {"key Back"}, New String() {"gamekey 3"}, New String() {"pad 17"}}
            Feed("key F10")
            Feed(closer)
            Assert.False(MenuShown(), closer(0))
            Assert.False(Game.CurrentCamera.isActive, closer(0))
        Next
        Feed("key F10", "mods close")
        Assert.False(MenuShown())
        Feed("key F10")
        ' A ragdolled player must close the menu within the 100 ms of frames that follow.
        Game.LocalPlayer.Character.isRagdoll = True
        Feed("wait 100")
        Assert.False(MenuShown())
    End Sub

    <Fact> Public Sub OffsetsAreSavedPerContextAndReadBack()
        ' Trace: Enter on the first item sets the on-foot heading to 5; after entering a car, Down
        ' and Enter pick the second item, which writes -5 under the _v key, while camZDirOffset_b
        ' is saved as 0. After the restart, one more Enter gives 10, which holds only if the saved
        ' 5 was read back.
        Feed("key F10", "key Enter", "vehicle car", "key Down", "key Enter")
        Assert.Contains("camHeadingOffset=5", Settings())
        Assert.Contains("camHeadingOffset_v=-5", Settings())
        Assert.Contains("camZDirOffset_b=0", Settings())
        Program.Start()
        Feed("key F10", "key Enter")
        Assert.Contains("camHeadingOffset=10", Settings())
        Assert.Contains("camHeadingOffset_v=-5", Settings())
    End Sub

    <Fact> Public Sub FaceItemPlaysItsFacialAnimation()
        ' Five Downs from the first item reach the sixth, the face item, and its facial animation
        ' call is matched by its prefix.
        Feed("key F10", "key Down", "key Down", "key Down", "key Down", "key Down", "key Enter")
        Assert.Contains("TASK_PLAY_ANIM_FACIAL(GTA.Ped, PLYR_MOOD_HAPPY, FACIALS@M_HI", Natives())
    End Sub

    <Fact> Public Sub GunPoseTogglesAndRestartsTheCamera()
        ' The player holds a weapon other than Unarmed (0) before the menu opens; five Ups from
        ' the first item wrap round to the gun pose toggle.
        Game.LocalPlayer.Character.Weapons.Current = 7
        Feed("key F10", "key Up", "key Up", "key Up", "key Up", "key Up", "key Enter")
        Assert.Contains("> Gun pose: True", Drawn())
        Assert.True(Game.LocalPlayer.Character.Animation.isPlaying(New AnimationSet("selfie"), "base_gun"))
        Assert.True(Game.CurrentCamera.isActive)
        ' A second Enter toggles the pose back off.
        Feed("key Enter")
        Assert.Contains("> Gun pose: False", Drawn())
    End Sub

    <Fact> Public Sub SwitchFlipsTheCameraBehindAFade()
        Feed("key F10")
        ' On opening, the camera direction has a positive Z; Switch, four Ups away, makes it
        ' negative and hides the change between a 100 ms fade out and fade in.
        Assert.True(Game.CurrentCamera.Direction.Z > 0)
        Feed("key Up", "key Up", "key Up", "key Up", "key Enter")
        Assert.Contains("DO_SCREEN_FADE_OUT(100)", Natives())
        Assert.Contains("DO_SCREEN_FADE_IN(100)", Natives())
        Assert.True(Game.CurrentCamera.Direction.Z < 0)
    End Sub

    <Fact> Public Sub ZoomStaysWithin36And77IsSavedAndUsedAtTheNextStart()
        Feed("key F10")
        ' Seven wheel steps reach the ceiling, so the FOV stops at 77; the saved zoomAmount fits
        ' FOV = 65 + zoomAmount both here (77 = 65 + 12) and at the floor below (36 = 65 - 29).
        For i As Integer = 1 To 7
            Feed("wheel up")
        Next
        Assert.Equal(77.0F, Game.CurrentCamera.FOV)
        Assert.Contains("zoomAmount=12", Settings())
        ' After the restart, the saved zoom is applied as soon as the menu opens, and the pad
        ' input then drives the FOV down to the 36 floor.
        Program.Start()
        Feed("key F10")
        Assert.Equal(77.0F, Game.CurrentCamera.FOV)
        Feed("pad 7 1000")
        Assert.Equal(36.0F, Game.CurrentCamera.FOV)
        Assert.Contains("zoomAmount=-29", Settings())
    End Sub

    <Fact> Public Sub HoldingHideDrawsNothingAndFreezesTime()
        Feed("key F10")
        ' While H is held for 50 frames, nothing at all is drawn, time stops and the player loses
        ' control; releasing it must bring back the menu, time scale 1 and control.
        Game.KeysHeld.Add(Keys.H)
        Program.Frames(50)
        Assert.Empty(Program.lastFrame.Drawn)
        Assert.Equal(0, Game.TimeScale)
        Assert.False(Game.LocalPlayer.CanControlCharacter)
        Game.KeysHeld.Remove(Keys.H)
        Program.Frames(50)
        Assert.True(MenuShown())
        Assert.Equal(1, Game.TimeScale)
        Assert.True(Game.LocalPlayer.CanControlCharacter)
    End Sub

    <Fact> Public Sub TakeWritesAJpegAndReturnsToTheMenu()
        ' Without the menu open, P takes no photo, and the photo folder is not even created.
        Feed("key P", "wait 200")
        Assert.False(IO.Directory.Exists(photoFolder))
        Assert.False(MenuShown())
        Feed("key F10", "key P", "wait 200")
        Dim files As String() = IO.Directory.GetFiles(photoFolder, "photo_*.jpg")
        Assert.Single(files)
        Dim bytes As Byte() = IO.File.ReadAllBytes(files(0))
        ' FF D8 is the JPEG start-of-image marker, so the photo must be real JPEG data and not
        ' just named like one.
        Assert.Equal({&HFF, &HD8}, {bytes(0), bytes(1)})
        Assert.Contains("DRAW_RECT(", Natives())
        Assert.True(MenuShown())
        ' Sleeping to the start of the next second leaves nearly a full second in which the
        ' pre-made name, built with the unpadded d.M.yyyy-H.m.s pattern, matches the time of the
        ' next take; three files afterwards show that the clash overwrote neither photo.
        Threading.Thread.Sleep(1000 - Now.Millisecond)
        MakePhotos(Now.ToString("'photo_'d.M.yyyy-H.m.s'.jpg'"))
        Feed("key P", "wait 200")
        Assert.Equal(3, IO.Directory.GetFiles(photoFolder, "photo_*.jpg").Length)
    End Sub

    <Fact> Public Sub BrowseWrapsTogglesFullScreenAndReturns()
        MakePhotos("photo_a.jpg", "photo_b.jpg")
        ' Two Ups from the first item reach the browse item; with two photos the counter starts at
        ' 1, Left wraps from the first photo to the last, and Right wraps back.
        Feed("key F10", "key Up", "key Up", "key Enter")
        Assert.Contains("""1 from 2""", Drawn())
        Feed("key Left")
        Assert.Contains("""2 from 2""", Drawn())
        Feed("key Right")
        Assert.Contains("""1 from 2""", Drawn())
        ' T switches to full screen, where the 16x9 photo is drawn as a 1280x720 sprite centred at
        ' 640,360; pad input 11 then steps on to the other photo.
        Feed("key T")
        Assert.Contains("sprite 16x9 at 640,360 1280x720", Drawn())
        Feed("pad 11")
        Assert.Contains("""2 from 2""", Drawn())
        ' Back leaves the browser for the menu, and no photo counter is left in the frame.
        Feed("key Back")
        Assert.True(MenuShown())
        Assert.DoesNotContain(" from ", Drawn())
    End Sub

    <Fact> Public Sub HoldingDeleteDeletesThePhoto()
        MakePhotos("photo_a.jpg", "photo_b.jpg")
        Feed("key F10", "key Up", "key Up", "key Enter")
        ' After 300 frames of holding Delete, the countdown is still running ("2 sec."); holding
        ' for 1500 ms more deletes the photo, and the browser shows the remaining one as "1 from
        ' 1".
        Game.KeysHeld.Add(Keys.Delete)
        Program.Frames(300)
        Assert.Contains("""Deleting the photo in 2 sec.""", Drawn())
        Feed("hold Delete 1500")
        Assert.Contains("""Photo deleted.""", Drawn())
        Assert.Contains("""1 from 1""", Drawn())
        Assert.Single(IO.Directory.GetFiles(photoFolder))
        ' Deleting the last photo empties the folder and returns to the menu.
        Feed("hold Delete 1800")
        Assert.Empty(IO.Directory.GetFiles(photoFolder))
        Assert.True(MenuShown())
    End Sub

    <Fact> Public Sub MouseMovesThePoseWithinItsBounds()
        ' A vertical mouse move of -100 sets the pose's animation time to 0.535, and a move of
        ' -5000 stops at 0.95, the bound.
        Feed("key F10", "mouse 0 -100")
        Assert.Contains("SET_CHAR_ANIM_CURRENT_TIME(GTA.Ped, selfie, base, 0.535)", Natives())
        Feed("mouse 0 -5000")
        Assert.Contains("SET_CHAR_ANIM_CURRENT_TIME(GTA.Ped, selfie, base, 0.95)", Natives())
    End Sub

End Class
