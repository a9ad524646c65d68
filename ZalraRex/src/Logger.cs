using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;

namespace ZalraRex
{
    public class Logger
    {

        #region Methods Write

        /// <summary>
        /// Logger Info
        /// </summary>
        /// <param name="filename">Log File Name</param>
        /// <param name="message">Content information</param>
        public static void Write(string filename, string message)
        {
            // This overload adds no extension, so filename must include it.
            PrintFile(filename, GetAppPath(), message);
        }

        /// <summary>
        /// Logger Info and its path is based on the datetime
        /// </summary>
        /// <param name="message">Content information</param>
        public static void Write(string message)
        {
            string Filename;
            // Daily file name, for example a message written on 14 March 2024 goes to
            // 2024-03-14.log.
            Filename = DateTime.Now.ToString("yyyy-MM-dd") + ".log";

            PrintFile(Filename, GetAppPath(), message);
        }

        /// <summary>
        /// Logger Server
        /// </summary>
        /// <param name="filename">Log File Name</param>
        /// <param name="message">Content information</param>
        /// <param name="useDate">
        /// If use date, it will appear like filename2008-08-14.
        /// If not date will be not add into the file name.
        /// </param>
        public static void Write(string filename, string message, bool useDate)
        {
            // The date is appended directly after the name with no separator. For example,
            // "Server" with useDate gives "Server2024-03-14.log".
            PrintFile(filename + (useDate ? DateTime.Now.ToString("yyyy-MM-dd") : "") + ".log", GetAppPath(), message);
        }

        /// <summary>
        /// Logger Info
        /// </summary>
        /// <param name="filename">Log File Name</param>
        /// <param name="path">Path of the log</param>
        /// <param name="message">Content information</param>

        public static void Write(string filename, string path, string message)
        {
            PrintFile(filename, path, message);
        }

        #endregion

        #region ActualMethod

        /// <summary>
        /// Print and store the information into a file.
        /// </summary>
        /// <param name="filename">Log File Name</param>
        /// <param name="path">Path of the log</param>
        /// <param name="message">Content information</param>
        private static void PrintFile(string filename, string path, string message)
        {
            string fullpath;
            // Plain concatenation, so path must end with a separator. Paths from GetAppPath do.
            // Callers of the four-argument Write must supply their own.
            fullpath = path + filename;

            try
            {
                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }

                // Creating the file first is not required for AppendText, which creates it anyway.
                // It only guarantees the file exists before writing.
                if (!File.Exists(fullpath))
                {
                    FileStream file = File.Create(fullpath);
                    file.Close();
                }

                StreamWriter StreamWriter;
                StreamWriter = File.AppendText(fullpath);
                StreamWriter.WriteLine(message);
                StreamWriter.Flush();
                StreamWriter.Close();
            }
            catch (Exception e)
            {
                // Logging failures are reported through a trace entry and never thrown to the
                // caller.
                new TraceEntry("Error logging to file: "+e.Message, TraceLevel.Error, typeof(Logger), "General");
            }

        }

        /// <summary>
        /// Get the location of folder of the exe file
        /// </summary>
        /// <returns></returns>
        private static string GetAppPath()
        {
            string fullpath = String.Empty;

            try
            {
                // A failure here is traced only, and the fallback message names the current
                // directory, which is not used.
                fullpath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + Path.DirectorySeparatorChar;
            }
            catch (Exception e)
            {
                new TraceEntry("Error, Log Path not found: " + e.Message +", Setting path to: " + Directory.GetCurrentDirectory(), TraceLevel.Error, typeof(Logger), "General");
            }

            return fullpath;
        }
        #endregion
    }
}
