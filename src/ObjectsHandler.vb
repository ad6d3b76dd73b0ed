''' <summary>
''' Only its type is used, by Selfie's OH field.
''' </summary>
Public Class ObjectsHandler
End Class
