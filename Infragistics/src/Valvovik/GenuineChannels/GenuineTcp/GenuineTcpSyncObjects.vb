' Defines a message slot for synchronous TCP sending and a blocking Stream over a connected
' socket. SyncMessageSlot starts with Stream.Null placeholders for its stream and serialized
' content, and an unsignaled ConnectionAvailable event. SyncSocketStream passes Read and Write
' straight to the socket and reports each byte count to the ConnectionManager it was built with,
' so traffic totals grow as data moves. The stream supports only forward, synchronous transfer and
' refuses seeking, length and asynchronous calls.
Imports System
Imports System.IO
Imports System.Threading
Imports System.Net.Sockets
Imports System.Threading.WaitHandle
Imports Valvovik.GenuineChannels
Imports Valvovik.GenuineChannels.Connection
Imports Valvovik.GenuineChannels.Messaging
Imports Valvovik.GenuineChannels.Parameters
Imports Valvovik.GenuineChannels.BinaryCoders
Imports Valvovik.GenuineChannels.Logbook

Namespace Valvovik.GenuineChannels.GenuineTcp
	''' <summary>
	''' Represents a message being send.
	''' </summary>
	Public Class SyncMessageSlot
		Inherits Message

		Friend TcpSocketInfo As TcpSocketInfo
		''' <summary>
		''' Initializes a new instance of the SyncMessageSlot class.
		''' </summary>
		Public Sub New()
			' Contains a stream that was used to send this message.
			Me.Stream = System.IO.Stream.Null
			' Contains a serialized content of the message.
			Me.SerializedContent = System.IO.Stream.Null
			' Starts unsignaled, so a thread waiting on ConnectionAvailable blocks until Set is
			' called on it.
			Me.ConnectionAvailable = New ManualResetEvent(False)
		End Sub
	End Class

    Friend Class SyncSocketStream
        Inherits Stream

        Private _socket As Socket
        Private _connectionManager As ConnectionManager
        Private _timeout As Integer

        Public Sub New(socket As Socket, connectionManager As ConnectionManager, timeout As Integer)
            _socket = socket
            _connectionManager = connectionManager
            _timeout = timeout
        End Sub


        Public Overloads Overrides Function Read(buffer As Byte(), offset As Integer, count As Integer) As Integer
            ' Blocks until data arrives and may return fewer bytes than count. It returns 0 when
            ' the peer has shut down, which Stream readers take as end of stream; that zero is
            ' still passed to the byte counter.
            Dim numReceived As Integer = _socket.Receive(buffer, offset, count, SocketFlags.None)
            _connectionManager.IncreaseBytesReceived(numReceived)
            Return numReceived
        End Function

        Public Overloads Overrides Sub Write(buffer As Byte(), offset As Integer, count As Integer)
            ' Socket.Send may accept only part of the buffer, so the loop moves offset on and
            ' shrinks count until everything is sent. For example, with count 1000 and a first
            ' send of 600, offset rises by 600 and the next call sends the remaining 400.
            While count > 0
                Dim sent As Integer = _socket.Send(buffer, offset, count, SocketFlags.None)

                ' A zero-byte send would otherwise repeat forever, so it is raised as a transport
                ' failure.
                If sent = 0 Then Throw GenuineExceptions.Get_Send_TransportProblem()
                _connectionManager.IncreaseBytesSent(sent)

                count -= sent
                offset += sent
            End While
        End Sub

        Public Overrides ReadOnly Property CanRead As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property CanSeek As Boolean
            Get
                ' Length, Position, Seek and SetLength all throw, because a socket is a
                ' forward-only sequence.
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property CanWrite As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Length As Long
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        Public Overrides Property Position As Long
            Get
                Throw New NotSupportedException()
            End Get
            Set
                Throw New NotSupportedException()
            End Set
        End Property

        ''' <summary>
        ''' The asynchronous overloads throw, so only the blocking Read and Write work on this
        ''' stream.
        ''' </summary>
        Public Overrides Function BeginRead(buffer As Byte(), offset As Integer, count As Integer, callback As AsyncCallback, state As Object) As IAsyncResult
            Throw New NotSupportedException()
        End Function

        Public Overrides Function BeginWrite(buffer As Byte(), offset As Integer, count As Integer, callback As AsyncCallback, state As Object) As IAsyncResult
            Throw New NotSupportedException()
        End Function

        Public Overrides Function EndRead(asyncResult As IAsyncResult) As Integer
            Throw New NotSupportedException()
        End Function

        Public Overrides Sub EndWrite(asyncResult As IAsyncResult)
            Throw New NotSupportedException()
        End Sub

        ''' <summary>
        ''' Does nothing, because each Write has already handed all its bytes to the socket before
        ''' it returns.
        ''' </summary>
        Public Overrides Sub Flush()
        End Sub

        Public Overrides Function Seek(offset As Long, origin As SeekOrigin) As Long
            Throw New NotSupportedException()
        End Function

        Public Overrides Sub SetLength(val As Long)
            Throw New NotSupportedException()
        End Sub
    End Class
End Namespace
