/*
 * Receives the JDCompPort component's event callbacks through IJDComponentEvents and re-raises
 * each one on the owning AxJDComponent. It packs the callback's arguments into an event-args
 * object and passes the parent as sender.
 */
namespace AxJDCompPort {
    using System;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
    
    
    /// <summary>
    /// With ClassInterfaceType.None no class interface is generated, so COM sees this sink only
    /// through the interfaces it implements.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public class AxJDComponentEventMulticaster : JDCompPort.IJDComponentEvents {
        
        /// <summary>
        /// Set once in the constructor; every callback forwards to it, so a null parent makes each
        /// callback throw.
        /// </summary>
        private AxJDComponent parent;
        
        public AxJDComponentEventMulticaster(AxJDComponent parent) {
            this.parent = parent;
        }
        
        public virtual void OnRead(string s, double t, string devid, string waveFile) {
            IJDComponentEvents_OnReadEvent e = new IJDComponentEvents_OnReadEvent(s, t, devid, waveFile);
            parent.RaiseOnOnRead(parent, e);
        }
        
        /// <summary>
        /// OnOpen and OnClose carry no data, so they forward a plain EventArgs.
        /// </summary>
        public virtual void OnOpen() {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnOnOpen(parent, e);
        }
        
        public virtual void OnClose() {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnOnClose(parent, e);
        }
        
        public virtual void OnWaveIn(object wavestring, int count, string devid) {
            IJDComponentEvents_OnWaveInEvent e = new IJDComponentEvents_OnWaveInEvent(wavestring, count, devid);
            parent.RaiseOnOnWaveIn(parent, e);
        }
        
        public virtual void OnKeyPress(string key, string devid) {
            IJDComponentEvents_OnKeyPressEvent e = new IJDComponentEvents_OnKeyPressEvent(key, devid);
            parent.RaiseOnOnKeyPress(parent, e);
        }
    }
}
