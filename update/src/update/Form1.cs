/*
 * Form that, when it loads, looks for rar.exe in the same two places as Main and runs its own
 * unRAR in the startup directory with an empty archive name. The argument string given to rar is
 * therefore e, an empty quoted name and -y.
 */
using System;
using System.Windows.Forms;

using System.Diagnostics;
using System.IO;

namespace update
{
    public partial class Form1 : Form
    {
        public Form1()
        {
            InitializeComponent();
        }

        private void Form1_Load(object sender, EventArgs e)
        {
            string rarPath = "";
            string winRarPath = "C:\\Program Files\\WinRAR\\rar.exe";
            if (File.Exists(winRarPath) == true)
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

            // The returned value is not used, so the form shows nothing about whether extraction
            // happened.
            unRAR(Application.StartupPath, "", rarPath);

   
        }


        //unRarPath 解压到的目录 rarName 将要解压的文件名,以.rar为后缀 rarPath 解压软件的路径  
        public bool unRAR(string unRarPath, string rarName, string rarPath)
        {
            try
            {
                //rar.exe 的执行参数,e为从压缩文件解压,y为完全覆盖相同文件不询问  
                string Argument = "e   \"" + rarName + "\"   -y";
                ProcessStartInfo command = new ProcessStartInfo();
                command.FileName = rarPath;
                command.Arguments = Argument;
                command.Verb = "Open";
                command.WorkingDirectory = unRarPath;
                Process process = new Process();
                process.StartInfo = command;
                if (process.Start())//启动rar.exe执行解压程序  
                {
                    process.WaitForExit();//等待解压完毕
                    process.Close();
                    // Unlike Program.unRAR, true here only means that rar started and exited; its
                    // exit code is not checked.
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception)
            {
                return false;
            }
        }


    }
}
