' A calling program of WComm_UDP, with the stand-in controller on 127.0.0.1. It runs in its output
' folder, where iCCardCust.config points broadcasts at 127.0.0.1.
Imports WComm_UDP

Module Program
    Sub Main()
        Dim controller As New Stubs.DoorController()

        Dim watch As New WComm_Watch()
        watch.start(61005)
        Threading.Thread.Sleep(300)
        controller.Push(61005, New Byte() {&H1, &H2, &H20, &H55, &H1, &H2, &H3})
        controller.Push(61005, New Byte() {&H1, &H2, &H20, &H55, &H4, &H5, &H6})
        Threading.Thread.Sleep(300)
        For i As Integer = 1 To 3
            Dim frame As String = watch.getdata()
            Console.WriteLine("getdata: [" & frame & "] ErrCode " & watch.ErrCode)
        Next
        watch.close()

        Dim comm As New WGUDPComm()
        Dim body As String = "0102" & "1110" & "0A0B0C" & New String("0"c, 46)
        Dim command As String = "7E" & body & WComm_Tools._checkSum(body) & "0D"
        Dim reply As String = ""
        Console.WriteLine("command: " & command)
        Console.WriteLine("udp_get " & comm.udp_get(command, 300, 0, reply, "127.0.0.1") & " reply: " & reply)

        body = "0102" & "FF10" & New String("0"c, 52)
        command = "7E" & body & WComm_Tools._checkSum(body) & "0D"
        Console.WriteLine("no-wait udp_get " & comm.udp_get(command, 300, 0, reply, "127.0.0.1") & " reply: " & reply)
        controller.Close()
    End Sub
End Module
