using System;
using System.Collections.Generic;
using System.Runtime.InteropServices.ComTypes;
using System.Windows.Forms;
using AxJDCompPort;
using JDCompPort;
using Xunit;

public class AxJDComponentTests
{
    // What AxHost's CreateSink does on Windows: a new multicaster advised on the device.
    static Stubs.JDDevice DeviceFor(AxJDComponent control)
    {
        Stubs.JDDevice device = new Stubs.JDDevice();
        Guid iid = typeof(IJDComponentEvents).GUID;
        IConnectionPoint point;
        device.FindConnectionPoint(ref iid, out point);
        int cookie;
        point.Advise(new AxJDComponentEventMulticaster(control), out cookie);
        return device;
    }

    [Fact]
    public void DeviceEventsReachTheFormsHandlersWithTheControlAsSender()
    {
        Form form = new Form();
        AxJDComponent control = new AxJDComponent();
        form.Controls.Add(control);
        List<string> seen = new List<string>();
        control.OnRead += (sender, e) => seen.Add((sender == control) + " read " + e.s + " " + e.t + " " + e.devid + " " + e.waveFile);
        control.OnOpen += (sender, e) => seen.Add((sender == control) + " open");
        control.OnClose += (sender, e) => seen.Add((sender == control) + " close");
        control.OnWaveIn += (sender, e) => seen.Add((sender == control) + " wave " + e.wavestring + " " + e.count + " " + e.devid);
        control.OnKeyPress += (sender, e) => seen.Add((sender == control) + " key " + e.key + " " + e.devid);
        Stubs.JDDevice device = DeviceFor(control);

        device.Open();
        device.Read("9876", 0.25, "d1", "b.wav");
        device.WaveIn("0A0B", 2, "d1");
        device.KeyPress("*", "d2");
        device.Close();

        Assert.Equal(new[] { "True open", "True read 9876 0.25 d1 b.wav", "True wave 0A0B 2 d1", "True key * d2", "True close" }, seen);
    }

    [Fact]
    public void EventsWithoutHandlersAreDropped()
    {
        AxJDComponent control = new AxJDComponent();
        int keys = 0;
        control.OnKeyPress += (sender, e) => keys++;
        Stubs.JDDevice device = DeviceFor(control);

        device.Open();
        device.Read("1", 1, "d", "w");
        device.WaveIn("00", 1, "d");
        device.Close();
        device.KeyPress("1", "d");

        Assert.Equal(1, keys);
    }
}
