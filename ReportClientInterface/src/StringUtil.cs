/*
 * Static string helpers: null-safe conversion and formatting, pulling the table name after FROM,
 * cutting a trailing keyword, byte-based length and slicing under the default encoding,
 * whole-string regex tests, and stripping punctuation from card numbers. Several helpers pass
 * input through NotNullString first, so null becomes an empty string.
 */
using System;
using System.Text;
using System.Text.RegularExpressions;


namespace ReportClientInterface
{
    public class StringUtil
    {
        public StringUtil()
        {
        }

        /// <summary>
        /// Returns ToString untrimmed; toString below trims.
        /// </summary>
        public static string NotNullString(object obj)
        {
            if (obj == null)
            {
                return "";
            }
            else
                return obj.ToString();
        }

        /// <summary>
        /// 提取sql语句中的表名
        /// </summary>
        /// <param name="sql">sql字符串</param>
        /// <returns></returns>
        /// 
        public static string GetSqlTable(string sql)
        {
            // Lowercasing makes the from search case-insensitive, and it also lowercases the
            // returned table name.
            sql = NotNullString(sql).Trim().ToLower();
            string tablename = "";
            if (sql.Length > 0)
            {
                // Index is 0 both on no match and when from starts the string, so the ind > 0 test
                // treats both cases as having no table.
                int ind = Regex.Match(sql, "\\bfrom\\b").Index;
                if (ind > 0)
                {
                    // The search starts one past the space after from. For "select * from t1 where
                    // x", ind=9, the next space is at 16, and Substring(14, 2) gives "t1".
                    int ind1 = sql.IndexOf(" ", ind + 6);
                    if (ind1 < 0)
                    {
                        // When there is no later space, the table name runs to the end of the
                        // string.
                        ind1 = sql.Length;
                    }
                    tablename = sql.Substring(ind + 5, ind1 - ind - 5).Trim();
                }
            }


            return tablename;
        }


        //去除右空格,按段去
        public static string rightTrimStr(string srcstr, string str)
        {
            string retstr = srcstr;
            string s1 = "";
            if (((srcstr != null)) && (!srcstr.Equals("")) && (srcstr.Length > 0))
            {
                s1 = srcstr.Trim();
                int l = str.Length;
                // Only the tail is lowercased, so str must be passed in lowercase. For example,
                // rightTrimStr(" a and ", "and") trims to "a and" and returns "a ".
                if (l <= s1.Length && s1.Substring(s1.Length - l).ToLower().Equals(str))
                {
                    //substr 右边取制定长度字符串
                    return s1.Substring(0, s1.Length - l);
                }
            }
            // If there is no match, the original untrimmed srcstr comes back, not s1.
            return retstr;
        }
        /// <summary>
        /// 将字符串转换成指定格式
        /// </summary>
        /// <param name="obj">a value of any type that implements the IConvertible </param>
        /// <returns><paramref name="obj">The string representation of value , or null if value is null.</returns>
        public static string toString(Object obj)
        {
            if (obj == null)
            {
                return "";
            }
            else
            {
                // Unlike NotNullString, surrounding whitespace is removed.
                return obj.ToString().Trim();
            }
        }
        /// <summary>
        /// 将字符串转换成指定格式
        /// </summary>
        /// <param name="obj">a value of any type that implements the IConvertible </param>
        /// <returns><paramref name="obj">The string representation of value , or null if value is null.</returns>
        public static string toString(Object obj, string format)
        {
            string outstr = "";
            if (obj == null)
            {
                return "";
            }
            else
            {
                try
                {
                    // The trimmed ToString is set first, so other types and any format exception
                    // swallowed below still return this value.
                    outstr = obj.ToString().Trim();
                    // Format is applied only to DateTime, decimal and double, and only when the
                    // runtime type is exactly one of these.
                    if (obj.GetType() == typeof(DateTime))
                    {
                        outstr = ((DateTime)obj).ToString(format).Trim();
                    }

                    if (obj.GetType() == typeof(decimal))
                    {
                        outstr = ((decimal)obj).ToString(format).Trim();
                    }
                    if (obj.GetType() == typeof(double))
                    {
                        outstr = ((double)obj).ToString(format).Trim();
                    }

                }
                catch (Exception)
                {
                }

                return outstr;
            }
        }
        /// <summary>
        /// 获取字符串的字节长度
        /// </summary>
        /// <param name="str">字符串</param>
        /// <returns></returns>
        public static int Length(string str)
        {
            // Counts bytes rather than chars, so the result depends on the default encoding, and a
            // non-ASCII character may count as several bytes.
            byte[] bytes = System.Text.Encoding.Default.GetBytes(str);
            return bytes.Length;
        }

        /// <summary>
        /// start and len are byte offsets under the default encoding, not char positions.
        /// </summary>
        public static string SubString(string str, long start, long len)
        {
            byte[] bytes = System.Text.Encoding.Default.GetBytes(str);
            byte[] bytes1 = new byte[len];
            if (start < 0 && bytes.Length < len)
            {
                return "";
            }
            // A range past the end is shortened. For "abcdef" with start 4 and len 5, there are 6
            // bytes against 9 needed, so len becomes 2 and the result is "ef".
            if (bytes.Length < start + len)
                len = bytes.Length - start;


            for (int i = 0; i < len; i++)
            {
                bytes1[i] = bytes[i + start];
            }

            // Only the first len bytes are decoded, so the unused tail of bytes1 is ignored.
            return System.Text.Encoding.Default.GetString(bytes1, 0, (int)len);
        }
        /// <summary>
        /// 正则表达式判断方法
        /// </summary>
        /// <param name="pat">正则表达式</param>
        /// <param name="stringvalue">待判断的字符串</param>
        /// <returns></returns>
        public static bool IsMatch(string pat, string stringvalue)
        {
            // The value is lowercased but the pattern is not, so uppercase letters in the pattern
            // never match.
            string value = NotNullString(stringvalue).Trim().ToLower();
            pat = NotNullString(pat).Trim();

            MatchCollection matchs = Regex.Matches(value, pat);
            for (int i = 0; i < matchs.Count; i++)
            {
                Match match = matchs[i];
                // True only when one match covers the whole trimmed value. For pattern \d+, "123"
                // passes but "12a" fails, because its match is "12".
                if (NotNullString(match.ToString()).Equals(value))
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// 判断字符串是否为数字
        /// </summary>
        /// <param name="numStr">字符串</param>
        /// <returns></returns>
        /// 
        public static bool isNumber(string numStr)
        {
            // Accepts "12", "12." and "12.5", and rejects "-1", ".5" and "".
            string Pattern = "^\\d+\\.?\\d*$";

            Regex r = new Regex(Pattern, RegexOptions.IgnoreCase);

            Match m = r.Match(numStr);


            return m.Success;
        }

        /// <summary>
        /// 消除无用的字符
        /// </summary>
        /// <param name="inputstring"></param>
        /// <returns></returns>
        public static string FilterCardNo(string inputstring)
        {
            inputstring = NotNullString(inputstring).Trim();


            if (inputstring.Equals(""))
                return "";

            // Every character the pattern matches, such as parentheses, quotes, ?, % or ;, is
            // removed wherever it occurs. The "=" sign is not in the set.
            MatchCollection matchs = Regex.Matches(inputstring, "([\\~|\\`|\\!|\\(|\\)|\\'|#|$|@|\\&|\\|\\<|\\>|\\?]|\\%|\\^|\\*|\\:|\\;)");
            if (matchs.Count > 0)
            {
                for (int i = 0; i < matchs.Count; i++)
                {
                    Match match = matchs[i];
                    string str = match.ToString();
                    inputstring = inputstring.Replace(str, "");
                }

            }



            // When "=" appears after the first character, only the text before the first "=" is
            // kept, so "123=456" becomes "123". A leading "=" has index 0, so the string is kept
            // whole.
            if (inputstring.Length > 0 && inputstring.IndexOf("=") > 0)
            {
                //取有用的字符
                string[] rets = inputstring.Split(("=").ToCharArray());
                if (rets != null && rets.Length > 0)
                {
                    inputstring = rets[0];
                }
            }

            return inputstring;
        }
    }
}
