' Wraps a WGUDPComm_Watch listener on a given UDP port behind IWCOMM_WATCH and turns exceptions
' into error codes. start closes any earlier listener and builds a new one, getdata takes received
' text from it, and close sets its stop flag, waits, stops it and drops it. Each of these three
' calls first resets the shared code and description, so ErrCode and ErrMessage describe only the
' latest call.
Imports System.Net.Sockets
Imports System.Threading


Public Class WComm_Watch
    Implements IWCOMM_WATCH

    Dim wgudp As WGUDPComm_Watch = Nothing
    Private m_lErrCode As Long
    Private m_strErrDesc As String

    Public Function start(ByVal ipPort As Integer) As Long Implements IWCOMM_WATCH.start

        ' A watch already running is stopped first, so its port is free again.
        close()
        m_strErrDesc = ""
        m_lErrCode = WGCOMM_OK

        Try

            wgudp = New WGUDPComm_Watch(ipPort)

        Catch ex As Exception

            m_strErrDesc = ex.ToString
            m_lErrCode = WGCOMM_FAIL

        End Try

        Return m_lErrCode

    End Function

    Public Function close() As Long Implements IWCOMM_WATCH.close

        m_strErrDesc = ""
        m_lErrCode = WGCOMM_OK

        Try

            ' With no listener, Exit Function returns the default 0, which equals WGCOMM_OK.
            If wgudp Is Nothing Then Exit Function

            ' The flag is set, and time allowed, before stopWatch runs.
            wgudp.bUDPListenStop = True

            System.Threading.Thread.Sleep(100)

            wgudp.stopWatch()
            System.Threading.Thread.Sleep(50)
            wgudp = Nothing

        Catch ex As Exception
            m_strErrDesc = ex.ToString

            m_lErrCode = WGCOMM_FAIL
        End Try

        Return m_lErrCode
    End Function

    Public Function getdata() As String Implements IWCOMM_WATCH.getdata
        Dim recString As String = ""

        m_strErrDesc = ""
        m_lErrCode = WGCOMM_OK

        Try

            ' Before start or after close, wgudp is Nothing, so this throws; the catch gives
            ' WGCOMM_FAIL and an empty string.
            m_lErrCode = wgudp.getdata(recString)

        Catch ex As Exception
            m_strErrDesc = ex.ToString
            m_lErrCode = WGCOMM_FAIL
        End Try

        Return recString

    End Function

    Public ReadOnly Property ErrCode() As Long Implements IWCOMM_WATCH.ErrCode
        Get
            Return m_lErrCode
        End Get
    End Property

    Public ReadOnly Property ErrMessage() As String Implements IWCOMM_WATCH.ErrMessage
        Get
            Return m_strErrDesc
        End Get
    End Property

    ''' <summary>
    ''' start's result is dropped here; read ErrCode after construction to know whether listening
    ''' began.
    ''' </summary>
    Public Sub New(ByVal ipPort As Integer)
        Try
            start(ipPort)
        Catch ex As Exception

        End Try

    End Sub

    Public Sub New()
    End Sub

End Class
