/*
 * Appends timestamped lines to one text log whose path is held in a static field shared by all
 * callers. SetPath moves the log into another folder, and NewFile rolls it over by size. Debug and
 * Event differ only in their line prefix, and both swallow any write failure so logging never
 * throws to the caller.
 */
using System;
using System.IO;

namespace update
{
    public class Log
    {

        /// <summary>
        /// Used until SetPath gets a non-empty folder. The foxlog.txt name is kept, so D:\logs
        /// becomes D:\logs\foxlog.txt.
        /// </summary>
        static string logFilename = "c:\\foxlog.txt";

        public Log()
        {

        }

        public static void SetPath(string path)
        {
            // An empty path leaves the current file in place; a null path throws here.
            if (path.Length > 0)
            {
                logFilename = path + "\\foxlog.txt";
            }
        }

        /// <summary>
        /// Rolls the log over once it passes 2,000,000 bytes by renaming it to foxlog plus a
        /// yyyyMMdd date in the same folder, or by appending it to that file if the log already rolled
        /// over that day. Any failure is swallowed and logging continues in the same file.
        /// </summary>
        public static void NewFile()
        {
            FileStream fs = null;

            try
            {
                if (File.Exists(logFilename) == true)
                {
                    fs = File.Open(logFilename, FileMode.Open, FileAccess.Read);
                    if (fs.Length > 2000000)
                    {
                        // The read handle is closed first because an open handle would make the
                        // Move or Delete below fail.
                        fs.Close();
                        string newfilename = Path.GetFileNameWithoutExtension(logFilename) + DateTime.Now.ToString("yyyyMMdd");
                        string archive = Path.GetDirectoryName(logFilename) + "\\" + newfilename + ".txt";
                        if (File.Exists(archive))
                        {
                            // Appending and then deleting merges a second rollover on the same day
                            // into the existing archive, since File.Move fails when the target
                            // name already exists.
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
            catch (Exception)
            {
            }
            finally
            {
                if (fs != null)
                    fs.Close();
            }
        }

        public static void Debug(string info)
        {
            StreamWriter writer = null;
            try
            {
                // AppendText creates the file if it is missing. The finally block closes the
                // writer when WriteLine throws, and a second Close after the one above has no
                // effect.
                writer = File.AppendText(logFilename);
                writer.WriteLine("debug:" + DateTime.Now.ToString() + " " + info);
                writer.Close();
            }
            catch (Exception e)
            {
                info = e.Message;
            }
            finally
            {
                if (writer != null)
                    writer.Close();
            }
        }

        public static void Event(string info)
        {
            StreamWriter writer = null;
            try
            {
                writer = File.AppendText(logFilename);
                writer.WriteLine("Event:" + DateTime.Now.ToString() + " " + info);
                writer.Close();
            }
            catch (Exception e)
            {
                info = e.Message;
            }
            finally
            {
                if (writer != null)
                    writer.Close();
            }
        }
    }
}
