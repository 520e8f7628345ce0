''' <summary>
''' Exception used when Uploading is cancelled by user
''' </summary>
<Serializable()>
Public Class UploadCancelException
    Inherits ApplicationException

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Keeps the causing exception as InnerException alongside the cancellation message.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Deserialization of Exception-derived types calls this constructor to rebuild the instance
    ''' from stored data.
    ''' </summary>
    Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.new(info, context)
    End Sub

End Class
