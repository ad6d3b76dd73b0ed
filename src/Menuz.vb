Imports GTA
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' A list menu: keys or the pad's D-pad move the selection, Enter or pad A select the item.
''' </summary>
Public Class Menuz

    Public Class TMenuItem
        Public name As String
        Public caption As String
        Public descriptionAdd As String
    End Class

    Public bMenuON As Boolean
    Private title As String
    Private items As New Generic.List(Of TMenuItem)
    Private selected As Integer
    Private myControl As New XControls

    Public Sub New(ByVal pTitle As String)
        title = pTitle
    End Sub

    Public Sub addItem(ByVal pName As String, ByVal pCaption As String)
        items.Add(New TMenuItem With {.name = pName, .caption = pCaption})
    End Sub

    Public ReadOnly Property actualItem As TMenuItem
        Get
            Return items(selected)
        End Get
    End Property

    Public Sub Show()
        bMenuON = True
    End Sub

    Public Sub Hide()
        bMenuON = False
    End Sub

    ''' <summary>
    ''' Moves the selection, wrapping from the last item to the first and back.
    ''' </summary>
    Private Sub moveSelection(ByVal offset As Integer)
        selected = (selected + offset + items.Count) Mod items.Count
    End Sub

    ''' <summary>
    ''' Up and Down move the selection; True when Enter selects the actual item.
    ''' </summary>
    Public Function keydown(ByVal key As Keys) As Boolean
        If key = Keys.Up Then
            moveSelection(-1)
        ElseIf key = Keys.Down Then
            moveSelection(1)
        End If
        Return key = Keys.Enter
    End Function

    ''' <summary>
    ''' The pad's part, each tick while shown: D-pad up and down move; True when A selects.
    ''' </summary>
    Public Function main_tick() As Boolean
        If Not bMenuON Then Return False
        If myControl.isButtonJustPressed(myControl.BUTTON_DPAD_UP) Then
            moveSelection(-1)
        ElseIf myControl.isButtonJustPressed(myControl.BUTTON_DPAD_DOWN) Then
            moveSelection(1)
        End If
        Return myControl.isButtonJustPressed(myControl.BUTTON_A)
    End Function

    Public Sub Tick(ByVal g As GTA.Graphics)
        If Not bMenuON Then Exit Sub
        g.DrawRectangle(160, 60 + items.Count * 12, 260, 50 + items.Count * 24, Color.FromArgb(150, 0, 0, 0))
        g.DrawText(title, 50, 45)
        For i As Integer = 0 To items.Count - 1
            Dim text As String = items(i).caption
            If items(i).descriptionAdd <> "" Then text &= ": " & items(i).descriptionAdd
            If i = selected Then text = "> " & text
            g.DrawText(text, 50, 80 + i * 24)
        Next
    End Sub

End Class
