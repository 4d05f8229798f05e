namespace JDCompPort {
    using System.Runtime.InteropServices;
    
    /// <summary>
    /// The device's event interface; its IID is the one the event provider looks up.
    /// </summary>
    [Guid("b4040cef-ba71-427c-97fb-4cda336a497d")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IJDComponentEvents {
        void OnRead(string s, double t, string devid, string waveFile);
        void OnOpen();
        void OnClose();
        void OnWaveIn(object wavestring, int count, string devid);
        void OnKeyPress(string key, string devid);
    }
    
    public delegate void IJDComponentEvents_OnReadEventHandler(string s, double t, string devid, string waveFile);
    public delegate void IJDComponentEvents_OnOpenEventHandler();
    public delegate void IJDComponentEvents_OnCloseEventHandler();
    public delegate void IJDComponentEvents_OnWaveInEventHandler(object wavestring, int count, string devid);
    public delegate void IJDComponentEvents_OnKeyPressEventHandler(string key, string devid);
    
    /// <summary>
    /// The events of a device object; the CLR creates IJDComponentEvents_EventProvider for them.
    /// </summary>
    [ComEventInterface(typeof(IJDComponentEvents), typeof(IJDComponentEvents_EventProvider))]
    [ComVisible(false)]
    public interface IJDComponentEvents_Event {
        event IJDComponentEvents_OnReadEventHandler OnRead;
        event IJDComponentEvents_OnOpenEventHandler OnOpen;
        event IJDComponentEvents_OnCloseEventHandler OnClose;
        event IJDComponentEvents_OnWaveInEventHandler OnWaveIn;
        event IJDComponentEvents_OnKeyPressEventHandler OnKeyPress;
    }
}
