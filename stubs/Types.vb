' Stand-in for the game's .NET script hook: vectors, enums, textures, fonts and the frame's drawing,
' which is recorded as text instead of drawn.
Imports System.Drawing

Namespace GTA

    Public Structure Vector2
        Public X, Y As Single

        Public Sub New(ByVal pX As Single, ByVal pY As Single)
            X = pX
            Y = pY
        End Sub
    End Structure

    Public Structure Vector3
        Public X, Y, Z As Single

        Public Shared ReadOnly Zero As Vector3
        Public Shared ReadOnly WorldUp As New Vector3(0, 0, 1)
        Public Shared ReadOnly RelativeTop As New Vector3(0, 0, 1)
        Public Shared ReadOnly RelativeRight As New Vector3(1, 0, 0)

        Public Sub New(ByVal pX As Single, ByVal pY As Single, ByVal pZ As Single)
            X = pX
            Y = pY
            Z = pZ
        End Sub

        Public Shared Operator +(ByVal a As Vector3, ByVal b As Vector3) As Vector3
            Return New Vector3(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator

        Public Shared Operator -(ByVal a As Vector3, ByVal b As Vector3) As Vector3
            Return New Vector3(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator

        Public Shared Operator *(ByVal a As Vector3, ByVal f As Single) As Vector3
            Return New Vector3(a.X * f, a.Y * f, a.Z * f)
        End Operator

        ''' <summary>A zero vector stays zero.</summary>
        Public Shared Function Normalize(ByVal v As Vector3) As Vector3
            Dim length As Single = Math.Sqrt(v.X * v.X + v.Y * v.Y + v.Z * v.Z)
            If length = 0 Then Return v
            Return v * (1 / length)
        End Function

        ''' <summary>A point at that distance from this one.</summary>
        Public Function Around(ByVal distance As Single) As Vector3
            ' The point is always offset along X only, unlike the script hook, whose Around picks
            ' a random direction at that distance.
            Return New Vector3(X + distance, Y, Z)
        End Function

        Public Overrides Function ToString() As String
            Return X & "," & Y & "," & Z
        End Function
    End Structure

    Public Enum Weapon
        Unarmed = 0
    End Enum

    Public Enum Bone
        Root = 0
    End Enum

    Public Enum GameKey
        None = 0
    End Enum

    <Flags> Public Enum AnimationFlags
        None = 0
        Unknown09 = 512
        Unknown11 = 2048
    End Enum

    Public NotInheritable Class Helper
        Public Shared Function DegreeToRadian(ByVal degree As Double) As Double
            Return degree * Math.PI / 180
        End Function
    End Class

    ''' <summary>An image decoded from its file's bytes; bytes that are no image throw.</summary>
    Public Class Texture
        Public ReadOnly Width, Height As Integer

        Public Sub New(ByVal data As Byte())
            Using bmp As New Bitmap(New IO.MemoryStream(data))
                Width = bmp.Width
                Height = bmp.Height
            End Using
        End Sub
    End Class

    Public Class Font
        Public ReadOnly Size As Single

        Public Sub New(ByVal pSize As Single)
            Size = pSize
        End Sub
    End Class

    ''' <summary>Records each drawing call of the frame as a line of text.</summary>
    Public Class Graphics
        Public ReadOnly Drawn As New List(Of String)

        Public Sub DrawRectangle(ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single, ByVal color As Color)
            Drawn.Add("rectangle " & x & "," & y & " " & width & "x" & height & " " & Hex(color.ToArgb()))
        End Sub

        Public Sub DrawSprite(ByVal texture As Texture, ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single, ByVal rotation As Single)
            ' The rotation argument is ignored and left out of the record, unlike the script hook,
            ' which draws the sprite rotated.
            Drawn.Add("sprite " & texture.Width & "x" & texture.Height & " at " & x & "," & y & " " & width & "x" & height)
        End Sub

        Public Sub DrawText(ByVal text As String, ByVal x As Single, ByVal y As Single, Optional ByVal font As Font = Nothing)
            Drawn.Add("text """ & text & """ at " & x & "," & y)
        End Sub
    End Class

End Namespace
