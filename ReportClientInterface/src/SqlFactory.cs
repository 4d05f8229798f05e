using System;


using System.Configuration;
namespace ReportClientInterface
{
    public class SqlFactory
    {
        private static string mDbType = ConfigurationManager.AppSettings["dbType"];

        /// <summary>
        /// 创建WhereExpression对象
        /// </summary>
        /// <param name="colName">列名</param>
        /// <param name="Operation">操作符</param>
        /// <param name="value">操作数</param>
        /// <returns></returns>
        public static WhereExpression CreateWhereExpression(string colName, string Operation, Object value)
        {
            WhereExpression wexp = new WhereExpression(mDbType, colName, Operation, value);
            return wexp;
        }
        /// <summary>
        /// 获取where语句
        /// </summary>
        /// <param name="colName">列名</param>
        /// <param name="Operation">操作符</param>
        /// <param name="value">操作数</param>
        /// <returns></returns>
		public static string GetWhere(string colName, string Operation, Object value)
        {
            WhereExpression wexp = new WhereExpression(mDbType, colName, Operation, value);
            return wexp.BuildSql();
        }
        /// <summary>
        /// 获取where语句，适合between
        /// </summary>
        /// <param name="colName">列名</param>
        /// <param name="Operation">操作符</param>
        /// <param name="value">操作数</param>
        /// <param name="value1">操作数</param>
        /// <returns></returns>
        public static string GetWhere(string colName, string Operation, Object value, Object value1)
        {
            WhereExpression wexp = new WhereExpression(mDbType, colName, Operation, value, value1);
            return wexp.BuildSql();
        }

    }
}
