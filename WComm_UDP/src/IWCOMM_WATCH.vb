''' <summary>
''' What a caller sees of the watch: WComm_Watch implements it.
''' </summary>
Public Interface IWCOMM_WATCH
    Function start(ByVal ipPort As Integer) As Long
    Function close() As Long
    Function getdata() As String
    ReadOnly Property ErrCode() As Long
    ReadOnly Property ErrMessage() As String
End Interface
