using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Xunit;

// update.exe stops every process named qiuguan, so these tests run one after another.
public class UpdateTests : IDisposable
{
    readonly string dir = Path.Combine(Path.GetTempPath(), "update" + Guid.NewGuid().ToString("N"));

    public UpdateTests()
    {
        Directory.CreateDirectory(Path.Combine(dir, "c:"));
        foreach (string file in Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "program")))
        {
            File.Copy(file, Path.Combine(dir, Path.GetFileName(file)));
        }
    }

    string PackageInUpdateFolder(string name)
    {
        Directory.CreateDirectory(Path.Combine(dir, "update"));
        string package = Path.Combine(dir, "update", name);
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "update.rar"), package);
        return package;
    }

    // As qiuguan.exe starts it: from the program folder.
    void RunUpdate(string arguments)
    {
        ProcessStartInfo start = new ProcessStartInfo(Path.Combine(dir, "update.exe"), arguments);
        start.WorkingDirectory = dir;
        start.UseShellExecute = false;
        using (Process update = Process.Start(start))
        {
            Assert.True(update.WaitForExit(60000));
        }
    }

    // qiuguan.log's lines, once it holds the number expected or after ten seconds.
    string[] Starts(int expected)
    {
        string log = Path.Combine(dir, "qiuguan.log");
        for (int i = 0; i < 100 && (File.Exists(log) ? File.ReadAllLines(log).Length : 0) < expected; i++) System.Threading.Thread.Sleep(100);
        return File.Exists(log) ? File.ReadAllLines(log) : new string[0];
    }

    Process StartQiuguan()
    {
        Process qiuguan = Process.Start(new ProcessStartInfo(Path.Combine(dir, "qiuguan.exe")) { WorkingDirectory = dir, UseShellExecute = false });
        Starts(1);
        return qiuguan;
    }

    public void Dispose()
    {
        foreach (string line in Starts(0))
        {
            try { Process.GetProcessById(int.Parse(line.Split(' ')[1])).Kill(); } catch (ArgumentException) { }
        }
    }

    [Fact]
    public void PackageIsAppliedAndQiuguanRestarted()
    {
        Process old = StartQiuguan();
        string package = PackageInUpdateFolder("update.rar");

        RunUpdate(package);

        Assert.True(old.HasExited);
        Assert.True(File.Exists(Path.Combine(dir, "qiuguan.ini")));
        Assert.True(File.Exists(Path.Combine(dir, "readme.txt")));
        Assert.False(File.Exists(package));
        Assert.Equal(2, Starts(2).Length);
        Assert.Contains("update kill qiuguan", File.ReadAllText(Path.Combine(dir, "c:", "foxlog.txt")));
    }

    [Fact]
    public void WithoutArgumentTheFirstPackageInTheUpdateFolderIsApplied()
    {
        File.WriteAllText(Path.Combine(dir, "qiuguan.ini"), "old");
        string package = PackageInUpdateFolder("v2.rar");

        RunUpdate("");

        Assert.NotEqual("old", File.ReadAllText(Path.Combine(dir, "qiuguan.ini")));
        Assert.False(File.Exists(package));
        Assert.Single(Starts(1));
    }

    [Fact]
    public void PackageThatRarCannotExtractIsKept()
    {
        // rar looks for it in the update folder, where it is not.
        string package = Path.Combine(dir, "update.rar");
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "update.rar"), package);

        RunUpdate(package);

        Assert.False(File.Exists(Path.Combine(dir, "qiuguan.ini")));
        Assert.True(File.Exists(package));
        Assert.Single(Starts(1));
    }

    [Fact]
    public void WithoutUpdateFolderTheErrorIsLoggedAndNothingStarted()
    {
        RunUpdate("");

        Assert.Empty(Starts(1));
        Assert.Contains("update error", File.ReadAllText(Path.Combine(dir, "c:", "foxlog.txt")));
    }
}
