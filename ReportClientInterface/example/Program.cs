using System;
using ReportClientInterface;

// A calling program of the report client's helpers; App.config sets dbType.
static class Program
{
    static void Main()
    {
        Console.WriteLine(SqlFactory.GetWhere("cardno", WhereExpression.EQUAL, "0012345"));
        Console.WriteLine(SqlFactory.GetWhere("recdate", WhereExpression.BETWEEN, new DateTime(2012, 5, 1), new DateTime(2012, 5, 31, 23, 59, 59)));
        WhereExpression door = SqlFactory.CreateWhereExpression("doorno", WhereExpression.GREATEQUAL, 2);
        door.AND(SqlFactory.CreateWhereExpression("username", WhereExpression.LIKE, "%Li%"));
        Console.WriteLine(door.BuildSql());

        LoginUser user = LoginUser.getInstance();
        user.userNo = "001";
        user.userName = "admin";
        user.WhereExp = door.BuildSql();
        Console.WriteLine("signed in: {0} {1}, filter: {2}", LoginUser.getInstance().userNo, LoginUser.getInstance().userName, LoginUser.getInstance().WhereExp);

        Console.WriteLine("resources: " + Util.GetResAssembly().GetName().Name);
    }
}
