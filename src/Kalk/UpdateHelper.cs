using System;
using System.IO;
using System.Net;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;

namespace Kalk
{
    /// <summary>
    /// The program's update check. UpdateUrl, under the key where Form1 keeps its settings, names
    /// a build of the program (a file path or an http address). When that file's assembly version
    /// is higher than the running program's, it takes the place of the running executable, the old
    /// one renamed aside, and the program restarts. Any failure leaves the program as it is.
    /// </summary>
    public static class UpdateHelper
    {
        public static void Update()
        {
            RegistryKey rk = Registry.CurrentUser.OpenSubKey(@"Software\brivavio\Calculator");
            string url = rk == null ? null : rk.GetValue("UpdateUrl") as string;
            if (string.IsNullOrEmpty(url))
            {
                return;
            }
            Assembly running = typeof(UpdateHelper).Assembly;
            string exe = running.Location;
            string fresh = exe + ".new";
            try
            {
                using (WebClient client = new WebClient())
                {
                    client.DownloadFile(url, fresh);
                }
                if (AssemblyName.GetAssemblyName(fresh).Version > running.GetName().Version)
                {
                    File.Delete(exe + ".old");
                    File.Move(exe, exe + ".old");
                    File.Move(fresh, exe);
                    Application.Restart();
                    Environment.Exit(0);
                }
            }
            catch (Exception)
            {
                // Nothing there, not an assembly, no network or no right to write: no update.
            }
            File.Delete(fresh);
        }
    }
}
