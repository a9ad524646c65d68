/*
 * Starts the application: CefSharp is initialized once, MainForm runs on the message loop, and
 * when it returns the shared IO system in ProgramControlGlobal is shut down before the process
 * exits. Closing the main form raises the global shutdown flag that form navigation polls.
 */
using ZalraRex;
using CefSharp.WinForms;
using System;
using System.Diagnostics;
using System.Windows.Forms;

namespace AlbeRia
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            CefSettings cefSettings = new CefSettings();

            cefSettings.CefCommandLineArgs.Add("disable-web-security", "true");
            cefSettings.CefCommandLineArgs.Add("disable-usb-keyboard-detect", "true");
            CefSharp.Cef.Initialize(cefSettings);

            int restartCount = 0;
            bool exit = false;
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            MainForm f = null;
            try
            {
                // The post-increment compares before counting: 0 < 1 lets the first pass run, then
                // 1 < 1 ends the loop, so MainForm runs at most once even when GetExitCode returns
                // -1 and exit stays false.
                while (restartCount++ < 1 && exit == false)
                {
                    f = new MainForm();
                    f.FormClosing += new FormClosingEventHandler(MainForm_FormClosing);
                    Application.Run(f);
                    int exitCode = f.GetExitCode();

                    if(exitCode == -1)
                    {
                        exit = false;
                    }
                    else
                    {
                        exit = true;
                    }
                }
            }
            catch (Exception e)
            {
                TraceEntry trace = new TraceEntry("Unexpected Error: " + e.Message, TraceLevel.Error, "System");
            }
       
            // IOSystem may never have been assigned, so it is shut down only when set.
            if (ProgramControlGlobal.IOSystem != null)
            {
                ProgramControlGlobal.IOSystem.ShutdownAll();
            }

            System.Environment.Exit(Environment.ExitCode);
        }

        private static void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // NavigateToForm polls this flag while it waits, so setting it makes any open
            // navigation close both of its forms and return.
            ProgramControlGlobal.ShutdownFlag = true;
        }
    }
}
