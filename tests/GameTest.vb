<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts a new game, with the mod installed, in a folder of its own, and drives it as
''' the example does.
''' </summary>
Public MustInherit Class GameTest

    Protected Const photoFolder As String = "Scripts/Selfie files/Photos/"

    Protected Sub New()
        ' Each test object moves the process into a new random folder under the temp path, so the
        ' relative "Scripts/Selfie files" paths used by the mod and by these helpers start empty
        ' for each test; because the current directory belongs to the whole process, this relies
        ' on the assembly attribute above, which runs tests one at a time.
        Environment.CurrentDirectory = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        ' Start comes after the folder switch, so it runs against the fresh folder and not the
        ' previous test's.
        Program.Start()
    End Sub

    Protected Sub Feed(ByVal ParamArray lines() As String)
        For Each line As String In lines
            Program.Feed(line)
        Next
    End Sub

    Protected Function Drawn() As String
        Return String.Join(vbLf, Program.lastFrame.Drawn)
    End Function

    Protected Function MenuShown() As Boolean
        ' The menu counts as shown only when the last recorded frame holds a text call for exactly
        ' "Selfie"; a frame that drew nothing counts as not shown.
        Return Drawn().Contains("text ""Selfie""")
    End Function

    Protected Function Natives() As String
        ' Calls is a Shared list in the native stub, so this text can also hold calls from earlier
        ' steps; the assertions therefore only check with Contains that a call appears.
        Return String.Join(vbLf, Native.Function.Calls)
    End Function

    Protected Function Settings() As String
        Return IO.File.ReadAllText("Scripts/Selfie files/Selfie.ini")
    End Function

    Protected Sub MakePhotos(ByVal ParamArray names() As String)
        IO.Directory.CreateDirectory(photoFolder)
        For Each name As String In names
            ' Each made photo is a real 16 by 9 JPEG, so it can be decoded, and the browse test
            ' can look for "sprite 16x9" in the drawing.
            Using bmp As New System.Drawing.Bitmap(16, 9)
                bmp.Save(photoFolder & name, System.Drawing.Imaging.ImageFormat.Jpeg)
            End Using
        Next
    End Sub

End Class
