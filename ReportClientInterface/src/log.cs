/*
 * Appends timestamped lines to one text log file whose path is shared through a static field, and
 * rolls the file over when it grows large. SetPath moves the log into a given directory and
 * NewFile archives an oversized file. Debug and Event each open the file, write one prefixed line
 * and close it again. NewFile, Debug and Event catch every exception, so an I/O failure in them
 * does not reach the caller.
 */
using System;
using System.IO;

namespace ReportClientInterface
{
    public class Log
    {
        /// <summary>
        /// The default file is used until SetPath is called with a non-empty directory.
        /// </summary>
        private static string logFilename = "c:\\foxlog.txt";

        public Log()
        {
        }

        /// <summary>
        /// 设置 运行路径
        /// </summary>
        /// <param name="path">路径</param>
        public static void SetPath(string path)
        {
            // An empty path keeps the current file; otherwise the log becomes foxlog.txt inside
            // path.
            if (path.Length > 0)
            {
                logFilename = path + "\\foxlog.txt";
            }

        }
        public static void NewFile()
        {
            FileStream fs = null;
            try
            {
                if (File.Exists(logFilename))
                {
                    fs = File.Open(logFilename, FileMode.Open, FileAccess.Read);
                    // Above 2,000,000 bytes, the file is archived as its name followed by the
                    // current date in yyyyMMdd form. The read stream is closed first so the file
                    // can be moved or deleted.
                    if (fs.Length > 2000 * 1000)
                    {
                        fs.Close();
                        string f = Path.GetFileNameWithoutExtension(logFilename) + System.DateTime.Now.ToString("yyyyMMdd");
                        string archive = Path.GetDirectoryName(logFilename) + "\\" + f + ".txt";
                        // A second rollover on the same day appends to that day's archive, since
                        // Move cannot overwrite an existing file, and then deletes the live log.
                        if (File.Exists(archive))
                        {
                            //当天已换过文件时接在后面
                            File.AppendAllText(archive, File.ReadAllText(logFilename));
                            File.Delete(logFilename);
                        }
                        else
                        {
                            File.Move(logFilename, archive);
                        }
                    }
                }
            }
            catch (Exception) { }
            finally
            {
                if (fs != null) fs.Close();
            }
        }

        /// <summary>
        /// 写日志
        /// </summary>
        /// <param name="info">日志信息</param>
        public static void Debug(string info)
        {
            StreamWriter sw = null;
            try
            {
                // AppendText creates the file if it is missing. Each line is "debug:", the local
                // timestamp and the message, and the file is not held open between calls.
                sw = File.AppendText(logFilename);
                sw.WriteLine("debug:" + System.DateTime.Now.ToString() + " " + info);
                sw.Close();
            }
            catch (Exception ex)
            {
                string fr = ex.Message;
            }
            finally
            {
                if (sw != null) sw.Close();
            }
        }

        /// <summary>
        /// 写事件日志
        /// </summary>
        /// <param name="info">日志信息</param>
        public static void Event(string info)
        {
            StreamWriter sw = null;
            try
            {
                // Same as Debug but with the "Event:" prefix.
                sw = File.AppendText(logFilename);
                sw.WriteLine("Event:" + System.DateTime.Now.ToString() + " " + info);
                sw.Close();
            }
            catch (Exception ex)
            {
                string fr = ex.Message;
            }
            finally
            {
                if (sw != null) sw.Close();
            }
        }
    }
}
