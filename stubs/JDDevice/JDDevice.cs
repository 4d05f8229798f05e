// Stand-in for the JD device control, which can't be had here (no COM, no hardware): a plain
// object with the control's IJDComponentEvents connection point. Each method below is what the
// device does when its event happens: it calls that event on every advised sink.
namespace Stubs {
    using System;
    using System.Collections.Generic;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using JDCompPort;

    public class JDDevice : IConnectionPointContainer, IConnectionPoint {
        private readonly SortedDictionary<int, IJDComponentEvents> sinks = new SortedDictionary<int, IJDComponentEvents>();
        private int nextCookie = 1;

        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP) {
            if (riid != typeof(IJDComponentEvents).GUID) {
                // CONNECT_E_NOCONNECTION
                throw new COMException("no such connection point", unchecked((int)0x80040200));
            }
            ppCP = this;
        }

        public void Advise(object pUnkSink, out int pdwCookie) {
            pdwCookie = nextCookie++;
            sinks.Add(pdwCookie, (IJDComponentEvents)pUnkSink);
        }

        public void Unadvise(int dwCookie) {
            if (!sinks.Remove(dwCookie)) {
                throw new ArgumentException("cookie not advised: " + dwCookie);
            }
        }

        public void Read(string s, double t, string devid, string waveFile) {
            foreach (IJDComponentEvents sink in Advised()) sink.OnRead(s, t, devid, waveFile);
        }

        public void Open() {
            foreach (IJDComponentEvents sink in Advised()) sink.OnOpen();
        }

        public void Close() {
            foreach (IJDComponentEvents sink in Advised()) sink.OnClose();
        }

        public void WaveIn(object wavestring, int count, string devid) {
            foreach (IJDComponentEvents sink in Advised()) sink.OnWaveIn(wavestring, count, devid);
        }

        public void KeyPress(string key, string devid) {
            foreach (IJDComponentEvents sink in Advised()) sink.OnKeyPress(key, devid);
        }

        // A copy, so a handler may add or remove handlers while an event is raised.
        private List<IJDComponentEvents> Advised() {
            return new List<IJDComponentEvents>(sinks.Values);
        }

        public void EnumConnections(out IEnumConnections ppEnum) { throw new NotImplementedException(); }
        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) { throw new NotImplementedException(); }
        public void GetConnectionInterface(out Guid pIID) { throw new NotImplementedException(); }
        public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC) { throw new NotImplementedException(); }
    }
}
