/*
 * Runs as a separate updater. It finds rar.exe, kills every running qiuguan process, and extracts
 * one .rar package from the update folder into the startup directory. It deletes the package only
 * when unRAR reports success, then starts qiuguan.exe again. Main picks the package from a single
 * command-line argument or, for any other argument count, from the update folder, and writes each
 * step to Log.Debug. An exception anywhere ends in Main's catch, which skips the restart.
 */
using System;
using System.Windows.Forms;
using System.Diagnostics;
using System.IO;
using update;


static class Program
{
    /// <summary>
    /// 应用程序的主入口点。
    /// </summary>
    [STAThread]
    static void Main(string[] args)
    {

        try
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            // Stays empty when neither location has rar.exe; unRAR then cannot start the process
            // and returns false from its catch, so no package is extracted or deleted.
            string rarPath = "";
            string winRarPath = "C:\\Program Files\\WinRAR\\rar.exe";
            if(File.Exists(winRarPath) == true)
            {
                rarPath = winRarPath;
            }
            else
            {
                winRarPath = Application.StartupPath + "\\rar.exe";
                if (File.Exists(winRarPath) == true)
                {
                    rarPath = winRarPath;
                }
            }

            //先关闭程序
            Process[] processes = Process.GetProcessesByName("qiuguan");
            // Kill is followed by WaitForExit so each process has fully ended and released its
            // files before rar overwrites them.
            foreach (Process p in processes)
            {
                p.Kill();
                p.WaitForExit();
                Log.Debug("update kill qiuguan");
            }
           
            Log.Debug("args.Length =" + args.Length);
            if (args.Length == 1)
            {
                //优先查找升级包
                string rarfilename = args[0];
                Log.Debug(" rarfilename =" + rarfilename);
                if (File.Exists(rarfilename) == true)
                {
                    // Only the file name of the argument is kept. For an argument of D:\pkg\p.rar,
                    // rar reads update\p.rar under the startup directory, while the delete below
                    // uses the full argument path D:\pkg\p.rar.
                    string filename = Path.GetFileName(rarfilename);
                    string rarname = "update\\" + filename;
                    if (unRAR(Application.StartupPath, rarname, rarPath))
                    {
                        File.Delete(rarfilename);
                    }
                }
            }
            else
            {
                //优先查找升级包
                string update = Application.StartupPath + "\\update";
                // Throws when the update folder does not exist, which lands in the catch below
                // without restarting qiuguan.exe. Only the first match is used, so one package is
                // applied per run.
                string[] rars = Directory.GetFiles(update, "*.rar");
                if (rars != null && rars.Length > 0)
                {
                    string rarfilename = rars[0];
                    if (File.Exists(rarfilename) == true)
                    {
                        string filename = Path.GetFileName(rarfilename);
                        rarfilename = "update\\" + filename;
                        if (unRAR(Application.StartupPath, rarfilename, rarPath))
                        {
                            File.Delete(rars[0]);
                        }
                    }
                }
            }
          
            // Runs whether or not extraction succeeded; a package that failed stays for the next run.
            Process.Start(Application.StartupPath + "\\qiuguan.exe");
        }
        catch(Exception e)
        {
            Log.Debug("update error " + e.Message + e.StackTrace);
        }

    }

    //unRarPath 解压到的目录 rarName 将要解压的文件名,以.rar为后缀 rarPath 解压软件的路径  
    public static bool unRAR(string unRarPath, string rarName, string rarPath)
    {
        Log.Debug("  unRAR   unRarPath = " + unRarPath + " rarName = " + rarName + " rarPath = " + rarPath);
        try
        {
            //rar.exe 的执行参数,e为从压缩文件解压,y为完全覆盖相同文件不询问  
            string Argument = "e   \"" + rarName + "\"   -y";
            ProcessStartInfo command = new ProcessStartInfo();
            command.FileName = rarPath;
            command.Arguments = Argument;
            command.Verb = "Open";
            // The working directory is the extraction target, because rar's e command writes every
            // file there without its stored folder path, and -y overwrites existing files.
            command.WorkingDirectory = unRarPath;
            Process process = new Process();
            process.StartInfo = command;
            if (process.Start())//启动rar.exe执行解压程序  
            {
                // True only when rar exits with 0.
                process.WaitForExit();//等待解压完毕
                bool extracted = process.ExitCode == 0;
                // The exit code is read before Close, since Close frees the process resources it
                // comes from.
                process.Close();
                return extracted;
            }
            else
            {
                return false;
            }
        }
        catch (Exception e)
        {
            // The failure is logged with all three paths, and false tells Main to keep the
            // package.
            Log.Debug("update unRAR error " + e.Message + e.StackTrace + " unRarPath = " + unRarPath + " rarName = " + rarName + " rarPath = " + rarPath);
            return false;
        }
    }

}
