using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using JDCompPort;
using Xunit;

public class EventProviderTests
{
    // The stand-in device, seen through a counter of the provider's calls on it.
    class CountingDevice : IConnectionPointContainer, IConnectionPoint
    {
        public readonly Stubs.JDDevice Device = new Stubs.JDDevice();
        public int Finds;
        public readonly List<object> Sinks = new List<object>();
        public readonly List<int> Cookies = new List<int>();
        public readonly List<int> Unadvised = new List<int>();

        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
        {
            Finds++;
            Device.FindConnectionPoint(ref riid, out ppCP);
            ppCP = this;
        }
        public void Advise(object pUnkSink, out int pdwCookie)
        {
            Device.Advise(pUnkSink, out pdwCookie);
            Sinks.Add(pUnkSink);
            Cookies.Add(pdwCookie);
        }
        public void Unadvise(int dwCookie)
        {
            Device.Unadvise(dwCookie);
            Unadvised.Add(dwCookie);
        }
        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) { throw new NotImplementedException(); }
        public void GetConnectionInterface(out Guid pIID) { throw new NotImplementedException(); }
        public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC) { throw new NotImplementedException(); }
        public void EnumConnections(out IEnumConnections ppEnum) { throw new NotImplementedException(); }
    }

    [Fact]
    public void DeviceEventsReachHandlersOfTheProviderTheClrCreates()
    {
        Stubs.JDDevice device = new Stubs.JDDevice();
        ComEventInterfaceAttribute events = (ComEventInterfaceAttribute)typeof(IJDComponentEvents_Event).GetCustomAttributes(typeof(ComEventInterfaceAttribute), false)[0];
        Assert.Equal(typeof(IJDComponentEvents), events.SourceInterface);
        IJDComponentEvents_Event provider = (IJDComponentEvents_Event)Activator.CreateInstance(events.EventProvider, device);
        List<string> seen = new List<string>();
        provider.OnRead += (s, t, devid, waveFile) => seen.Add("read " + s + " " + t + " " + devid + " " + waveFile);
        provider.OnOpen += () => seen.Add("open");
        provider.OnClose += () => seen.Add("close");
        provider.OnWaveIn += (wavestring, count, devid) => seen.Add("wave " + wavestring + " " + count + " " + devid);
        provider.OnKeyPress += (key, devid) => seen.Add("key " + key + " " + devid);

        device.Open();
        device.Read("0123", 1.5, "d1", "a.wav");
        device.WaveIn("FF00", 2, "d1");
        device.KeyPress("#", "d2");
        device.Close();

        Assert.Equal(new[] { "open", "read 0123 1.5 d1 a.wav", "wave FF00 2 d1", "key # d2", "close" }, seen);
    }

    [Fact]
    public void FirstAddLooksUpTheConnectionPointAndEachAddAdvisesItsOwnSink()
    {
        CountingDevice device = new CountingDevice();
        IJDComponentEvents_EventProvider provider = new IJDComponentEvents_EventProvider(device);
        Assert.Equal(0, device.Finds);

        provider.add_OnOpen(() => { });
        provider.add_OnOpen(() => { });
        provider.add_OnKeyPress((key, devid) => { });

        Assert.Equal(1, device.Finds);
        Assert.Equal(3, new HashSet<object>(device.Sinks).Count);
        Assert.Equal(3, new HashSet<int>(device.Cookies).Count);
    }

    [Fact]
    public void RemovingOneHandlerUnadvisesItsSinkAloneAndTheOthersStillRun()
    {
        CountingDevice device = new CountingDevice();
        IJDComponentEvents_EventProvider provider = new IJDComponentEvents_EventProvider(device);
        int first = 0, second = 0, closed = 0;
        IJDComponentEvents_OnReadEventHandler one = (s, t, devid, waveFile) => first++;
        provider.add_OnRead(one);
        provider.add_OnRead((s, t, devid, waveFile) => second++);
        provider.add_OnClose(() => closed++);

        provider.remove_OnRead(one);
        device.Device.Read("1", 0, "d", "w");
        device.Device.Close();

        Assert.Equal(new[] { device.Cookies[0] }, device.Unadvised);
        Assert.Equal(0, first);
        Assert.Equal(1, second);
        Assert.Equal(1, closed);
    }

    [Fact]
    public void DelegateAddedTwiceNeedsTwoRemovesAndOneNeverAddedChangesNothing()
    {
        CountingDevice device = new CountingDevice();
        IJDComponentEvents_EventProvider provider = new IJDComponentEvents_EventProvider(device);
        provider.remove_OnKeyPress((key, devid) => { });
        int calls = 0, opened = 0;
        IJDComponentEvents_OnKeyPressEventHandler handler = (key, devid) => calls++;
        provider.add_OnKeyPress(handler);
        provider.add_OnKeyPress(handler);
        provider.add_OnOpen(() => opened++);

        provider.remove_OnKeyPress((key, devid) => calls++);
        provider.remove_OnOpen(() => opened++);
        Assert.Empty(device.Unadvised);
        device.Device.KeyPress("1", "d");
        Assert.Equal(2, calls);

        provider.remove_OnKeyPress(handler);
        device.Device.KeyPress("2", "d");
        Assert.Equal(3, calls);

        provider.remove_OnKeyPress(handler);
        device.Device.KeyPress("3", "d");
        device.Device.Open();
        Assert.Equal(3, calls);
        Assert.Equal(1, opened);
    }
}
