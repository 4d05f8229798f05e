using System;
using ReportClientInterface;
using Xunit;

public class SqlTests
{
    [Fact]
    public void SqlFactoryBuildsClausesForTheConfiguredDbType()
    {
        Assert.Equal("cardno =  '001' ", SqlFactory.GetWhere("cardno", WhereExpression.EQUAL, "001"));
        Assert.Equal("d  between  #2012-05-01 00:00:00# and #2012-05-02 08:30:00#", SqlFactory.GetWhere("d", WhereExpression.BETWEEN, new DateTime(2012, 5, 1), new DateTime(2012, 5, 2, 8, 30, 0)));
        WhereExpression door = SqlFactory.CreateWhereExpression("doorno", WhereExpression.GREAT, 2);
        door.AND(SqlFactory.CreateWhereExpression("name", WhereExpression.IS_NULL, null));
        Assert.Equal("doorno >  2 and  ( name  is null   ) ", door.BuildSql());
    }

    [Fact]
    public void EachOperatorForAccessAndSqlServerAndNoneForOtherDbTypes()
    {
        string[] operators = { "G", "GE", "E", "S", "SE", "NE", "N", "LIKE", "BETWEEN", "IN" };
        string[] expected = { "c >  'v' ", "c >=  'v' ", "c =  'v' ", "c <  'v' ", "c <=  'v' ", "c <>  'v' ", "c  is null  ", "c  like   'v' ", "c  between   'v'  and  5", "c  in  (v) " };
        foreach (string dbType in new[] { "access", "sqlserver" })
        {
            for (int i = 0; i < operators.Length; i++)
            {
                Assert.Equal(expected[i], new WhereExpression(dbType, "c", operators[i], "v", 5).BuildSql());
            }
        }
        Assert.Equal("", new WhereExpression("oracle", "c", "E", "v").BuildSql());
        Assert.Equal("", new WhereExpression("access", "c", "EQ", "v").BuildSql());
    }

    [Fact]
    public void ValuesAreQuotedByKind()
    {
        DateTime date = new DateTime(2020, 1, 2, 3, 4, 5);
        Assert.Equal("d =  '2020-01-02 03:04:05' ", new WhereExpression("sqlserver", "d", "E", date).BuildSql());
        Assert.Equal("n =  1.5", new WhereExpression("access", "n", "E", 1.5).BuildSql());
        Assert.Equal("n =  5", new WhereExpression("access", "n", "E", 5L).BuildSql());
        Assert.Equal("s =  'O''Brien' ", new WhereExpression("access", "s", "E", "O'Brien").BuildSql());
        Assert.Equal("s  in  ('a','b') ", new WhereExpression("access", "s", "IN", "'a','b'").BuildSql());
        Assert.Equal("s  in  ('O''Brien','b') ", new WhereExpression("access", "s", "IN", "'O'Brien', 'b'").BuildSql());
        Assert.Equal("s  in  (a''b) ", new WhereExpression("access", "s", "IN", "a'b").BuildSql());
        Assert.Equal("d  between   '2020-01-02 03:04:05'  and  'x' ", new WhereExpression("sqlserver", "d", "BETWEEN", date, "x").BuildSql());
        Assert.Equal("", new WhereExpression("access", "d", "BETWEEN", date).BuildSql());
    }

    [Fact]
    public void ChainsNestEachNextExpression()
    {
        WhereExpression a = new WhereExpression("access", "a", "E", 1);
        WhereExpression b = new WhereExpression("access", "b", "G", 2);
        a.AND(b);
        b.OR(new WhereExpression("access", "c", "N", null));
        Assert.Equal("a =  1 and  ( b >  2 or  ( c  is null   )  ) ", a.BuildSql());
        a.NOT(new WhereExpression("access", "c", "NE", 3));
        Assert.Equal("a =  1 and not  ( c <>  3 ) ", a.BuildSql());
        b.OR(new WhereExpression("oracle", "c", "E", 3));
        Assert.Equal("b >  2", b.BuildSql());
    }
}
