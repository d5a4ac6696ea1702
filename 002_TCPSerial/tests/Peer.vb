Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' The far side of the gateway's TCP link, on 127.0.0.1: a server that the gateway connects to,
''' or a client of the gateway's server.
''' </summary>
Public Class Peer
    Implements IDisposable

    Private ReadOnly mListener As TcpListener
    Private mSocket As Socket

    Private Sub New(ByVal listener As TcpListener, ByVal socket As Socket)
        mListener = listener
        mSocket = socket
    End Sub

    ''' <summary>A server on a free port of 127.0.0.1.</summary>
    Public Shared Function Listen() As Peer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Return New Peer(listener, Nothing)
    End Function

    Public Shared Function Connect(ByVal port As Integer) As Peer
        Dim client As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        client.Connect(IPAddress.Loopback, port)
        Return New Peer(Nothing, client)
    End Function

    Public ReadOnly Property Port As Integer
        Get
            Return CType(mListener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    ''' <summary>Waits up to ten seconds for the gateway to connect.</summary>
    Public Function Accept() As Boolean
        If Not mListener.Server.Poll(10000000, SelectMode.SelectRead) Then Return False
        mSocket = mListener.AcceptSocket()
        Return True
    End Function

    Public Sub Send(ByVal text As String)
        mSocket.Send(Encoding.ASCII.GetBytes(text))
    End Sub

    ''' <summary>What arrives until nothing more comes for half a second; Nothing once the gateway closed.</summary>
    Public Function Receive(Optional ByVal firstWait As Integer = 5000) As String
        Dim text As String = ""
        Dim buffer(4095) As Byte
        Dim wait As Integer = firstWait * 1000
        Do While mSocket.Poll(wait, SelectMode.SelectRead)
            Dim count As Integer = mSocket.Receive(buffer)
            If count = 0 Then Return If(text = "", Nothing, text)
            text &= Encoding.ASCII.GetString(buffer, 0, count)
            wait = 500000
        Loop
        Return text
    End Function

    Public Sub Close()
        If mSocket IsNot Nothing Then mSocket.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
        If mListener IsNot Nothing Then mListener.Stop()
    End Sub
End Class
