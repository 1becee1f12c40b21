Public Class ClassAttachment
    Public FileName As String
    Public ContentType As String
    Public Content As Byte()
End Class
