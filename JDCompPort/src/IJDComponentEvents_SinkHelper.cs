namespace JDCompPort {
    using System.Runtime.InteropServices;
    
    /// <summary>
    /// One advised sink per handler: the device calls it, and it calls the one delegate it holds.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class IJDComponentEvents_SinkHelper : IJDComponentEvents {
        public int m_dwCookie;
        public IJDComponentEvents_OnReadEventHandler m_OnReadDelegate;
        public IJDComponentEvents_OnOpenEventHandler m_OnOpenDelegate;
        public IJDComponentEvents_OnCloseEventHandler m_OnCloseDelegate;
        public IJDComponentEvents_OnWaveInEventHandler m_OnWaveInDelegate;
        public IJDComponentEvents_OnKeyPressEventHandler m_OnKeyPressDelegate;
        
        public void OnRead(string s, double t, string devid, string waveFile) {
            if (m_OnReadDelegate != null) {
                m_OnReadDelegate(s, t, devid, waveFile);
            }
        }
        
        public void OnOpen() {
            if (m_OnOpenDelegate != null) {
                m_OnOpenDelegate();
            }
        }
        
        public void OnClose() {
            if (m_OnCloseDelegate != null) {
                m_OnCloseDelegate();
            }
        }
        
        public void OnWaveIn(object wavestring, int count, string devid) {
            if (m_OnWaveInDelegate != null) {
                m_OnWaveInDelegate(wavestring, count, devid);
            }
        }
        
        public void OnKeyPress(string key, string devid) {
            if (m_OnKeyPressDelegate != null) {
                m_OnKeyPressDelegate(key, devid);
            }
        }
    }
}
