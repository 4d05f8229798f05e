using System;
using System.Collections;
using System.Configuration.Install;
using System.IO;
using System.Reflection;
using valvovel;
using Xunit;

public class Installer1Tests
{
    static string NewInstallFolder()
    {
        string dir = Path.Combine(Path.GetTempPath(), "valvovel" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(Path.Combine(dir, "db"));
        File.WriteAllText(Path.Combine(dir, "db", "ebqg.mdb"), "new database");
        return dir;
    }

    // What an installer host does before install: Mono's Installer.Install leaves OnBeforeInstall
    // to its installutil, which calls it by reflection.
    static void Install(string dir)
    {
        Installer1 installer = new Installer1();
        installer.Context = new InstallContext();
        installer.Context.Parameters["targetdir"] = dir + Path.DirectorySeparatorChar;
        typeof(Installer1).GetMethod("OnBeforeInstall", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(installer, new object[] { new Hashtable() });
    }

    [Fact]
    public void InstallCopiesTheDatabaseIntoTheTargetFolder()
    {
        string dir = NewInstallFolder();
        Install(dir);
        Assert.Equal("new database", File.ReadAllText(Path.Combine(dir, "ebqg.mdb")));
    }

    [Fact]
    public void InstallLeavesADatabaseThatIsThere()
    {
        string dir = NewInstallFolder();
        File.WriteAllText(Path.Combine(dir, "ebqg.mdb"), "user data");
        Install(dir);
        Assert.Equal("user data", File.ReadAllText(Path.Combine(dir, "ebqg.mdb")));
    }
}
