using System;
using ReportClientInterface;
using Xunit;

public class StringUtilTests
{
    [Fact]
    public void StringHelpers()
    {
        Assert.Equal("", StringUtil.NotNullString(null));
        Assert.Equal("users", StringUtil.GetSqlTable("select * from Users where id=1"));
        Assert.Equal("a ", StringUtil.rightTrimStr(" a AND ", "and"));
        Assert.Equal("1.2", StringUtil.toString(1.234, "0.0"));
        Assert.Equal("2020/01/02", StringUtil.toString(new DateTime(2020, 1, 2), "yyyy/MM/dd"));
        Assert.Equal("x", StringUtil.toString(" x "));
        // Byte counts follow Encoding.Default, UTF-8 here.
        Assert.Equal(5, StringUtil.Length("ab中"));
        Assert.Equal("bcd", StringUtil.SubString("abcdef", 1, 3));
        Assert.Equal("ef", StringUtil.SubString("abcdef", 4, 5));
        Assert.True(StringUtil.IsMatch("\\d+", "123"));
        Assert.False(StringUtil.IsMatch("\\d+", "12a"));
        Assert.True(StringUtil.isNumber("12.5"));
        Assert.False(StringUtil.isNumber("1.2.3"));
        Assert.Equal("123456", StringUtil.FilterCardNo(" 12#34;56=78 "));
    }

    [Fact]
    public void TableNameTrimAndCardFilterEdges()
    {
        Assert.Equal("t", StringUtil.GetSqlTable("SELECT a FROM t"));
        Assert.Equal("", StringUtil.GetSqlTable("delete t"));
        Assert.Equal("a or", StringUtil.rightTrimStr("a or", "and"));
        Assert.Null(StringUtil.rightTrimStr(null, "and"));
        Assert.Equal("", StringUtil.FilterCardNo(null));
        Assert.Equal("=12", StringUtil.FilterCardNo("=12"));
        Assert.Equal("99", StringUtil.FilterCardNo("(99)*"));
    }
}
