''' <summary>
''' Exchanges command and reply frames with devices over UDP. A background thread receives
''' datagrams. It keeps short frames whose start byte, end byte and checksum pass, and long 524-byte
''' frames whose checksum passes. Each kept frame becomes an uppercase hex string in a synchronized
''' queue. udp_get turns a hex command into bytes, resolves where to send it, drains the queue,
''' sends from the listener's own socket, then polls the queue until a matching reply arrives or
''' time runs out. WGUDPComm_Watch binds the same receive logic to a chosen port, hands frames out
''' through getdata and is shut down with stopWatch.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> Public Class WGUDPComm
    Private udpListenServer As New Net.Sockets.UdpClient
    Public bUDPListenStop As Boolean = False
    Private UDPListenThread As Threading.Thread
    Public UDPQueue As Queue
    Public watchTryInterval As Long
    ''' <summary>
    ''' Size in bytes of a long frame; as hex it is 1048 characters, which is the command length
    ''' udp_get uses to pick a long send buffer.
    ''' </summary>
    Private Const LARGEFRAME_SIZE As Long = 524
    ''' <summary>
    ''' Shared floor for the wait in udp_get, so raising it lengthens waits for every instance.
    ''' </summary>
    Public Shared minUDPWaitTimeout As Long = 0
    ''' <summary>
    ''' Largest elapsed tick count seen inside udp_get's wait loop.
    ''' </summary>
    Private tmax As Long = 0

    ''' <summary>
    ''' Runs on the background thread for the life of the object. The opening two-byte broadcast
    ''' gives the unbound socket a local port, which Receive needs; udp_get sends from this same
    ''' socket, so device replies come back here.
    ''' </summary>
    Private Sub UDPListenProc()
        Try
            Dim bCount As Integer
            Dim ret As Long
            Dim vData(1) As Byte
            vData(0) = 13
            vData(1) = 13
            Try
                Dim i As Integer, checksum As Long
                ' A placeholder only; Receive overwrites it with each sender's endpoint.
                Dim ipep As New Net.IPEndPoint(Net.IPAddress.Any, 0)
                Dim broadcastEP As New Net.IPEndPoint(broadcastAddress(), COMM_UDP_PORT)

                udpListenServer.Send(vData, vData.Length, broadcastEP)

                Do
                    Dim recData() As Byte
                    Try
                        ' Receive blocks, so bUDPListenStop is only checked after a datagram
                        ' arrives.
                        recData = udpListenServer.Receive(ipep)
                    Catch ex As Net.Sockets.SocketException
                        ' A reset reported for an earlier send fails only this wait.
                        Continue Do
                    End Try

                    bCount = recData.Length
                    If bCount = FRAME_SIZE Then
                        Dim hexFrame As String = ""
                        ' Each byte becomes two uppercase hex digits (0x0A gives "0A"), so the 34
                        ' checked bytes give a 68-character string.
                        For i = 0 To 33
                            hexFrame = hexFrame & Hex(recData(i)).PadLeft(2, "0"c)
                        Next i
                        If recData(33) <> conFrameEnd Or recData(0) <> conFrameStart Then
                            ret = WGCOMM_FRAMEINVALID
                        Else
                            checksum = 0
                            ' Bytes 1 to 30 are summed and compared with the little-endian value
                            ' in bytes 31 (low) and 32 (high). A sum of 291 (0x0123) must appear
                            ' as 0x23 then 0x01; the largest sum, 30 × 255 = 7650, fits without
                            ' wrapping.
                            For i = 1 To 30
                                checksum = CInt(recData(i)) + checksum
                            Next i
                            If checksum <> CInt(recData(32)) * 256 + CInt(recData(31)) Then
                                ret = WGCOMM_FRAMEINVALID
                            Else
                                UDPQueue.Enqueue(hexFrame)
                                ' Past 4096 queued frames the whole queue is emptied, including
                                ' the frame just added.
                                If UDPQueue.Count > 4096 Then
                                    UDPQueue.Clear()
                                End If
                                ret = WGCOMM_OK
                            End If
                        End If
                    End If

                    ' Any non-zero multiple of 524 bytes counts as a long frame, but only the
                    ' first 524 bytes are converted and checked.
                    If bCount > 0 AndAlso bCount Mod LARGEFRAME_SIZE = 0 Then
                        Dim hexFrame As String = ""
                        For i = 0 To CInt(LARGEFRAME_SIZE - 1)
                            hexFrame = hexFrame & Hex(recData(i)).PadLeft(2, "0"c)
                        Next i
                        checksum = 0
                        ' Bytes 1 to 520 are summed and taken mod 65536, then compared with byte
                        ' 521 (low) and byte 522 (high). A sum of 70000 becomes 4464 = 0x1170, so
                        ' byte 521 must be 0x70 and byte 522 must be 0x11.
                        For i = 1 To CInt(LARGEFRAME_SIZE - 4)
                            checksum = CInt(recData(i)) + checksum
                        Next i
                        If checksum Mod 65536 <> CInt(recData(CInt(LARGEFRAME_SIZE - 2))) * 256 + CInt(recData(CInt(LARGEFRAME_SIZE - 3))) Then
                            ret = WGCOMM_FRAMEINVALID
                        Else
                            UDPQueue.Enqueue(hexFrame)
                            If UDPQueue.Count > 4096 Then
                                UDPQueue.Clear()
                            End If
                            ret = WGCOMM_OK
                        End If
                    End If

                Loop Until bUDPListenStop

                ' Reached only once the stop flag is seen; any exception skips it and ends the
                ' thread silently.
                udpListenServer.Close()
            Catch ex As Exception

            End Try
        Catch ex As Threading.ThreadInterruptedException
        Catch ex As Exception
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Returns -13 when the address can't be resolved, on any exception or on timeout. It returns
    ''' WGCOMM_OK when isWaitBack says no reply is needed, or when a matching reply is put in
    ''' recString.
    ''' </summary>
    Public Function udp_get(ByVal commandString As String, ByVal parWaitMs As Integer, ByVal tcpClientIndex As Integer, ByRef recString As String, ByVal ipAddr As String, Optional ByVal ipPort As Integer = COMM_UDP_PORT) As Long
        Dim ccount As Integer
        Dim ipep As Net.IPEndPoint
        Dim ret As Long

        Dim sendBuf(33) As Byte

        With Me.udpListenServer
            ret = -13

            Try
                Dim ipAddrs() As Net.IPAddress
                Dim ipHostEntry As Net.IPHostEntry
                ' An empty or all-ones address broadcasts on COMM_UDP_PORT and ignores ipPort.
                If ipAddr = "" OrElse ipAddr = "255.255.255.255" Then
                    ipep = New Net.IPEndPoint(broadcastAddress(), COMM_UDP_PORT)
                Else
                    Dim isNumericAddress As Boolean = True
                    For ccount = 0 To ipAddr.Length - 1
                        Dim ipChar As String = ipAddr.Substring(ccount, 1)
                        If (Not (IsNumeric(ipChar) Or ipChar = ".")) Then
                            isNumericAddress = False
                            Exit For
                        End If
                    Next

                    If isNumericAddress Then
                        ipep = New Net.IPEndPoint(Net.IPAddress.Parse(ipAddr), ipPort)
                    Else
                        ipHostEntry = Net.Dns.GetHostByName(ipAddr)
                        ipAddrs = ipHostEntry.AddressList
                        ' Uses the first resolved address; an empty list returns -13 without
                        ' sending.
                        If ipAddrs.Length > 0 Then
                            ipep = New Net.IPEndPoint(ipAddrs(0), ipPort)
                        Else
                            Return ret
                        End If
                    End If
                End If

                ' Discards stale frames so the wait below only sees answers that arrive after this
                ' send.
                Do While (UDPQueue.Count > 0)
                    recString = CStr(UDPQueue.Dequeue())
                Loop

                UDPQueue.Clear()

                '2007-10-07 增加对长帧的支持，只要命令帧的长度为1048字符，即为长帧
                If commandString.Length = 1048 Then
                    ' A 1048-character command fills 524 bytes; any other length uses the 34-byte
                    ' buffer.
                    ReDim sendBuf(523)
                    For ccount = 0 To CInt(LARGEFRAME_SIZE - 1)
                        ' Each two-character pair is read as hex, so "7E" gives 126; a pair that
                        ' isn't numeric as hex becomes 0.
                        sendBuf(ccount) = IIf(IsNumeric("&H" & Mid(commandString, 1 + 2 * ccount, 2)), Val("&H" & Mid(commandString, 1 + 2 * ccount, 2)), 0)
                    Next
                Else  '短帧
                    For ccount = 0 To 33
                        sendBuf(ccount) = IIf(IsNumeric("&H" & Mid(commandString, 1 + 2 * ccount, 2)), Val("&H" & Mid(commandString, 1 + 2 * ccount, 2)), 0)
                    Next
                End If

                '发送命令
                .Send(sendBuf, sendBuf.Length, ipep)

                ' When isWaitBack reports no reply expected, returns at once with the command
                ' echoed in recString.
                If Not isWaitBack(commandString) Then
                    recString = commandString
                    Return WGCOMM_OK
                End If

                Dim lTimeout As Long
                Dim loopWaitMs As Integer

                If watchTryInterval > 10000 Then
                    watchTryInterval = 100
                End If
                loopWaitMs = parWaitMs

                ' Raises the wait to the shared minimum. With the minimum at 0 a negative wait
                ' stays negative, and the next line turns it into 40 ms.
                loopWaitMs = CInt(Math.Max(loopWaitMs, minUDPWaitTimeout))

                If loopWaitMs < 0 Then loopWaitMs = 40  'if loop wait is  not spefified ,then loopwaitms=40
                Dim tickStart As Long
                Dim returnVal As String
                Dim tickWait As Long
                Dim passes As Long

                '最大程序等待时间至少为500ms
                If ipAddr = "" Then
                    tickWait = Math.Max(msToTicks(loopWaitMs), msToTicks(500))
                Else
                    tickWait = Math.Max(msToTicks(loopWaitMs), msToTicks(1000))
                End If
                tickStart = DateTime.Now.Ticks
                lTimeout = tickStart + tickWait
                passes = 0
                recString = ""
                ' Polls the queue and sleeps 30 ms whenever it is empty.
                Do While (DateTime.Now.Ticks < lTimeout)
                    If UDPQueue.Count > 0 Then
                        returnVal = CStr(UDPQueue.Dequeue())

                        ' A short reply is accepted when the command's characters 3 to 6 (bytes 1
                        ' and 2) are "FFFF" or equal the reply's. Otherwise the reply is dropped
                        ' and waiting goes on, leaving it in recString.
                        If returnVal.Length <= 68 Then
                            recString = returnVal
                            If UCase(Mid(commandString, 3, 4)) = "FFFF" OrElse UCase(Mid(commandString, 3, 4)) = UCase(Mid(recString, 3, 4)) Then
                                Return WGCOMM_OK
                            End If
                        ElseIf (returnVal.Length Mod (LARGEFRAME_SIZE * 2) = 0) Then
                            recString &= returnVal
                            'this should be the last package of a longdata message
                            Return WGCOMM_OK
                        End If
                    Else

                        System.Threading.Thread.Sleep(30)

                    End If
                    passes += 1
                    ' Caps the loop at 10000 passes even if the deadline has not been reached.
                    If passes > 10000 Then
                        Exit Do
                    End If
                    If tmax < DateTime.Now.Ticks - tickStart Then tmax = DateTime.Now.Ticks - tickStart
                Loop
            Catch ex As Exception
            End Try
        End With

        ' Reached on timeout or after an exception, with ret still -13.
        Return ret

    End Function

    ''' <summary>
    ''' A DateTime tick is 100 ns, so 1 ms is 10,000 ticks.
    ''' </summary>
    Private Function msToTicks(ByVal ms As Long) As Long
        Return ms * 1000 * 10
    End Function

    ''' <summary>
    ''' The queue is created before the thread starts because the listener writes to it at once. It
    ''' is synchronized because that thread and callers share it, and start-up failures are
    ''' swallowed.
    ''' </summary>
    Sub New()

        Try
            UDPQueue = Queue.Synchronized(New Queue)
            UDPListenThread = New Threading.Thread(AddressOf UDPListenProc)
            UDPListenThread.IsBackground = True
            UDPListenThread.Start()

        Catch ex As Exception
        End Try
    End Sub
End Class


''' <summary>
''' Listens on a caller-chosen port instead of the sending socket, so callers pull frames with
''' getdata instead of waiting on a command.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> Friend Class WGUDPComm_Watch
    Private udpListenServer As Net.Sockets.UdpClient
    Public bUDPListenStop As Boolean = False
    Private UDPListenThread As Threading.Thread
    Public UDPQueue As Queue
    Public watchTryInterval As Long
    Private Const LARGEFRAME_SIZE As Long = 524
    Private tmax As Long = 0
    Private UDPListenPort As Integer

    ''' <summary>
    ''' Same validation and queueing as WGUDPComm's listener, but the socket is created here on
    ''' UDPListenPort.
    ''' </summary>
    Private Sub UDPListenProc()
        Try
            Dim bCount As Integer
            Dim ret As Long
            Dim vData(1) As Byte
            vData(0) = 13
            vData(1) = 13
            Try
                Dim i As Integer, checksum As Long

                ' Overwritten by Receive with each sender's endpoint.
                Dim ipep As New Net.IPEndPoint(Net.IPAddress.Parse("127.0.0.1"), UDPListenPort)
                Dim broadcastEP As New Net.IPEndPoint(broadcastAddress(), COMM_UDP_PORT)

                ' Binds on all interfaces at the given port; if the port is taken this throws, and
                ' the outer catch ends the thread quietly.
                udpListenServer = New Net.Sockets.UdpClient(UDPListenPort)

                udpListenServer.Send(vData, vData.Length, broadcastEP)

                Do
                    Dim recData() As Byte
                    Try
                        recData = udpListenServer.Receive(ipep)
                    Catch ex As Net.Sockets.SocketException
                        ' A reset reported for an earlier send fails only this wait.
                        Continue Do
                    End Try

                    bCount = recData.Length
                    ' A 38-byte datagram is also accepted; only its first 34 bytes are checked and
                    ' queued.
                    If bCount = FRAME_SIZE OrElse bCount = 38 Then
                        Dim hexFrame As String = ""
                        For i = 0 To 33
                            hexFrame = hexFrame & Hex(recData(i)).PadLeft(2, "0"c)
                        Next i
                        If recData(33) <> conFrameEnd Or recData(0) <> conFrameStart Then
                            ret = WGCOMM_FRAMEINVALID
                        Else
                            checksum = 0
                            For i = 1 To 30
                                checksum = CInt(recData(i)) + checksum
                            Next i
                            If checksum <> CInt(recData(32)) * 256 + CInt(recData(31)) Then
                                ret = WGCOMM_FRAMEINVALID
                            Else
                                UDPQueue.Enqueue(hexFrame)
                                If UDPQueue.Count > 4096 Then
                                    UDPQueue.Clear()
                                End If
                                ret = WGCOMM_OK
                            End If
                        End If
                    End If

                    If bCount > 0 AndAlso bCount Mod LARGEFRAME_SIZE = 0 Then
                        Dim hexFrame As String = ""
                        For i = 0 To CInt(LARGEFRAME_SIZE - 1)
                            hexFrame = hexFrame & Hex(recData(i)).PadLeft(2, "0"c)
                        Next i
                        checksum = 0
                        For i = 1 To CInt(LARGEFRAME_SIZE - 4)
                            checksum = CInt(recData(i)) + checksum
                        Next i
                        If checksum Mod 65536 <> CInt(recData(CInt(LARGEFRAME_SIZE - 2))) * 256 + CInt(recData(CInt(LARGEFRAME_SIZE - 3))) Then
                            ret = WGCOMM_FRAMEINVALID
                        Else
                            UDPQueue.Enqueue(hexFrame)
                            If UDPQueue.Count > 4096 Then
                                UDPQueue.Clear()
                            End If
                            ret = WGCOMM_OK
                        End If
                    End If

                Loop Until bUDPListenStop

                ' The Finally below closes the socket again, so it is released even when an
                ' exception leaves the loop.
                udpListenServer.Close()
            Catch ex As Exception
                Throw ex
            Finally
                Try
                    udpListenServer.Close()
                Catch ex As Exception
                End Try
            End Try

        Catch ex As Threading.ThreadInterruptedException
            Throw ex
        Catch ex As Exception
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Never blocks: returns the oldest frame, or an empty string and -3 when nothing is queued.
    ''' </summary>
    Public Function getdata(ByRef recString As String) As Long
        If UDPQueue.Count > 0 Then
            recString = UDPQueue.Dequeue
            Return WGCOMM_OK
        Else
            recString = ""
            Return -3
        End If
    End Function

    Private Function msToTicks(ByVal ms As Long) As Long
        Return ms * 1000 * 10
    End Function

    ''' <summary>
    ''' The port is stored before the thread starts because the listener reads it when it binds.
    ''' Here start-up failures are rethrown to the caller.
    ''' </summary>
    Sub New(ByVal ipPort As Integer)

        Try
            UDPListenPort = ipPort

            UDPQueue = Queue.Synchronized(New Queue)
            UDPListenThread = New Threading.Thread(AddressOf UDPListenProc)
            UDPListenThread.IsBackground = True
            UDPListenThread.Start()

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Closing the socket ends a Receive that is blocked waiting. Both fields are cleared
    ''' afterwards, so a second call does nothing.
    ''' </summary>
    Public Sub stopWatch()
        Try
            If UDPListenThread IsNot Nothing Then UDPListenThread.Interrupt()

            UDPListenThread = Nothing

            If udpListenServer IsNot Nothing Then udpListenServer.Close()

            udpListenServer = Nothing

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
