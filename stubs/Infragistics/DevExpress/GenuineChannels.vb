' Stand-in for the remoting channel library's classes that Infragistics' GenuineTcpSyncObjects.vb (Valvovik's
' GenuineChannels) builds on: the message a channel sends, the connection manager that counts the bytes a
' connection moves, the TCP socket's connection record and the channel's exceptions. Written from that file.
Imports System.IO
Imports System.Threading

Namespace Valvovik.GenuineChannels

    ''' <summary>The channel's exceptions, made by name.</summary>
    Public NotInheritable Class GenuineExceptions
        Private Sub New()
        End Sub

        ''' <summary>The transport could not send the data.</summary>
        Public Shared Function Get_Send_TransportProblem() As Exception
            Return New IOException("The transport could not send the message.")
        End Function
    End Class

End Namespace

Namespace Valvovik.GenuineChannels.Messaging

    ''' <summary>A message in transit: the stream it goes through, its serialized content and the
    ''' event set when a connection is free to send it.</summary>
    Public Class Message
        Public Stream As Stream
        Public SerializedContent As Stream
        Public ConnectionAvailable As ManualResetEvent
    End Class

End Namespace

Namespace Valvovik.GenuineChannels.Connection

    ''' <summary>Manages a channel's connections and counts the bytes they send and receive.</summary>
    Public Class ConnectionManager
        Private _bytesSent As Long
        Private _bytesReceived As Long

        Public ReadOnly Property BytesSent As Long
            Get
                Return Interlocked.Read(_bytesSent)
            End Get
        End Property

        Public ReadOnly Property BytesReceived As Long
            Get
                Return Interlocked.Read(_bytesReceived)
            End Get
        End Property

        Public Sub IncreaseBytesSent(ByVal count As Integer)
            Interlocked.Add(_bytesSent, count)
        End Sub

        Public Sub IncreaseBytesReceived(ByVal count As Integer)
            Interlocked.Add(_bytesReceived, count)
        End Sub
    End Class

End Namespace

Namespace Valvovik.GenuineChannels.GenuineTcp

    ''' <summary>A TCP connection's record: its socket.</summary>
    Public Class TcpSocketInfo
        Public Socket As System.Net.Sockets.Socket
    End Class

End Namespace
