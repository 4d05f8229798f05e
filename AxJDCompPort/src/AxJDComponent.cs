namespace AxJDCompPort {
    using System;
    using System.Windows.Forms;
    
    
    /// <summary>
    /// The JD device control on a form. The control's class id is in no file of this program, so
    /// the one below is a new GUID given to it here.
    /// </summary>
    public class AxJDComponent : AxHost {
        
        private AxHost.ConnectionPointCookie cookie;
        
        private AxJDComponentEventMulticaster eventMulticaster;
        
        public AxJDComponent() : 
                base("6f1d2c3e-8a47-4b6e-9c21-5d0e7f3a9b14") {
        }
        
        public event IJDComponentEvents_OnReadEventHandler OnRead;
        
        public event EventHandler OnOpen;
        
        public event EventHandler OnClose;
        
        public event IJDComponentEvents_OnWaveInEventHandler OnWaveIn;
        
        public new event IJDComponentEvents_OnKeyPressEventHandler OnKeyPress;
        
        protected override void CreateSink() {
            try {
                this.eventMulticaster = new AxJDComponentEventMulticaster(this);
                this.cookie = new AxHost.ConnectionPointCookie(this.GetOcx(), this.eventMulticaster, typeof(JDCompPort.IJDComponentEvents));
            }
            catch (Exception) {
            }
        }
        
        protected override void DetachSink() {
            try {
                this.cookie.Disconnect();
            }
            catch (Exception) {
            }
        }
        
        internal void RaiseOnOnRead(object sender, IJDComponentEvents_OnReadEvent e) {
            if ((this.OnRead != null)) {
                this.OnRead(sender, e);
            }
        }
        
        internal void RaiseOnOnOpen(object sender, EventArgs e) {
            if ((this.OnOpen != null)) {
                this.OnOpen(sender, e);
            }
        }
        
        internal void RaiseOnOnClose(object sender, EventArgs e) {
            if ((this.OnClose != null)) {
                this.OnClose(sender, e);
            }
        }
        
        internal void RaiseOnOnWaveIn(object sender, IJDComponentEvents_OnWaveInEvent e) {
            if ((this.OnWaveIn != null)) {
                this.OnWaveIn(sender, e);
            }
        }
        
        internal void RaiseOnOnKeyPress(object sender, IJDComponentEvents_OnKeyPressEvent e) {
            if ((this.OnKeyPress != null)) {
                this.OnKeyPress(sender, e);
            }
        }
    }
    
    public delegate void IJDComponentEvents_OnReadEventHandler(object sender, IJDComponentEvents_OnReadEvent e);
    
    public class IJDComponentEvents_OnReadEvent {
        
        public string s;
        
        public double t;
        
        public string devid;
        
        public string waveFile;
        
        public IJDComponentEvents_OnReadEvent(string s, double t, string devid, string waveFile) {
            this.s = s;
            this.t = t;
            this.devid = devid;
            this.waveFile = waveFile;
        }
    }
    
    public delegate void IJDComponentEvents_OnWaveInEventHandler(object sender, IJDComponentEvents_OnWaveInEvent e);
    
    public class IJDComponentEvents_OnWaveInEvent {
        
        public object wavestring;
        
        public int count;
        
        public string devid;
        
        public IJDComponentEvents_OnWaveInEvent(object wavestring, int count, string devid) {
            this.wavestring = wavestring;
            this.count = count;
            this.devid = devid;
        }
    }
    
    public delegate void IJDComponentEvents_OnKeyPressEventHandler(object sender, IJDComponentEvents_OnKeyPressEvent e);
    
    public class IJDComponentEvents_OnKeyPressEvent {
        
        public string key;
        
        public string devid;
        
        public IJDComponentEvents_OnKeyPressEvent(string key, string devid) {
            this.key = key;
            this.devid = devid;
        }
    }
}
