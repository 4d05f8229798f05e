/*
 * Builds one SQL WHERE condition from a column name, an operator code and one or two values, and
 * can chain further conditions after it. Each instance fills a lookup that maps the database type
 * and operator code to SQL operator text. BuildSql takes the operator from that lookup and renders
 * the values through GetValue and GetValue1, based on their runtime type and the database type. It
 * then appends the BuildSql text of any expression linked by AND, OR or NOT. Only the sqlserver
 * and access types have entries in the lookup.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Text.RegularExpressions;
namespace ReportClientInterface
{
    public class WhereExpression
    {
        /// <summary>
        /// 数据库类型 Access
        /// </summary>
        public static string DBTYPE_ACCESS = "access";
         /// <summary>
        /// 数据库类型 SqlServer
        /// </summary>
        public static string DBTYPE_SQLSERVER = "sqlserver";
         /// <summary>
        /// 数据库类型 Oracle
        /// </summary>
        public static string DBTYPE_ORACLE = "oracle";
        /// <summary>
        /// 数据库类型 Sybase
        /// </summary>
        public static string DBTYPE_SYBASE = "sybase";

        /// <summary>
        /// 大于
        /// </summary>
        public const string GREAT = "G";
        /// <summary>
        /// 大于等于
        /// </summary>
        public const string GREATEQUAL = "GE";
        /// <summary>
        /// 等于
        /// </summary>
        public const string EQUAL = "E";
        /// <summary>
        /// 小于
        /// </summary>
        public const string SMALL = "S";
        /// <summary>
        /// 小于等于
        /// </summary>
        public const string SMALLEQUAL = "SE";
        /// <summary>
        /// 数据为空表达式
        /// </summary>
        public const string IS_NULL = "N";
        /// <summary>
        /// 不等于
        /// </summary>
        public const string NOTEQUAL = "NE";
        /// <summary>
        /// 模糊查询
        /// </summary>
        public const string LIKE = "LIKE";
        /// <summary>
        /// 范围查询
        /// </summary>
        public const string BETWEEN = "BETWEEN";
        /// <summary>
        /// IN查询
        /// </summary>
        public const string IN = "IN";


        /// <summary>
        /// Compared against the DBTYPE_ constants both to choose how dates are written and as the
        /// first half of every lookup key.
        /// </summary>
        private string mDbtype = "";
        private string mColName = "";
        private object mValue = null;
        private object mValue1 = null;
        /// <summary>
        /// Held as object but always set from a string parameter and only compared, via Equals,
        /// with the operator code constants.
        /// </summary>
        private object mOperation = "";
        /// <summary>
        /// A single link, so a chain longer than two is built by linking the next expression onto
        /// the linked one in turn.
        /// </summary>
        private WhereExpression nextExp = null;

        /// <summary>
        /// Text placed between this condition and nextExp, with its own surrounding spaces, for
        /// example " and ".
        /// </summary>
        private string LogicOperation = "";
        /// <summary>
        /// 记录比较对应关系的列表
        /// </summary>
        private SortedList list = null;

        /// <summary>
        /// Keys have the form dbtype|code, so "sqlserver|GE" maps to "&gt;=". SortedList.Add throws
        /// on a repeated key, so each pair may appear only once. Oracle and sybase have no entries,
        /// so BuildSql gives them no condition of their own.
        /// </summary>
        private void init()
        {
            list = new SortedList();
            list.Add(DBTYPE_SQLSERVER + "|" + GREAT, ">");
            list.Add(DBTYPE_SQLSERVER + "|" + EQUAL, "=");
            list.Add(DBTYPE_SQLSERVER + "|" + GREATEQUAL, ">=");
            list.Add(DBTYPE_SQLSERVER + "|" + SMALL, "<");
            list.Add(DBTYPE_SQLSERVER + "|" + SMALLEQUAL, "<=");
            list.Add(DBTYPE_SQLSERVER + "|" + NOTEQUAL, "<>");
            list.Add(DBTYPE_SQLSERVER + "|" + IS_NULL, " is null ");
            list.Add(DBTYPE_SQLSERVER + "|" + LIKE, " like ");
            list.Add(DBTYPE_SQLSERVER + "|" + BETWEEN, " between ");
            list.Add(DBTYPE_SQLSERVER + "|" + IN, " in ");

            list.Add(DBTYPE_ACCESS + "|" + EQUAL, "=");
            list.Add(DBTYPE_ACCESS + "|" + GREAT, ">");
            list.Add(DBTYPE_ACCESS + "|" + GREATEQUAL, ">=");
            list.Add(DBTYPE_ACCESS + "|" + SMALL, "<");
            list.Add(DBTYPE_ACCESS + "|" + SMALLEQUAL, "<=");
            list.Add(DBTYPE_ACCESS + "|" + NOTEQUAL, "<>");
            list.Add(DBTYPE_ACCESS + "|" + IS_NULL, " is null ");
            list.Add(DBTYPE_ACCESS + "|" + LIKE, " like ");
            list.Add(DBTYPE_ACCESS + "|" + BETWEEN, " between ");
            list.Add(DBTYPE_ACCESS + "|" + IN, " in ");
        }
        /// <summary>
        /// 构造查询，适用于表达式两边操作数
        /// </summary>
        /// <param name="dbtype">数据库类型</param>
        /// <param name="colName">字段名称</param>
        /// <param name="Operation">操作符</param>
        /// <param name="value">操作值</param>
        /// <param name="value1">操作值1</param>
        public WhereExpression(string dbtype, string colName, string Operation, Object value, Object value1)
        {
            mDbtype = dbtype;
            mColName = colName;
            mValue = value;
            mValue1 = value1;
            mOperation = Operation;
            init();
        }

        /// <summary>
        /// 构造 一般的Where语句部分
        /// </summary>
        /// <param name="dbtype">数据库类型</param>
        /// <param name="colName">字段名称</param>
        /// <param name="Operation">操作符</param>
        /// <param name="value">操作值</param>
        public WhereExpression(string dbtype, string colName, string Operation, Object value)
        {
            mDbtype = dbtype;
            mColName = colName;
            mValue = value;
            // mValue1 stays null, so a BETWEEN built with this constructor produces no condition
            // text.
            mValue1 = null;
            mOperation = Operation;
            init();
        }
        /// <summary>
        /// 将查询值转换为相应的字符串形式
        /// </summary>
        private string GetValue()
        {
            string val = "";
            // IS_NULL takes no operand, so no value text is produced whatever mValue holds.
            if (mOperation.Equals(IS_NULL))
                return "";

            //check 日期类型
            if (mDbtype.Equals(DBTYPE_ACCESS))
            {
                // Access dates are wrapped in # marks and SQL Server dates in single quotes. For
                // any other database type, a DateTime fails every check below and yields an empty
                // string.
                if (mValue is DateTime)
                {
                    val = "#" + Util.DateTimeToString((DateTime)mValue) + "#";
                }
            }
            if (mDbtype.Equals(DBTYPE_SQLSERVER))
            {
                if (mValue is DateTime)
                {
                    val = " '" + Util.DateTimeToString((DateTime)mValue) + "' ";
                }

            }


            //check 字符类型
            if (mValue is string)
            {
                // Quotes are doubled, so O'Brien becomes 'O''Brien'. For IN, a value that starts
                // with a quote is taken as a ready list: "'a','b'" is split at quote-comma-quote,
                // each item's inner quotes are doubled, and the items are rejoined as "'a','b'".
                // An IN value with no quote at all, such as "1,2", is left unchanged.
                string tempstr = mValue.ToString();
                //值里面带单引号会导致语句执行错误，单引号双写
                if (tempstr.IndexOf("'") > 0 || !mOperation.Equals(IN))
                {
                    tempstr = tempstr.Replace("'", "''");
                }
                else if (tempstr.IndexOf("'") == 0)
                {
                    //IN 的值以单引号开头时是 'a','b' 形式的列表，每项里的单引号双写
                    tempstr = "'" + string.Join("','", Array.ConvertAll(Regex.Split(tempstr.Trim('\''), "'\\s*,\\s*'"), item => item.Replace("'", "''"))) + "'";
                }
                // The value is wrapped as space, quote, text, quote, space. BuildSql depends on
                // this exact shape when it strips the wrapping for IN.
                val = " '" + tempstr + "' ";
            }

            //check 数值类型
            if (mValue is int || mValue is Int16 || mValue is Int32 || mValue is long || mValue is decimal || 
                mValue is float || mValue is Double || mValue is bool)
            {
                // Numbers and booleans are written unquoted with ToString and a leading space.
                val = " " + mValue.ToString();
            }

            // Null and any type not checked above give an empty string.
            return val;
        }
        /// <summary>
        /// 获取第二个操作数
        /// </summary>
        private string GetValue1()
        {
            // Renders the second BETWEEN operand the same way as GetValue, except that string
            // quotes are always doubled and bool is not in the numeric check.
            string val = "";
            if (mOperation.Equals(IS_NULL))
                return "";

            //check 日期类型
            if (mDbtype.Equals(DBTYPE_ACCESS))
            {
                if (mValue1 is DateTime)
                {
                    val = "#" + Util.DateTimeToString((DateTime)mValue1) + "#";
                }
            }
            if (mDbtype.Equals(DBTYPE_SQLSERVER))
            {
                if (mValue1 is DateTime)
                {
                    val = " '" + Util.DateTimeToString((DateTime)mValue1) + "' ";
                }

            }

            //check 字符类型
            if (mValue1 is string)
            {
                val = " '" + mValue1.ToString().Replace("'", "''") + "' ";
            }

            //check 数值类型
            if (mValue1 is int || mValue1 is Int16 || mValue1 is Int32 || mValue1 is long || mValue1 is decimal || mValue1 is float || mValue1 is Double  )
            {
                val = " " + mValue1.ToString();
            }

            return val;
        }

        /// <summary>
        /// 构造where表达式
        /// </summary>
        public string BuildSql()
        {
            // For example "access|E". An unknown database type or operator code leaves ret empty,
            // so only a chained expression can add text.
            string key = mDbtype + "|" + mOperation;
            string ret = "";
            if (list.Contains(key))
            {
                //between  IN  IS_NULL需要特殊处理
                if (mOperation.Equals(BETWEEN))
                {
                    // A BETWEEN with no second value contributes nothing; otherwise both values
                    // are rendered and joined with "and".
                    if (mValue1 != null)
                        ret = mColName + " " + list[key] + " " + GetValue() + " and " + GetValue1();
                }
                else if (mOperation.Equals(IN))
                {
                    // The wrapping is stripped by keeping the text from index 2 up to the last
                    // quote. For " ''a','b'' " the last quote is at 9, so the length is 7 and the
                    // result is "'a','b'". For " '1,2' " the result is "1,2", giving col in (1,2).
                    string invalue = GetValue();
                    if (!invalue.Trim().Equals(""))
                    {
                        //去除掉前面的空格和最后的引号
                        int lastindex = invalue.LastIndexOf("'") - 2;
                        if (lastindex > 0 && invalue.Length > 2)
                        {
                            invalue = invalue.Substring(2, lastindex);
                        }
                    }
                    ret = mColName + " " + list[key] + " (" + invalue + ") ";
                }
                else if (mOperation.Equals(IS_NULL))
                {
                    ret = mColName + " " + list[key] + " ";

                }
                else
                {
                    ret = mColName + " " + list[key] + " " + GetValue();
                }
            }


            // The call recurses down the chain. A linked expression that renders empty is skipped;
            // otherwise a.AND(b) gives a's text, then " and  ( ", then b's text and " ) ".
            if (nextExp != null)
            {
                string retstr = nextExp.BuildSql();
                if (retstr.Length > 0)
                {
                    ret = ret + LogicOperation + " ( " + retstr + " ) ";
                }
            }

            

            return ret;
        }

        /// <summary>
        /// AND, OR and NOT each overwrite both nextExp and LogicOperation, so only the last call on
        /// an instance takes effect.
        /// </summary>
        public void AND(WhereExpression otherexp)
        {
            nextExp = otherexp;
            LogicOperation = " and ";
        }

        public void OR(WhereExpression otherexp)
        {
            nextExp = otherexp;
            LogicOperation = " or ";
        }

        public void NOT(WhereExpression otherexp)
        {
            nextExp = otherexp;
            // Joins with "and not", so a.NOT(b) requires a to hold and b not to hold.
            LogicOperation = " and not ";
        }
    }
}
