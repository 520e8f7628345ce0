''' <summary>
''' Groups one report file path, its error path and a deferred flag.
''' </summary>
Public Structure UploadRecord
    Dim reportPath As String
    Dim errorPath As String
    Dim bDeferred As Boolean
End Structure

Public Class UploadQueue
    Inherits Queue
End Class
