' Stand-in for a door controller, which can't be had here: on 127.0.0.1, at the controllers' port
' 60000, it answers each valid command frame with a frame built from it, and it pushes frames to a
' watch port.
Imports System.Net
Imports System.Net.Sockets

Public Class DoorController
    Private ReadOnly udp As UdpClient

    Public Sub New()
        udp = New UdpClient(New IPEndPoint(IPAddress.Loopback, 60000))
        Dim listener As New Threading.Thread(AddressOf Answer)
        listener.IsBackground = True
        listener.Start()
    End Sub

    ''' <summary>
    ''' A frame of size bytes (34, or 524 for a long frame): 7E, the body, the sum of bytes 1 to
    ''' size - 4 with its low byte first, 0D.
    ''' </summary>
    Public Shared Function Frame(ByVal body() As Byte, Optional ByVal size As Integer = 34) As Byte()
        Dim data(size - 1) As Byte
        data(0) = &H7E
        Array.Copy(body, 0, data, 1, Math.Min(body.Length, size - 4))
        Dim sum As Integer = 0
        For i As Integer = 1 To size - 4
            sum += data(i)
        Next
        data(size - 3) = sum Mod 256
        data(size - 2) = (sum \ 256) Mod 256
        data(size - 1) = &HD
        Return data
    End Function

    ' The reply to a command: its address and function (bytes 1 to 4) in a frame of its size.
    Private Sub Answer()
        Try
            Do
                Dim sender As New IPEndPoint(IPAddress.Any, 0)
                Dim command() As Byte = udp.Receive(sender)
                If (command.Length = 34 OrElse command.Length = 524) AndAlso
                        Frame(command.Skip(1).ToArray(), command.Length).SequenceEqual(command) Then
                    Dim reply() As Byte = Frame(command.Skip(1).Take(4).ToArray(), command.Length)
                    udp.Send(reply, reply.Length, sender)
                End If
            Loop
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    ''' <summary>
    ''' Pushes a frame with this body to a watch on 127.0.0.1.
    ''' </summary>
    Public Sub Push(ByVal ipPort As Integer, ByVal body() As Byte)
        Dim data() As Byte = Frame(body)
        udp.Send(data, data.Length, New IPEndPoint(IPAddress.Loopback, ipPort))
    End Sub

    Public Sub Close()
        udp.Close()
    End Sub
End Class
