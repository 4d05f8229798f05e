using System;
using System.IO;
using Xunit;

public class LogTests
{
    [Fact]
    public void LogWritesToTheFolderSetAndRollsOverPastTwoMillionBytes()
    {
        string dir = Path.Combine(Path.GetTempPath(), "updatelog" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        string log = Path.Combine(dir, "foxlog.txt");
        update.Log.SetPath(dir);

        update.Log.Debug("one");
        update.Log.Event("two");
        update.Log.NewFile();
        string[] lines = File.ReadAllLines(log);
        Assert.StartsWith("debug:", lines[0]);
        Assert.EndsWith(" one", lines[0]);
        Assert.StartsWith("Event:", lines[1]);

        File.AppendAllText(log, new string('x', 2000000));
        update.Log.NewFile();
        Assert.False(File.Exists(log));
        Assert.True(File.Exists(Path.Combine(dir, "foxlog" + DateTime.Now.ToString("yyyyMMdd") + ".txt")));
    }
}
