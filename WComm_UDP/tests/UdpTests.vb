Imports System.Net
Imports System.Net.Sockets
Imports Stubs
Imports WComm_UDP
Imports Xunit

' The working folder's iCCardCust.config points broadcasts at 127.0.0.1. The controller's port
' 60000 is taken by one test at a time: xunit runs the tests of a class one after another.
Public Class UdpTests
    Private Shared Function Hex(ByVal frame() As Byte) As String
        Return BitConverter.ToString(frame).Replace("-", "")
    End Function

    Private Shared Function Command(ByVal addressAndFunction As String, Optional ByVal size As Integer = 34) As String
        Return Hex(DoorController.Frame(WComm_Tools.ConvertStringToByteArrayHex(addressAndFunction & "0A0B0C"), size))
    End Function

    Private Shared Function FreePort() As Integer
        Using probe As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Return CType(probe.Client.LocalEndPoint, IPEndPoint).Port
        End Using
    End Function

    <Fact>
    Public Sub WatchQueuesPushedFramesInOrderUntilClosed()
        Dim watch As New WComm_Watch()
        Assert.Equal("", watch.getdata())
        Assert.Equal(-53L, watch.ErrCode)
        Dim port As Integer = FreePort()
        Dim controller As New DoorController()
        Try
            Assert.Equal(0L, watch.start(port))
            Threading.Thread.Sleep(300)
            controller.Push(port, New Byte() {1, 2, &H20, &H55, 7})
            controller.Push(port, New Byte() {1, 2, &H20, &H55, 8})
            Threading.Thread.Sleep(300)
            Assert.Equal(Hex(DoorController.Frame(New Byte() {1, 2, &H20, &H55, 7})), watch.getdata())
            Assert.Equal(0L, watch.ErrCode)
            Assert.Equal(Hex(DoorController.Frame(New Byte() {1, 2, &H20, &H55, 8})), watch.getdata())
            Assert.Equal("", watch.getdata())
            Assert.Equal(-3L, watch.ErrCode)
            Assert.Equal(0L, watch.close())
            Assert.Equal("", watch.getdata())
            Assert.Equal(-53L, watch.ErrCode)
            Assert.NotEqual("", watch.ErrMessage)
        Finally
            controller.Close()
        End Try
    End Sub

    <Fact>
    Public Sub WatchDropsBadFramesAndTakesThe38ByteAndLongFrames()
        Dim port As Integer = FreePort()
        Dim watch As New WComm_Watch(port)
        Threading.Thread.Sleep(300)
        Dim good() As Byte = DoorController.Frame(New Byte() {1, 2, 3, 4})
        Dim badSum() As Byte = good.Clone()
        badSum(31) += 1
        Dim badStart() As Byte = good.Clone()
        badStart(0) = &H7F
        Dim badEnd() As Byte = good.Clone()
        badEnd(33) = &HE
        Dim long38() As Byte = good.Concat(New Byte() {9, 9, 9, 9}).ToArray()
        Dim longFrame() As Byte = DoorController.Frame(Enumerable.Repeat(CByte(&HFF), 520).ToArray(), 524)
        Dim longBadSum() As Byte = longFrame.Clone()
        longBadSum(522) = 0
        Using pusher As New UdpClient()
            For Each frame As Byte() In {badSum, badStart, badEnd, long38, longBadSum, longFrame}
                pusher.Send(frame, frame.Length, New IPEndPoint(IPAddress.Loopback, port))
            Next
        End Using
        Threading.Thread.Sleep(300)
        Assert.Equal(Hex(good), watch.getdata())
        Assert.Equal(Hex(longFrame), watch.getdata())
        Assert.Equal("", watch.getdata())
        watch.close()
    End Sub

    <Fact>
    Public Sub UdpGetReturnsTheControllersReplyByAddressHostNameAndBroadcast()
        Dim controller As New DoorController()
        Try
            Dim comm As New WGUDPComm()
            Dim reply As String = ""
            For Each ipAddr As String In {"127.0.0.1", "localhost", "", "255.255.255.255"}
                Assert.Equal(0L, comm.udp_get(Command("01021110"), 300, 0, reply, ipAddr))
                Assert.Equal(Hex(DoorController.Frame(New Byte() {1, 2, &H11, &H10})), reply)
            Next
            Assert.Equal(0L, comm.udp_get(Command("01021110", 524), 300, 0, reply, "127.0.0.1"))
            Assert.Equal(Hex(DoorController.Frame(New Byte() {1, 2, &H11, &H10}, 524)), reply)
        Finally
            controller.Close()
        End Try
    End Sub

    <Fact>
    Public Sub NoWaitCommandsReturnAtOnceWithTheCommand()
        Dim comm As New WGUDPComm()
        Dim reply As String = ""
        For Each code As String In {"0D11", "FF11", "FF10", "0211", "F211"}
            Dim started As DateTime = DateTime.Now
            Assert.Equal(0L, comm.udp_get(Command("0102" & code), 300, 0, reply, "127.0.0.1", FreePort()))
            Assert.Equal(Command("0102" & code), reply)
            Assert.True(DateTime.Now - started < TimeSpan.FromMilliseconds(500))
        Next
    End Sub

    <Fact>
    Public Sub ReplyFromAnotherAddressIsPassedOverAndNoReplyGivesMinus13()
        Using peer As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Dim port As Integer = CType(peer.Client.LocalEndPoint, IPEndPoint).Port
            Dim answer As New Threading.Thread(
                Sub()
                    Dim sender As New IPEndPoint(IPAddress.Any, 0)
                    peer.Receive(sender)
                    For Each frame As Byte() In {DoorController.Frame(New Byte() {9, 9, &H11, &H10}), DoorController.Frame(New Byte() {1, 2, &H11, &H10, 5})}
                        peer.Send(frame, frame.Length, sender)
                    Next
                End Sub)
            answer.Start()
            Dim comm As New WGUDPComm()
            Dim reply As String = ""
            Assert.Equal(0L, comm.udp_get(Command("01021110"), 300, 0, reply, "127.0.0.1", port))
            Assert.Equal(Hex(DoorController.Frame(New Byte() {1, 2, &H11, &H10, 5})), reply)
            answer.Join()

            Assert.Equal(-13L, comm.udp_get(Command("01021110"), 300, 0, reply, "127.0.0.1", port))
            Assert.Equal("", reply)
        End Using
    End Sub
End Class
