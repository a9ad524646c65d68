using System;
using System.Diagnostics;
using System.IO;
using System.Security;

namespace ZalraRex
{
    /// <summary>
    /// Uses a temp-folder lock file that is scheduled for deletion at reboot to tell the first run
    /// since boot from later ones.
    /// </summary>
    public static class FirstRunAfterBootChecker
    {
        public static bool IsFirstRunAfterBoot()
        {
            //create path to the lock file using the temp path and a unique name to this app
            var file = string.Format("{0}ZalraRex.lock", Path.GetTempPath());

            bool isFirstRun = false;

            if (File.Exists(file))
            {
                new TraceEntry(string.Format("Found lock file \"{0}\" (Program has already been run at least once since boot)", file), TraceLevel.Info, typeof(FirstRunAfterBootChecker).Name);
                isFirstRun = false;
            }
            else
            {
                new TraceEntry(string.Format("Did not find lock file \"{0}\" (Program is running for first time since boot)", file), TraceLevel.Info, typeof(FirstRunAfterBootChecker).Name);

                //if file does not exist, create it
                try
                {
                    // The returned stream is not disposed, so the file stays open until the
                    // process ends or the handle is collected.
                    File.Create(file);
                    new TraceEntry(string.Format("Successfully created lock file \"{0}\"", file), TraceLevel.Info, typeof(FirstRunAfterBootChecker).Name);
                }
                catch (Exception ex)
                {
                    new TraceEntry(string.Format("Could not create lock file \"{0}\" ({1})", file, ex.Message), TraceLevel.Warning, typeof(FirstRunAfterBootChecker).Name);
                }

                //indicate we are the first run of the app since boot                        
                isFirstRun = true;
            }

            //we have to delay the deletion of the file until the next boot so that
            //any later run before a reboot still finds the file
            bool scheduled;
            try { scheduled = NativeMethods.MoveFileEx(file, null, MoveFileFlags.DelayUntilReboot); }
            catch (TypeLoadException) { scheduled = false; } // no MoveFileEx under Mono on Linux
            if (scheduled == false)
                new TraceEntry(string.Format("Could not schedule lock file \"{0}\" for deletion on reboot", file), TraceLevel.Warning, typeof(FirstRunAfterBootChecker).Name);
            else
            {
                new TraceEntry(string.Format("Successfully scheduled lock file \"{0}\" for deletion on reboot", file), TraceLevel.Info, typeof(FirstRunAfterBootChecker).Name);
            }

            return isFirstRun;
        }
    }
}
