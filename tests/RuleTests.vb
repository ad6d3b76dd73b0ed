Imports System.Windows.Forms

''' <summary>
''' The rules and error paths that the jobs rest on.
''' </summary>
Public Class RuleTests
    Inherits GameTest

    <Fact> Public Sub SettingsFile_ReadsWithDefaultsAndWritesKeepingOtherKeys()
        Const path As String = "Scripts/Selfie files/test.ini"
        Dim ini As New SomeNativeCalls.TSettingsFile(path)
        ' With no file yet, ReadINI returns the default, 3.5.
        Assert.Equal(3.5, ini.ReadINI("a", "general", 3.5))
        ini.WriteINI("a", "general", 2.25)
        ' These appended lines add two keys to [general] and a second section after the first
        ' write.
        IO.File.AppendAllText(path, "key=F2" & vbLf & "b=x" & vbLf & "[other]" & vbLf & "a=1" & vbLf)
        ini.WriteINI("c", "general", 7)
        ini.WriteINI("a", "general", -1.5)
        ini.WriteINI("d", "new", 4)
        ' Trace: c=7 goes to the end of [general], just before [other]; a=-1.5 replaces a=2.25 in
        ' place; d=4 opens a new [new] section at the end of the file.
        Assert.Equal({"[general]", "a=-1.5", "key=F2", "b=x", "c=7", "[other]", "a=1", "[new]", "d=4"}, IO.File.ReadAllLines(path))
        ' Read with a Keys default, "F2" comes back as Keys.F2; with an Integer default, "x" gives
        ' the default 9; the same key name under [other] is read apart from the one in [general].
        Assert.Equal(Keys.F2, ini.ReadINI("key", "general", Keys.A))
        Assert.Equal(9, ini.ReadINI("b", "general", 9))
        Assert.Equal(1, ini.ReadINI("a", "other", 0))
    End Sub

    <Fact> Public Sub Menu_WrapsBothWaysSelectsAndDrawsOnlyWhenShown()
        Dim menu As New Menuz("Title")
        menu.addItem("a", "A")
        menu.addItem("b", "B")
        Dim g As New GTA.Graphics
        menu.Tick(g)
        ' Before Show, Tick draws nothing.
        Assert.Empty(g.Drawn)
        ' Up from the first item wraps to the last one, b, and returns False; Down wraps back to
        ' a; only Enter returns True.
        Assert.False(menu.keydown(Keys.Up))
        Assert.Equal("b", menu.actualItem.name)
        menu.keydown(Keys.Down)
        Assert.Equal("a", menu.actualItem.name)
        Assert.True(menu.keydown(Keys.Enter))
        menu.Show()
        menu.Tick(g)
        ' Once the menu is shown, the selected item is drawn with a "> " marker at 50,80.
        Assert.Contains("text ""> A"" at 50,80", g.Drawn)

        ' Pad A selects once a press: only the first check after it goes down.
        Game.PadButtonsHeld.Add(16)
        Assert.True(menu.main_tick())
        Assert.False(menu.main_tick())
        Game.PadButtonsHeld.Remove(16)
        Assert.False(menu.main_tick())
        Game.PadButtonsHeld.Add(16)
        Assert.True(menu.main_tick())
    End Sub

    <Fact> Public Sub Message_IsGoneAfterItsTime()
        Dim message As New SomeNativeCalls.TDisplayMsg
        ' The message lasts 100 ms: the first tick draws one line, and after 150 ms a fresh
        ' Graphics receives nothing.
        message.Display("hello", 100)
        Dim g As New GTA.Graphics
        message.Tick(New GraphicsEventArgs(g))
        Assert.Single(g.Drawn)
        Threading.Thread.Sleep(150)
        g = New GTA.Graphics
        message.Tick(New GraphicsEventArgs(g))
        Assert.Empty(g.Drawn)
    End Sub

    <Fact> Public Sub Photos_NoneReturnsToTheMenuAndAnUnreadableOneIsSkipped()
        Feed("key F10", "key Up", "key Up", "key Enter")
        ' With no photo file, a message is shown and the menu comes straight back.
        Assert.Contains("""You don't have any photo.""", Drawn())
        Assert.True(MenuShown())
        MakePhotos("photo_a.jpg")
        ' A file named like a photo but holding text is skipped, so the count is 1, not 2.
        IO.File.WriteAllText(photoFolder & "photo_bad.jpg", "not a picture")
        Feed("key Enter")
        Assert.Contains("""1 from 1""", Drawn())
    End Sub

End Class
