using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using Microsoft.Win32;
using ReportClientInterface;
using Xunit;

public class UtilTests
{
    static readonly DateTime Day = new DateTime(2020, 3, 4);

    static DateTime At(string time)
    {
        return Util.JoinDateTime(Day, time);
    }

    [Fact]
    public void ConversionsAndDates()
    {
        Assert.Equal(1.2m, Util.ToDecimal("1.25", 1));
        Assert.Equal(0m, Util.ToDecimal(null));
        Assert.Equal(0d, Util.ToDouble("x"));
        Assert.Equal(3, Util.ToInt("3.9"));
        Assert.Equal(3, Util.ToIntSisheWuru("2.5"));
        Assert.Equal(2, Util.ToIntSisheWuru("2.4"));
        Assert.Equal(-3, Util.ToIntSisheWuru("-2.7"));
        Assert.True(Util.ToBool("True"));
        Assert.False(Util.ToBool("yes"));
        Assert.Equal(new DateTime(2012, 5, 6, 7, 8, 9), Util.ToDateTime("2012-05-06 07:08:09"));
        Assert.Equal("2020年03月04日", Util.DateToStringCHN(Day));
        Assert.Equal("2020-03-04", Util.DateToString(Day));
        Assert.Equal("2020-03-04 05:06:07", Util.DateTimeToString(new DateTime(2020, 3, 4, 5, 6, 7)));
        Assert.Equal(new DateTime(2020, 3, 4, 7, 5, 0), At("7:05"));
        Assert.Equal(31200, Util.ToSecond("8:40"));
        Assert.Equal(new DateTime(2020, 3, 4, 5, 6, 0), Util.ToDateTimeToNoSecond(new DateTime(2020, 3, 4, 5, 6, 7)));
        Assert.Equal(1.3m, Util.GetTimeLong(At("8:00"), At("9:20")));
        Assert.Equal(0x030201, Util.DWRGB(1, 2, 3));
        Assert.Equal("20200304", Util.GetYear(Day) + Util.GetMonth(Day) + Util.GetDay(Day));
    }

    [Fact]
    public void EndTimeBeforeTheStartIsOnTheNextDay()
    {
        Assert.Equal(At("17:30"), Util.GetEndTime(Day, "08:00", "17:30"));
        Assert.Equal(Day.AddDays(1).AddHours(2), Util.GetEndTime(Day, "22:00", "02:00"));
        Assert.Equal(Day.AddDays(1), Util.GetEndTime(Day, "08:00", "24:00"));
    }

    [Fact]
    public void ConflictChecks()
    {
        Assert.True(Util.DateTimeIsconflict(At("8:00"), At("12:00"), At("11:00"), At("13:00")));
        Assert.True(Util.DateTimeIsconflict(At("8:00"), At("12:00"), At("8:00"), At("12:00")));
        Assert.False(Util.DateTimeIsconflict(At("8:00"), At("12:00"), At("12:00"), At("13:00")));
        // Only the time of day counts, and an end before its start runs past midnight.
        Assert.True(Util.TimeIsconflict(At("22:00"), At("02:00"), Day.AddDays(5).AddHours(23), Day.AddHours(23.5)));
        Assert.True(Util.TimeIsconflict(At("22:00"), At("06:00"), At("23:00"), At("01:00")));
        Assert.False(Util.TimeIsconflict(At("22:00"), At("02:00"), At("08:00"), At("12:00")));
        // Only the date counts.
        Assert.True(Util.DateIsconflict(Day.AddHours(23), Day.AddDays(3), Day.AddDays(1), Day.AddDays(5)));
        Assert.False(Util.DateIsconflict(Day, Day.AddDays(2).AddHours(20), Day.AddDays(2), Day.AddDays(4)));
    }

    [Fact]
    public void KeyedListsLowerCaseTheirKeys()
    {
        SortedList list = new SortedList();
        Util.SetSortdListValue(list, " Door ", 1);
        Util.SetSortdListValue(list, "DOOR", 2);
        Util.SetSortdListValueCase(list, "Door", 3);
        Assert.Equal(2, Util.GetSortdListValue(list, "dOOr"));
        Assert.Equal(3, list["Door"]);
        Assert.Null(Util.GetSortdListValue(list, "none"));
        Hashtable table = new Hashtable();
        Util.SetHashtableValue(table, "Card", "a");
        Util.SetHashtableValue(table, "CARD", "b");
        Assert.Equal("b", Util.GetHashtableValue(table, "card"));
        Assert.Single(table);
        SortedList unsorted = Util.GetNotSortedList();
        unsorted.Add("b", 1);
        unsorted.Add("a", 2);
        unsorted.Add("c", 3);
        Assert.Equal(new object[] { "b", "a", "c" }, new ArrayList(unsorted.Keys).ToArray());
    }

    [Fact]
    public void DataTableHelpersSkipDeletedRows()
    {
        DataSet data = new DataSet();
        DataTable table = data.Tables.Add("t");
        table.Columns.Add("OID", typeof(int));
        Util.DataTableAddColumn(table, "Name", typeof(string));
        Util.DataTableAddColumn(table, "NAME", typeof(string));
        Assert.Equal(2, table.Columns.Count);
        Assert.True(Util.DataColumsContainsKey(table.Columns, " oid "));
        table.Rows.Add(7, "a");
        table.Rows.Add(3, null);
        table.Rows.Add(9, null);
        table.AcceptChanges();
        Util.ReSetOID(data);
        Assert.Equal(0, table.Rows[0]["OID"]);
        table.Rows[0]["OID"] = 4;
        table.Rows[2].Delete();
        Util.SetDataSetColumnValue(data, "Name", "z");
        Assert.Equal(4, Util.GetColumnMaxID(table, "OID"));
        Assert.Equal("a", table.Rows[0]["Name"]);
        Assert.Equal("z", table.Rows[1]["Name"]);
        DataRow copy = table.NewRow();
        Util.NullColumnCopy(table.Rows[0], copy, "Name");
        Assert.Equal("a", copy["Name"]);
        Util.ReSetOID(data);
        Assert.Equal(0, table.Rows[0]["OID"]);
    }

    [Fact]
    public void FilesInTheirEncodings()
    {
        string dir = Path.Combine(Path.GetTempPath(), "rci" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        string html = Path.Combine(dir, "a.html");
        File.WriteAllText(html, "old");
        Assert.Equal(1, Util.WriteHtml(html, "<p>门禁</p>"));
        Assert.Equal(Encoding.GetEncoding("gb2312").GetBytes("<p>门禁</p>"), File.ReadAllBytes(html));
        Assert.Equal(11, File.ReadAllBytes(html).Length);
        string xml = Path.Combine(dir, "a.xml");
        Util.WriteXmlFileUTF8(xml, "<a>门</a>");
        Assert.Equal("<a>门</a>", Util.ReadXmlFileUTF8(xml));
        Assert.Equal("", Util.ReadXmlFileUTF8(Path.Combine(dir, "none.xml")));
    }

    [Fact]
    public void TextAndHex()
    {
        Assert.Equal("00004142", Util.String2HexString("AB", 8));
        Assert.Equal("00FF10", Util.Bytes2HexString(new byte[] { 0, 255, 16 }));
        Assert.Equal("AB", Util.HexString2String("41004200"));
        Assert.Equal(12, Util.StringToInt("abc12.7def"));
        Assert.Equal(10, Util.StringToInt("10-20"));
        Assert.Equal("abcdef", Util.GetNotNumString("abc12def"));
        Assert.True(Util.IsWordOrNum("ab12"));
        Assert.False(Util.IsWordOrNum("a b"));
        Assert.Equal("10.1.2.3", Util.GetRemoteServerIP("http://10.1.2.3:8080"));
        Assert.Equal("", Util.GetRemoteServerIP("http://host"));
    }

    [Fact]
    public void ObjectsRoundTripThroughBytes()
    {
        Hashtable table = new Hashtable();
        table["card"] = 12345L;
        Hashtable back = (Hashtable)Util.byteToObject(Util.objectToByte(table));
        Assert.Equal(12345L, back["card"]);
    }

    [Fact]
    public void ProbesOfRegistryHttpAndResourceAssembly()
    {
        const string key = @"SOFTWARE\Crystal Decisions\10.2\Crystal Reports";
        using (RegistryKey reports = Registry.LocalMachine.CreateSubKey(key))
        {
            reports.SetValue("Version", "");
            Assert.False(Util.IsCrystalReportsInstall());
            reports.SetValue("Version", "10.2");
            Assert.True(Util.IsCrystalReportsInstall());
        }
        Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\Crystal Decisions");
        Assert.False(Util.IsCrystalReportsInstall());

        TcpListener free = new TcpListener(IPAddress.Loopback, 0);
        free.Start();
        string url = "http://127.0.0.1:" + ((IPEndPoint)free.LocalEndpoint).Port + "/";
        free.Stop();
        HttpListener server = new HttpListener();
        server.Prefixes.Add(url);
        server.Start();
        AsyncCallback answer = null;
        answer = result =>
        {
            server.EndGetContext(result).Response.Close();
            server.BeginGetContext(answer, null);
        };
        server.BeginGetContext(answer, null);
        // Each check gives its connection back, so more checks than the connection limit all pass.
        for (int i = 0; i <= ServicePointManager.DefaultConnectionLimit; i++) Assert.True(Util.UrlIsOnline(url));
        server.Close();
        Assert.False(Util.UrlIsOnline(url));

        Assert.Equal("mainsurclass", Util.GetResAssembly().GetName().Name);
    }

    [Fact]
    public void LogWritesToTheFolderSetAndRollsOverPastTwoMillionBytes()
    {
        string dir = Path.Combine(Path.GetTempPath(), "rcilog" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        string log = Path.Combine(dir, "foxlog.txt");
        Log.SetPath(dir);

        Log.Debug("one");
        Log.Event("two");
        Log.NewFile();
        string[] lines = File.ReadAllLines(log);
        Assert.StartsWith("debug:", lines[0]);
        Assert.EndsWith(" one", lines[0]);
        Assert.StartsWith("Event:", lines[1]);

        File.AppendAllText(log, new string('x', 2000000));
        Log.NewFile();
        Assert.False(File.Exists(log));
        Assert.True(File.Exists(Path.Combine(dir, "foxlog" + DateTime.Now.ToString("yyyyMMdd") + ".txt")));
    }

    [Fact]
    public void LoginUserIsOneSharedInstance()
    {
        LoginUser.getInstance().userNo = "007";
        LoginUser.getInstance().WhereExp = "a = 1";
        Assert.Same(LoginUser.getInstance(), LoginUser.getInstance());
        Assert.Equal("007", LoginUser.getInstance().userNo);
        Assert.Equal("a = 1", LoginUser.getInstance().WhereExp);
    }
}
