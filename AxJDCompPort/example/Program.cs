using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using AxJDCompPort;
using JDCompPort;

// Does the host's part on the stand-in device: advises the control's multicaster as AxHost's
// CreateSink does on Windows, and creates the event provider as the CLR does for a COM object.
static class Program
{
    static void Main()
    {
        Stubs.JDDevice device = new Stubs.JDDevice();

        AxJDComponent control = new AxJDComponent();
        control.OnRead += (sender, e) => Console.WriteLine("control OnRead s={0} t={1} devid={2} waveFile={3} sender is control: {4}", e.s, e.t, e.devid, e.waveFile, sender == control);
        control.OnOpen += (sender, e) => Console.WriteLine("control OnOpen");
        control.OnClose += (sender, e) => Console.WriteLine("control OnClose");
        control.OnWaveIn += (sender, e) => Console.WriteLine("control OnWaveIn wavestring={0} count={1} devid={2}", e.wavestring, e.count, e.devid);
        control.OnKeyPress += (sender, e) => Console.WriteLine("control OnKeyPress key={0} devid={1}", e.key, e.devid);
        Guid iid = typeof(IJDComponentEvents).GUID;
        IConnectionPoint point;
        device.FindConnectionPoint(ref iid, out point);
        int cookie;
        point.Advise(new AxJDComponentEventMulticaster(control), out cookie);

        ComEventInterfaceAttribute events = (ComEventInterfaceAttribute)typeof(IJDComponentEvents_Event).GetCustomAttributes(typeof(ComEventInterfaceAttribute), false)[0];
        IJDComponentEvents_Event provider = (IJDComponentEvents_Event)Activator.CreateInstance(events.EventProvider, device);
        JDCompPort.IJDComponentEvents_OnReadEventHandler first = (s, t, devid, waveFile) => Console.WriteLine("provider OnRead #1 s={0} t={1} devid={2} waveFile={3}", s, t, devid, waveFile);
        JDCompPort.IJDComponentEvents_OnReadEventHandler second = (s, t, devid, waveFile) => Console.WriteLine("provider OnRead #2 s={0} t={1} devid={2} waveFile={3}", s, t, devid, waveFile);
        provider.OnRead += first;
        provider.OnRead += second;
        provider.OnOpen += () => Console.WriteLine("provider OnOpen");
        provider.OnClose += () => Console.WriteLine("provider OnClose");
        provider.OnWaveIn += (wavestring, count, devid) => Console.WriteLine("provider OnWaveIn wavestring={0} count={1} devid={2}", wavestring, count, devid);
        provider.OnKeyPress += (key, devid) => Console.WriteLine("provider OnKeyPress key={0} devid={1}", key, devid);

        device.Open();
        device.Read("1234567890", 2.5, "dev1", "rec1.wav");
        device.WaveIn("ABCD", 4, "dev1");
        device.KeyPress("5", "dev1");
        device.Close();

        Console.WriteLine("-- provider OnRead #1 removed");
        provider.OnRead -= first;
        device.Read("0987654321", 3.25, "dev2", "rec2.wav");
    }
}
