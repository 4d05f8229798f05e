using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Net;
using System.Reflection;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Win32;

using System.Globalization;


namespace ReportClientInterface
{
    /// <summary>
    /// Every member is static; instances carry no data, so the public constructor only allows
    /// creating an object of the class.
    /// </summary>
    public class Util
    {
        public Util()
        {
            
        }



        //将对象转换为字符数组
        public static byte[] objectToByte(object obj)
        {
            //创建格式化器，该格式化器根据二进制格式进行序列化和反序列化  
            IFormatter formatter = new BinaryFormatter();
            //构造用于存储流的内存流
            MemoryStream stream = new MemoryStream();
            //按字节输出对象
            formatter.Serialize(stream,obj);
            //将对象输出到无符号字节数组里
            return stream.ToArray();
        }

        //将字符数组转换为对象
        public static object byteToObject(byte[] objdata)
        {
            //创建格式化器，该格式化器根据二进制格式进行序列化和反序列化  
            IFormatter formatter = new BinaryFormatter();
            //构造用于存储流的内存流
            
            MemoryStream stream = new MemoryStream(objdata);
            //将输入流转换为对象
            return formatter.Deserialize(stream);
        }


        /// <summary>
        /// Joins the current culture's short date pattern and short time pattern with one space,
        /// e.g. "M/d/yyyy h:mm tt" under en-US, so the result changes with the thread culture.
        /// </summary>
        public static string DateFormat
        {
            get
            {
                return string.Format("{0} {1}",
                    CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern,
                    CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern);
            }
        }

        /// <summary>
        /// Never throws: empty text becomes "0" and any parse failure is logged and yields 0.
        /// Convert.ToDecimal(string) reads the text with the current culture, so "1,5" and "1.5"
        /// can give different values on different machines.
        /// </summary>
        public static decimal ToDecimal(object strvalue)
        {
            decimal val = 0;
            try
            {
                string val1=StringUtil.NotNullString(strvalue);
                if (val1.Equals(""))
                    val1 = "0";
                val = Convert.ToDecimal(val1);
            }
            catch (Exception e)
            {
                Log.Debug(e.Message);
            }
            return val;
        }

        /// <summary>
        /// Same lenient pattern as ToDecimal but returns a double; unparsable text is logged and
        /// gives 0.
        /// </summary>
        public static double ToDouble(object strvalue)
        {
            double val = 0;
            try
            {
                string val1 = StringUtil.NotNullString(strvalue);
                if (val1.Equals(""))
                    val1 = "0";
                val = Convert.ToDouble(val1);
            }
            catch (Exception e)
            {
                Log.Debug(e.Message);
            }
            return val;
        }


        /// <summary>
        /// 四舍五入
        /// </summary>
        /// <param name="strvalue"></param>
        /// <returns></returns>
        public static int ToIntSisheWuru(string strvalue)
        {
            int val = 0;
            try
            {
                string val1 = strvalue;
                if ("".Equals(val1))
                {
                    val1 = "0";
                }
                double dvalue = ToDouble(val1);
                dvalue = Math.Round(dvalue, MidpointRounding.AwayFromZero);
                val = ToInt(dvalue.ToString());
            }
            catch (Exception e)
            {
                Log.Debug(e.Message+" source = "+e.Source);
                return val;
            }
            return val;
        }
        /// <summary>
        /// Parses the text as decimal and casts to int, which truncates toward zero: "7.9" gives 7
        /// and "-7.9" gives -7. Text that is not numeric, or a value too large for int, throws
        /// inside the try, is logged, and gives 0.
        /// </summary>
        public static int ToInt(object objvalue)
        {
            string val1 = StringUtil.NotNullString(objvalue);
            int val = 0;
            try
            {
                if ("".Equals(val1))
                {
                    val1 = "0";
                }
                // The decimal-to-int cast raises OverflowException when out of range, which the
                // catch below turns into a 0 result.
                val = (int)Convert.ToDecimal(val1);
            }
            catch (Exception e)
            {
                Log.Debug(e.Message+" source = "+e.Source);
            }
            return val;
        }

        /// <summary>
        /// A negative decimals value skips rounding. Math.Round(decimal, int) rounds midpoints to
        /// even, so 2.345 with 2 decimals gives 2.34 while 2.355 gives 2.36.
        /// </summary>
        public static decimal ToDecimal(object strvalue,int decimals)
        {
            decimal val = 0;
            try
            {
                string val1 = StringUtil.NotNullString(strvalue);
                if (val1.Equals(""))
                    val1 = "0";
                val = Convert.ToDecimal(val1);
                // If Math.Round throws because decimals is above 28, val already holds the
                // unrounded number, so that value is returned instead of 0.
                if (decimals >= 0)
                {
                    val = Math.Round(val, decimals);
                }
            }
            catch (Exception e)
            {
                Log.Debug(e.Message+" ToDecimal source = "+e.Source);
            }
            return val;
        }

        /// <summary>
        /// Empty input and unparsable text both give DateTime.Now, so callers cannot tell a real
        /// current time from a failed conversion. Parsing follows the current culture's date rules.
        /// </summary>
        public static DateTime ToDateTime(object strvalue)
        {
            //字符为空时的转时间处理
            try
            {
                if ("" == StringUtil.NotNullString(strvalue))
                {
                    return DateTime.Now;
                }
                else
                {
                    return DateTime.Parse(strvalue.ToString());
                }
            }
            catch (Exception e)
            {
                Log.Debug(e.Message+" source = " + e.Source);
                return DateTime.Now;
            }
        }
        /// <summary>
        /// String overload of ToDateTime: null or empty text gives DateTime.Now, and a parse
        /// failure is logged and also gives DateTime.Now.
        /// </summary>
        public static DateTime ToDateTime(String strvalue)
        {
            try
            {
                if ("".Equals(strvalue)||strvalue==null)
                {
                    return DateTime.Now;
                }
                else
                {
                    return DateTime.Parse(strvalue);
                }
            }
            catch (Exception e)
            {
                Log.Debug(e.Message+" source = "+e.Source);
                return DateTime.Now;
            }
        }
            
        /// <summary>
        /// bool.Parse accepts "true" or "false" in any letter case with surrounding white space;
        /// anything else, including "1" or null, throws inside the try and yields false.
        /// </summary>
        public static bool ToBool(string strvalue)
        {
            try
            {
                if ("".Equals(strvalue))
                {
                    return false;
                }
                else
                    return bool.Parse(strvalue);
            }
            catch (Exception e)
            {
                Log.Debug(e.Message+" source = "+e.Source);
                return false;
            }
        }
        /// <summary>
        /// Unboxes the argument as DateTime, so a non-DateTime value or null throws inside the try
        /// and returns "". The pattern gives year, two-digit month and two-digit day, each followed
        /// by its Chinese unit character.
        /// </summary>
        public static String DateToStringCHN(object strvalue)
        {
            try
            {
                return ((DateTime)strvalue).ToString("yyyy年MM月dd日");
            }
            catch (Exception e)
            {
                Log.Debug(e.Message+" source = "+e.Source);
                return "";
            }
        }

        /// <summary>
        /// Fixed 24-hour pattern with zero-padded fields, e.g. a time of 2:05:09 PM prints as
        /// 14:05:09.
        /// </summary>
        public static String DateTimeToString(DateTime strvalue)
        {
            try
            {
                return strvalue.ToString("yyyy-MM-dd HH:mm:ss");
            }
            catch (Exception e)
            {
                Log.Debug(e.Message+" source = "+e.Source);
                return "";
            }
        }

        /// <summary>
        /// Returns "" for anything that is not a boxed DateTime, including null, without throwing.
        /// </summary>
        public static String DateToString(object strvalue)
        {
            try
            {
                if (strvalue is DateTime)
                {
                    return ((DateTime)strvalue).ToString("yyyy-MM-dd");
                }
                
            }
            catch (Exception e)
            {
                Log.Debug(e.Message+" source = "+e.Source);
                return "";
            }
            return "";
        }
        /// <summary>
        /// Any value that is not a DateTime gives "", and a format string that DateTime.ToString
        /// rejects is logged and also gives "".
        /// </summary>
        public static String DateTimeToString(object objvalue, String format)
        {
            try
            {
                if (objvalue is DateTime)
                {
                    return ((DateTime)objvalue).ToString(format);
                }
            }
            catch (Exception e)
            {
                Log.Debug(e.Message+" source = "+e.Source);
            }
            return "";
        }

        /// <summary>
        /// 合并日期与时间字符串
        /// </summary>
        /// <param name="date">包含有日期的时间型</param>
        /// <param name="time">24小时形式的时间</param>
        /// <returns></returns>
        public static DateTime JoinDateTime(DateTime date,String time)
        {
            DateTime val = DateTime.Now;
            try
            {
                if (time.Length > 0)
                {
                    String[] tempstr = time.Split(":".ToCharArray());
                    val = new DateTime(date.Year, date.Month, date.Day, int.Parse(tempstr[0]), int.Parse(tempstr[1]), 0);
                }
            }
            catch (Exception e)
            {
                Log.Debug(e.Message+" source = "+e.Source);
            }
            return val;
        }
        /// <summary>
        /// 计算实际结束时间的时间
        /// 如果结束时间小于开始时间，那么这个日期肯定在第二天
        /// </summary>
        /// <param name="startdate"></param>
        /// <param name="starttime"></param>
        /// <param name="endtime"></param>
        /// <returns></returns>
        public static DateTime GetEndTime(DateTime startdate, String starttime, String endtime)
        {
            if (endtime.Equals("24:00"))
                endtime = "00:00";
            int startsecond = ToSecond(starttime);
            int endsecond = ToSecond(endtime);
            if (endsecond >= startsecond)
            {
                return JoinDateTime(startdate, endtime);
            }
            else
            {
                return JoinDateTime(startdate.AddDays(1), endtime);
            }
        }

        /// <summary>
        /// 转换时间字符串为秒数如。。8:40表示为31200
        /// </summary>
        /// <param name="timeString"></param>
        /// <returns></returns>
        public static int ToSecond(String timeString)
        {

            timeString = StringUtil.NotNullString(timeString).Trim();
            String[] times = timeString.Split(":".ToCharArray());
            if (times != null && times.Length == 2)
            {
                return int.Parse(times[0]) * 3600 + int.Parse(times[1]) * 60;
            }
            return 0;
        }
        /// <summary>
        /// 抛掉时间日期中的秒
        /// </summary>
        /// <param name="date"></param>
        /// <returns></returns>
        public static DateTime ToDateTimeToNoSecond(DateTime date)
        {
            DateTime dt = DateTime.Now;
            try
            {
                String tempstr = date.ToString("HH:mm");
                dt = JoinDateTime(date.Date,tempstr);
            }
            catch (Exception e)
            {
                Log.Debug(e.Message+" source = "+e.Source);
            }
            return dt;
        }


        /// <summary>
        /// Packs the channels with red in the lowest byte: (255,0,0) gives 255 and (0,0,255) gives
        /// 16711680. Inputs are not clamped, so a channel above 255 spills into the next byte.
        /// </summary>
        public static int DWRGB(int r,int g,int b)
        {
            int val=0;
            val+=r;
            val+=g*256;
            val+=b*256*256;
            return val;
        }

        public static String GetYear(DateTime dt)
        {
            
            return dt.Year.ToString();
        }

        /// <summary>
        /// Month and day are zero-padded to two digits ("03"), while GetYear prints the year
        /// unpadded.
        /// </summary>
        public static String GetMonth(DateTime dt)
        {
            
            return dt.Month.ToString("00");
        }
        public static String GetDay(DateTime dt)
        {
            
            return dt.Day.ToString("00");
        }


        /// <summary>
        /// Trims the key but keeps its letter case, unlike SetSortdListValue; a mixed-case key
        /// stored here is not found by GetSortdListValue, which lowercases before looking up.
        /// </summary>
        public static void SetSortdListValueCase(SortedList list, String key, Object value)
        {
            if (list == null || key == null)
                return;
            key = StringUtil.NotNullString(key).Trim();
            if (list.ContainsKey(key))
            {
                list[key] = value;
            }
            else
            {
                list.Add(key, value);
            }
        }
        /// <summary>
        /// Lowercases and trims the key, then overwrites or adds, so " Name" and "name" refer to
        /// the same entry. A null list or key is ignored silently.
        /// </summary>
        public static void SetSortdListValue(SortedList list, String key, Object value)
        {
            if (list == null || key == null)
                return;
            key = StringUtil.NotNullString(key).ToLower().Trim();
            if (list.ContainsKey(key))
            {
                list[key] = value;
            }
            else
            {
                list.Add(key, value);
            }
        }

        /// <summary>
        /// Uses the same lowercase-and-trim rule as SetSortdListValue, so it finds values stored
        /// through that method; a missing key, null list or null key gives null.
        /// </summary>
        public static Object GetSortdListValue(SortedList list, String key)
        {
            if (list == null || key == null)
                return null;
            key = StringUtil.NotNullString(key).ToLower().Trim();
            if (list.ContainsKey(key))
            {
                return list[key];
            }
            return null;
        }

        /// <summary>
        /// Hashtable counterpart of SetSortdListValue with the same lowercase-and-trim key rule;
        /// pair it with GetHashtableValue.
        /// </summary>
        public static void SetHashtableValue(Hashtable list, String key, Object value)
        {
            if (list == null || key == null)
                return;
            key = StringUtil.NotNullString(key).ToLower().Trim();
            if (list.ContainsKey(key))
            {
                list[key] = value;
            }
            else
            {
                list.Add(key, value);
            }
        }

        /// <summary>
        /// Returns null both for a missing key and for a key stored with a null value.
        /// </summary>
        public static Object GetHashtableValue(Hashtable list, String key)
        {
            if (list == null || key == null)
                return null;
            key = StringUtil.NotNullString(key).ToLower().Trim();
            if (list.ContainsKey(key))
            {
                return list[key];
            }
            return null;
        }



        /// <summary>
        /// Compares only the time of day: all four values are moved onto today's date, and an end
        /// earlier than its start is pushed to the next day. Example: 08:00-10:00 and 09:00-11:00
        /// overlap (true); 08:00-09:00 and 09:00-10:00 only touch, so the first test returns false.
        /// </summary>
        public static bool TimeIsconflict(DateTime dtStart1, DateTime dtEnd1, DateTime dtStart2, DateTime dtEnd2)
        {
            DateTime dt = DateTime.Now;
            dtStart1 = JoinDateTime(dt.Date, dtStart1.ToString("HH:mm"));
            dtEnd1 = JoinDateTime(dt.Date, dtEnd1.ToString("HH:mm"));
            if (dtEnd1 < dtStart1)
            {
                dtEnd1 = dtEnd1.AddDays(1);
            }
            dtStart2 = JoinDateTime(dt.Date, dtStart2.ToString("HH:mm"));
            dtEnd2 = JoinDateTime(dt.Date, dtEnd2.ToString("HH:mm"));
            if (dtEnd2 < dtStart2)
            {
                dtEnd2 = dtEnd2.AddDays(1);
            }
            // Ranges that merely touch or lie apart are rejected first; the tests below then catch
            // a start or end lying inside the other range, or identical ranges.
            if ((dtEnd1 <= dtStart2) || (dtEnd2 <= dtStart1))   
            {
                return false;
            }
            if (((dtStart2 > dtStart1) && (dtStart2 < dtEnd1)) || ((dtStart1 > dtStart2) && (dtStart1 < dtEnd2)))
            {
                return true;
            }
            if (((dtEnd2 > dtStart1) && (dtEnd2 < dtEnd1)) || ((dtEnd1 > dtStart2) && (dtEnd1 < dtEnd2)))
            {
                return true;
            }
            if ((dtEnd1 == dtEnd2) && (dtStart2 == dtStart1))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Same overlap tests as TimeIsconflict but on the full date and time values without any
        /// shifting; touching ranges such as 08:00-09:00 and 09:00-10:00 on the same day do not
        /// conflict.
        /// </summary>
        public static bool DateTimeIsconflict(DateTime dtStart1, DateTime dtEnd1, DateTime dtStart2, DateTime dtEnd2)
        {
            if ((dtEnd1 <= dtStart2) || (dtEnd2 <= dtStart1))   
            {
                return false;
            }
            if (((dtStart2 > dtStart1) && (dtStart2 < dtEnd1)) || ((dtStart1 > dtStart2) && (dtStart1 < dtEnd2)))
            {
                return true;
            }
            if (((dtEnd2 > dtStart1) && (dtEnd2 < dtEnd1)) || ((dtEnd1 > dtStart2) && (dtEnd1 < dtEnd2)))
            {
                return true;
            }
            if ((dtEnd1 == dtEnd2) && (dtStart2 == dtStart1))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Drops the time part first, so ranges are compared by day only; a range from the 1st to
        /// the 3rd and one from the 3rd to the 5th only touch and return false, and a range that
        /// starts and ends on the same day has zero length.
        /// </summary>
        public static bool DateIsconflict(DateTime dtStart1, DateTime dtEnd1, DateTime dtStart2, DateTime dtEnd2)
        {
            dtStart1 = dtStart1.Date;
            dtEnd1 = dtEnd1.Date; 
            dtStart2 = dtStart2.Date;
            dtEnd2 = dtEnd2.Date;
            
            if ((dtEnd1 <= dtStart2) || (dtEnd2 <= dtStart1))   
            {
                return false;
            }
            if (((dtStart2 > dtStart1) && (dtStart2 < dtEnd1)) || ((dtStart1 > dtStart2) && (dtStart1 < dtEnd2)))
            {
                return true;
            }
            if (((dtEnd2 > dtStart1) && (dtEnd2 < dtEnd1)) || ((dtEnd1 > dtStart2) && (dtEnd1 < dtEnd2)))
            {
                return true;
            }
            if ((dtEnd1 == dtEnd2) && (dtStart2 == dtStart1))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Opens a fixed key under HKEY_LOCAL_MACHINE and returns true only when it exists and its
        /// "Version" value is non-blank. Registry access exceptions are not caught here.
        /// </summary>
        public static bool IsCrystalReportsInstall()
        {
            RegistryKey rk;
            string skey;
            skey = @"SOFTWARE\Crystal Decisions\10.2\Crystal Reports";
            rk = Registry.LocalMachine.OpenSubKey(skey);
            if (rk == null)
            {
                return false;
            }
            // The key is read before Close; after Close its values can no longer be read.
            string version = StringUtil.NotNullString(rk.GetValue("Version")).Trim();
            rk.Close();
            if (version.Length == 0)
            {
                return false;
            }
            return true;
        }

                /// <summary>
        /// 通过文件生成静态文件
        /// </summary>
        /// <param name="physicalpath"></param>
        /// <param name="filecontent"></param>
        /// <returns></returns>
        public static int WriteHtml(string physicalpath, string filecontent)
        {
            int retval = 0;
            if (File.Exists(physicalpath))
            {
                File.Delete(physicalpath);
            }
            FileStream htmlFileStream = new FileStream(physicalpath, FileMode.Create, FileAccess.Write);
            StreamWriter htmlWriter = new StreamWriter(htmlFileStream, System.Text.Encoding.GetEncoding("gb2312"));
            try
            {
                htmlWriter.Write(filecontent);
                retval=1;
            }
            catch (Exception e)
            {
                Log.Debug(e.Message+" source = "+e.Source);
                retval = 0;
            }
            finally
            {
                // The finally flushes and closes both writer and stream on every path, so content
                // held in the writer's buffer still reaches the file.
                htmlWriter.Flush();
                htmlFileStream.Flush();
                htmlWriter.Close();
                htmlFileStream.Close();
            }
            return retval;
        }
        /// <summary>
        /// Reads the whole file as UTF-8. Only IOException, which includes file-not-found and
        /// directory-not-found, is turned into a logged "" result; other failures such as access
        /// denied reach the caller.
        /// </summary>
        public static string ReadXmlFileUTF8(string FileName)
        {
            StreamReader objReader = null;
            String fileContent = "";
            try
            {
                objReader = new StreamReader(FileName,System.Text.Encoding.UTF8);
                fileContent = objReader.ReadToEnd();

            }
            catch (IOException ex)
            {
                Log.Debug("read Xml file :"+FileName+"error !!" +ex.Message);
            }
            finally
            {
                if (objReader != null) objReader.Close();
            }
            return fileContent;
        }

                /// <summary>
        /// 通过文件生成静态文件
        /// </summary>
        /// <param name="physicalpath"></param>
        /// <param name="xmlMessage"></param>
        public static void WriteXmlFileUTF8(string physicalpath, string xmlMessage)
        {
            FileStream myFileStream = null;
            try
            {
                myFileStream = new FileStream(physicalpath, FileMode.Create, FileAccess.Write, FileShare.None);
                Byte[] bytesData = System.Text.Encoding.UTF8.GetBytes(xmlMessage);
                myFileStream.Write(bytesData, 0, bytesData.Length);
                myFileStream.Close();
            }
            catch (Exception ex)
            {
                Log.Event(ex.Message);
            }
            finally
            {
                if (myFileStream != null) myFileStream.Close();
            }
        }



        /// <summary>
        /// True only for one or more ASCII letters or digits with nothing else; an empty string
        /// gives false, and null makes Regex.Match throw.
        /// </summary>
        public static bool IsWordOrNum(String inputData)
        {
            Regex reg = new Regex(@"^[A-Za-z0-9]+$");
            Match ma = reg.Match(inputData);
            return ma.Success;
        }
        /// <summary>
        /// Sends a request with the process's default credentials and returns true only for status
        /// 200. A non-success status makes GetResponse throw, so it lands in the catch as false.
        /// WebRequest.Create sits outside the try, so a malformed URL throws to the caller.
        /// </summary>
        public static bool UrlIsOnline(String url)
        {
            WebRequest wReq = WebRequest.Create(url);
            wReq.Credentials = CredentialCache.DefaultCredentials;
            HttpWebResponse wResp = null;
            bool bexists = false;
            try
            {
                wResp = (HttpWebResponse)wReq.GetResponse();

                HttpStatusCode sCode = wResp.StatusCode;
                if (sCode.Equals(HttpStatusCode.OK))
                    bexists = true;
            }
            catch
            {
                wResp = null;
                bexists = false;
            }
            finally
            {
                if (wResp != null) wResp.Close();
            }
            return bexists;

            
        }


        /// <summary>
        /// Encodes input with the system default code page, turns each byte into two uppercase hex
        /// digits and left-pads with '0' up to len. Example: a single byte 0x41 with len 6 gives
        /// "000041"; a result already longer than len is returned unchanged.
        /// </summary>
        public static String String2HexString(String input,int len)
        {
            

            byte[] data = System.Text.Encoding.Default.GetBytes(input);
            String result = "";
            if (data != null)
            {
                result = Bytes2HexString(data);
            }
            int resultlen = result.Length;
            for (int i = 0;i<len-resultlen;i++)
            {
                result = '0' + result;
            }
            return result;
        }

        /// <summary>
        /// Each byte becomes exactly two uppercase digits, so { 0x0A, 0xFF } gives "0AFF" and the
        /// output length is always twice the byte count.
        /// </summary>
        public static string Bytes2HexString(byte[] b)
        {
            String ret = "";
            for (int i = 0; i < b.Length; i++)
            {
                String hex = Convert.ToString(b[i] & 0xFF, 16);
                if (hex.Length == 1)
                {
                    hex = '0' + hex;
                }
                ret += hex.ToUpper();
            }
            return ret;
        }

        /// <summary>
        /// Reads the text two hex digits at a time, skipping every "00" pair, and decodes the bytes
        /// with the system default code page. A trailing odd digit is ignored, and non-hex pairs
        /// make Convert.ToInt16 throw to the caller.
        /// </summary>
        public static String HexString2String(String src)
        {
            String tempStr1 = "";
            int lenL = src.Length / 2;
            byte[] tempBytes = new byte[lenL];
            int k = 0;
            for (int i = 0; i < lenL; i++)
            {
                tempStr1 = src.Substring(0, 2);
                src = src.Substring(2, src.Length - 2);
                if (!tempStr1.Equals("00"))
                {
                    tempBytes[k] = (byte)Convert.ToInt16(tempStr1, 16);
                    k++;
                }
            }

            // Skipped "00" pairs leave unused zero bytes at the end of tempBytes; removing '\0'
            // after decoding strips them.
            return System.Text.Encoding.Default.GetString(tempBytes).Replace("\0", "");
        }



        /// <summary>
        /// Looks for an already loaded assembly whose manifest module name matches the fixed file
        /// name exactly, including case. Errors while scanning are swallowed, and if nothing
        /// matches the file is loaded by LoadFrom, which resolves a relative name against the
        /// current directory and throws if it is missing.
        /// </summary>
        public static Assembly GetResAssembly()
        {
            Assembly resAssembly = null;
            try
            {
                Assembly[] allAssembies = AppDomain.CurrentDomain.GetAssemblies();

                foreach (Assembly tempAssembly in allAssembies)
                {
                    if (StringUtil.NotNullString(tempAssembly.ManifestModule.Name) == "mainsurclass.dll")
                    {
                        resAssembly = tempAssembly;
                        break;
                    }
                }
            }
            catch (Exception)
            {

            }


            if (resAssembly == null)
                resAssembly = Assembly.LoadFrom("mainsurclass.dll");
            return resAssembly;
        }


        /// <summary>
        /// 比较字段
        /// </summary>
        /// <param name="col"></param>
        /// <param name="key"></param>
        /// <returns></returns>
        public static bool DataColumsContainsKey(ICollection col, string key)
        {
            foreach (DataColumn dc in col)
            {
                if (dc.ColumnName.Trim().ToLower().Equals(key.Trim().ToLower()))
                {
                    return true;
                }
            }
            return false;
        }

        public static String GetRemoteServerIP(String url)
        {
            String ip="";
            try
            {
                if (url.Length > 0)
                {
                    String[] urlinfo = url.Split(":".ToCharArray());
                    if (urlinfo != null && urlinfo.Length == 3)
                    {
                        ip = urlinfo[1].Substring(2, urlinfo[1].Length - 2);    
                    }
                }
 
            }
            catch (Exception)
            {

            }
            return ip;
        }

        /// <summary>
        /// 将数据集合中的oid列赋值为0
        /// </summary>
        /// <param name="dsdata"></param>
        public static void ReSetOID(DataSet dsdata)
        {
            if (dsdata == null)
                return;
            foreach (DataTable dt in dsdata.Tables)
            {
                if (DataColumsContainsKey(dt.Columns, "oid"))
                {
                    foreach (DataRow dr in dt.Rows)
                    {
                        // Reading or writing a deleted row's current values throws
                        // DeletedRowInaccessibleException, so those rows are skipped.
                        if (dr.RowState.Equals(DataRowState.Deleted))
                        {
                            continue;
                        }
                        dr["oid"] = 0;
                    }
                }
            }
        }

        /// <summary>
        /// 自动为DataTable增加一列
        /// </summary>
        /// <param name="dt"></param>
        /// <param name="columnname"></param>
        /// <param name="type"></param>
        public static void DataTableAddColumn(DataTable dt, String columnname, Type type)
        {
            if (!DataColumsContainsKey(dt.Columns, columnname.ToLower()))
            {
                dt.Columns.Add(new DataColumn(columnname, type));
            }
        }



        /// <summary>
        /// 获取某列最大数
        /// </summary>
        /// <param name="dt">DataTable数据</param>
        /// <param name="columnName">列名</param>
        /// <returns>最大数</returns>
        public static int GetColumnMaxID(DataTable dt, string columnName)
        {
            int maxID = 0;
            if (dt != null && dt.Columns.Contains(columnName))
            {
                foreach (DataRow dr in dt.Rows)
                {
                    if (dr.RowState.Equals(DataRowState.Deleted))
                    {
                        continue;
                    }
                    int id = Util.ToInt(StringUtil.NotNullString(dr[columnName]));
                    if (id > maxID)
                    {
                        maxID = id;
                    }
                }
            }
            return maxID;
        }

        /// <summary>
        /// Ignores seconds, so 08:40:59 gives 31200 just like ToSecond("8:40").
        /// </summary>
        public static int ToSecond(System.DateTime dt)
        {
            return dt.Hour * 3600 + dt.Minute * 60;
        }

        /// <summary>
        /// Returns the span in hours rounded to one decimal, e.g. 90 minutes gives 1.5 and 100
        /// minutes (1.666...) gives 1.7. An end at or before the start gives 0, never a negative
        /// value.
        /// </summary>
        public static decimal GetTimeLong(DateTime start, DateTime end)
        {
            decimal ret = 0;

            if (end > start)
            {
                ret = Math.Round((((decimal)(end - start).TotalSeconds) / 3600), 1);
            }
            return ret;
        }

        /// <summary>
        /// Builds a SortedList ordered by a MySort comparer, so key order and key equality follow
        /// that comparer rather than the default one.
        /// </summary>
        public static System.Collections.SortedList GetNotSortedList()
        {
            return new System.Collections.SortedList(new MySort());
        }

        /// <summary>
        /// Fills value only into cells that are blank after trimming, in every table that has the
        /// column; cells that already hold data keep it, deleted rows are skipped, and a blank
        /// value makes the method do nothing.
        /// </summary>
        public static void SetDataSetColumnValue(System.Data.DataSet dsData, string columnname, object value)
        {
            if (StringUtil.NotNullString(value).Equals(""))
            {
                return;
            }
            if (dsData != null)
            {
                foreach (DataTable dt in dsData.Tables)
                {
                    if (DataColumsContainsKey(dt.Columns, columnname))
                    {
                        foreach (DataRow dr in dt.Rows)
                        {
                            if (dr.RowState.Equals(System.Data.DataRowState.Deleted))
                            {
                                continue;
                            }
                            String value1 = StringUtil.NotNullString(dr[columnname]).Trim();
                            if (value1.Equals(""))
                            {
                                dr[columnname] = value;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// 转换字段为整数型
        /// </summary>
        /// <param name="objvalue"></param>
        /// <returns></returns>
        public static int StringToInt(object objvalue)
        {
            string regex = @"([\d\.]+\s*[\-]?\s*[\d\.]*)";

            string val1 = StringUtil.NotNullString(objvalue);
            int val = 0;
            try
            {
                if ("".Equals(val1))
                {
                    val1 = "0";
                }
                else
                {
                    MatchCollection mcollect = Regex.Matches(val1, regex);
                    if (mcollect.Count > 0)
                    {
                        Match regMatch = mcollect[0];
                        //范围如 10-20 取前面的数
                        val1 = regMatch.ToString().Split('-')[0];
                    }
                }
                val = (int)Convert.ToDecimal(val1);
            }
            catch (Exception e)
            {
                Log.Debug("StringToInt error " + e.Message + e.StackTrace);
            }
            return val;
        }

        /// <summary>
        /// 解析字符串中不是数字的地方
        /// </summary>
        /// <param name="objvalue"></param>
        /// <returns></returns>
        public static string GetNotNumString(Object objvalue)
        {
            string regex = @"([\d\.]+\s*[\-]?\s*[\d\.]*)";

            string val1 = StringUtil.NotNullString(objvalue);
            string val = val1;
            try
            {

                MatchCollection mcollect = Regex.Matches(val1, regex);
                if (mcollect.Count > 0)
                {
                    Match regMatch = mcollect[0];
                    String str = regMatch.ToString();
                    if (val1.Length > 0)
                    {
                        val = val1.Replace(str, "");
                    }

                }

            }
            catch (Exception e)
            {
                Log.Debug("GetNotNumString error =" + e.Message + e.StackTrace);
            }
            return val;
        }

        /// <summary>
        ///  srcrow到desrow中如果列的值包含空那么进赋值
        /// </summary>
        /// <param name="srcrow"></param>
        /// <param name="desrow"></param>
        /// <param name="columnname"></param>
        public static void NullColumnCopy(DataRow srcrow, DataRow desrow, string columnname)
        {
            if (srcrow != null && desrow != null)
            {
                String srcvalue = StringUtil.NotNullString(srcrow[columnname]).Trim();
                String desvalue = StringUtil.NotNullString(desrow[columnname]).Trim();
                if (desvalue.Equals("") && (!srcvalue.Equals("")))
                {
                    desrow[columnname] = srcrow[columnname];
                }
            }
        }
    }
}
