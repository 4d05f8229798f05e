/*
 * Installer class that the .NET installation tools pick up through RunInstaller(true). Before
 * installation it copies a database file from the db subfolder of the install target directory
 * into that directory. A WMI helper reports the processor address width and returns 32 on any
 * error. The components container is created in the constructor and released in Dispose.
 */
using System;
using System.Collections;
using System.Configuration.Install;
using System.ComponentModel;
using System.Management;
using System.IO;

namespace valvovel
{
    [RunInstaller(true)]
    public class Installer1 : System.Configuration.Install.Installer
    {
        /// <summary>
        /// WMI 获取32位还是64位
        /// </summary>
        public int GetOSBit()
        {
            // Any WMI or parse failure returns 32, including an empty query result, where
            // addressWidth stays empty and int.Parse throws.
            try
            {
                string addressWidth = string.Empty;
                ConnectionOptions mConnOption = new ConnectionOptions();
                ManagementScope mMs = new ManagementScope(@"\\localhost", mConnOption);
                ObjectQuery mQuery = new ObjectQuery("select AddressWidth from Win32_Processor");
                ManagementObjectSearcher mSearcher = new ManagementObjectSearcher(mMs, mQuery);
                ManagementObjectCollection mReturnCollection = mSearcher.Get();
                // With several processors, each pass overwrites addressWidth, so the last
                // processor's value is returned.
                foreach (ManagementObject mObject in mReturnCollection)
                {
                    addressWidth = mObject["AddressWidth"].ToString();
                }
                return int.Parse(addressWidth);
            }
            catch (Exception)
            {
                return 32;
            }
        }

        private System.ComponentModel.IContainer components = null;

        public Installer1()
        {
            InitializeComponent();
            this.BeforeInstall += new InstallEventHandler(this.InstallerTest_BeforeInstall);
        }
        protected override void OnBeforeInstall(IDictionary savedState)
        {
            try
            {
                string PathConfig = "";
                if (Context == null)
                {

                }
                else
                {
                    // If the targetdir parameter is absent, the indexer gives null and Trim
                    // throws; the catch below absorbs it.
                    PathConfig = Context.Parameters["targetdir"].Trim();
                }

                int i = 32;
                if (i == 64)
                {
                    // Paths are joined by plain concatenation, so targetdir must end with a
                    // backslash: "C:\App\" gives "C:\App\db\ebqg.db".
                    File.Copy(PathConfig + @"64\qiuguan.exe.config", PathConfig + @"qiuguan.exe.config", true);
                    File.Copy(PathConfig + @"db\ebqg.db", PathConfig + @"ebqg.db", true);
                }
                else
                {
                    // Without the overwrite flag, this copy throws when ebqg.mdb already exists in
                    // the target directory.
                    File.Copy(PathConfig + @"db\ebqg.mdb", PathConfig + @"ebqg.mdb");
                }
                // Runs only after the copy succeeds, so the BeforeInstall event and the handler
                // attached in the constructor fire only then. Any exception skips this call and is
                // discarded.
                base.OnBeforeInstall(savedState);
            }
            catch (System.Exception)
            {
            }
        }

        private void InstallerTest_BeforeInstall(object sender, InstallEventArgs e)
        {
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null)) { components.Dispose(); }
            base.Dispose(disposing);
        }
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
        }
    }
}
