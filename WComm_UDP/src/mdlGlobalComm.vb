Module mdlGlobalComm

    Public Const WGCOMM_OK As Integer = 0
    Public Const WGCOMM_FRAMEINVALID As Integer = -14
    Public Const WGCOMM_FAIL As Integer = -53

    Public Const FRAME_SIZE As Int32 = 34

    Public Const COMM_STARTFLAG As String = "7E"
    Public Const COMM_ENDFLAG As String = "0D"

    '  - UDP Communicaiton Setting

    Public Const COMM_UDP_PORT As Int64 = 60000

    ''' <summary>
    ''' Where broadcasts go: the address under key broadcastIP in iCCardCust.config, else
    ''' 255.255.255.255.
    ''' </summary>
    Public Function broadcastAddress() As Net.IPAddress
        Dim ipAddr As String = WComm_Tools.GetKeyVal("broadcastIP")
        If ipAddr = "" Then Return Net.IPAddress.Broadcast
        Return Net.IPAddress.Parse(ipAddr)
    End Function

    ''' <summary>
    ''' Byte forms of COMM_STARTFLAG and COMM_ENDFLAG; keep both pairs in step.
    ''' </summary>
    Public Const conFrameStart As Byte = &H7E   '帧起始
    Public Const conFrameEnd As Byte = &HD      '帧结束

    ''' <summary>
    ''' Commands that are Nothing or 20 characters or shorter always expect a reply. Otherwise
    ''' characters 7 to 10 (1-based) are the device code: "7E0102FF10..." gives "FF10", so no
    ''' reply.
    ''' </summary>
    Public Function isWaitBack(ByVal cmdString As String) As Boolean
        isWaitBack = True
        Try
            If (cmdString Is Nothing) Then Exit Function

            If (cmdString.Length > 20) Then
                Dim strDevId As String = UCase(Mid(cmdString, 7, 4))

                If (StrComp(strDevId, "0D11") = 0) Then
                    isWaitBack = False
                ElseIf (StrComp(strDevId, "FF11") = 0) Then
                    isWaitBack = False
                ElseIf (StrComp(strDevId, "FF10") = 0) Then
                    isWaitBack = False
                ElseIf (StrComp(strDevId, "0211") = 0) Then
                    isWaitBack = False
                ElseIf (StrComp(strDevId, "F211") = 0) Then
                    isWaitBack = False
                Else
                    isWaitBack = True
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Module
