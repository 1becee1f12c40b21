' Stand-in for OpenPop.NET (not served here): the members that GalmeTix calls, handed on to MailKit's POP3 client.
' Message numbers start at 1, as in OpenPop.
Namespace OpenPop.Pop3
    Public Enum AuthenticationMethod
        UsernameAndPassword
    End Enum

    Public Class Pop3Client
        Implements IDisposable

        Private ReadOnly Client As New MailKit.Net.Pop3.Pop3Client()

        Public Sub Connect(Hostname As String, Port As Integer, UseSsl As Boolean)
            Client.Connect(Hostname, Port, UseSsl)
        End Sub

        ''' <summary>
        ''' The AuthenticationMethod argument is ignored in this stub; MailKit picks the login
        ''' mechanism from what the server offers.
        ''' </summary>
        Public Sub Authenticate(Username As String, Password As String, AuthenticationMethod As AuthenticationMethod)
            Client.Authenticate(Username, Password)
        End Sub

        Public Function GetMessageCount() As Integer
            Return Client.GetMessageCount()
        End Function

        Public Function GetMessageHeaders(MessageNumber As Integer) As Mime.Header.MessageHeader
            Return New Mime.Header.MessageHeader(Client.GetMessageHeaders(MessageNumber - 1))
        End Function

        Public Function GetMessage(MessageNumber As Integer) As Mime.Message
            Return New Mime.Message(Client.GetMessage(MessageNumber - 1))
        End Function

        Public Sub DeleteMessage(MessageNumber As Integer)
            Client.DeleteMessage(MessageNumber - 1)
        End Sub

        ' Quits the session, which commits the deletions.
        Public Sub Disconnect()
            Client.Disconnect(True)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Client.Dispose()
        End Sub
    End Class
End Namespace

Namespace OpenPop.Mime.Header
    Public Class RfcMailAddress
        Public ReadOnly Address As String

        Friend Sub New(Address As String)
            Me.Address = Address
        End Sub
    End Class

    Public Class MessageHeader
        Public ReadOnly From As RfcMailAddress
        Public ReadOnly Subject As String

        Friend Sub New(Headers As MimeKit.HeaderList)
            Dim Sender = MimeKit.InternetAddressList.Parse(If(Headers("From"), "")).Mailboxes.FirstOrDefault()
            From = New RfcMailAddress(If(Sender Is Nothing, "", Sender.Address))
            Subject = If(Headers("Subject"), "")
        End Sub
    End Class
End Namespace

Namespace OpenPop.Mime
    Public Class MessagePart
        Public ReadOnly FileName As String
        Public ReadOnly ContentType As System.Net.Mime.ContentType
        Public ReadOnly Body As Byte()

        Friend Sub New(Part As MimeKit.MimePart)
            FileName = Part.FileName
            ContentType = New System.Net.Mime.ContentType(Part.ContentType.MimeType)
            Using Content As New IO.MemoryStream()
                Part.Content.DecodeTo(Content)
                Body = Content.ToArray()
            End Using
        End Sub
    End Class

    Public Class Message
        Private ReadOnly Mail As MimeKit.MimeMessage

        Friend Sub New(Mail As MimeKit.MimeMessage)
            Me.Mail = Mail
        End Sub

        Public Function FindAllAttachments() As List(Of MessagePart)
            Return Mail.Attachments.OfType(Of MimeKit.MimePart)().Select(Function(p) New MessagePart(p)).ToList()
        End Function
    End Class
End Namespace
