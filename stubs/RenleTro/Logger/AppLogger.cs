// Stand-in for the maker's RenleTro.Logger library (not served by any registry): a process-wide list of
// loggers, each writing the messages at or above its own level.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;

namespace RenleTro.Logger
{
    public enum LogLevel
    {
        Debug = 0,
        Status = 1,
        Error = 2,
        ERR = Error,
        Exc = 3,
        Faulted = 4,
        Critical = 5
    }

    public abstract class LoggerBase
    {
        protected LoggerBase(LogLevel level) { Level = level; }

        public LogLevel Level { get; set; }

        public abstract void Write(LogLevel level, string message);
    }

    /// <summary>Writes to the debug/trace listeners of the process.</summary>
    public class DebugLogger : LoggerBase
    {
        public DebugLogger(LogLevel level) : base(level) { }

        public override void Write(LogLevel level, string message) => Trace.WriteLine(message, level.ToString());
    }

    /// <summary>Appends to a log file named after the process, in the user's local application data.</summary>
    public class FileLogger : LoggerBase
    {
        private static readonly object FileLock = new object();

        public FileLogger(LogLevel level) : this(level, Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "RenleTro", "Logs",
            Process.GetCurrentProcess().ProcessName + ".log")) { }

        public FileLogger(LogLevel level, string path) : base(level) { FilePath = path; }

        public string FilePath { get; }

        public override void Write(LogLevel level, string message)
        {
            lock (FileLock)
            {
                Directory.CreateDirectory(Path.GetDirectoryName(FilePath));
                File.AppendAllText(FilePath, $"{DateTime.Now:yyyy-MM-dd HH:mm:ss.fff} [{level}] {message}{Environment.NewLine}");
            }
        }
    }

    public static class AppLogger
    {
        private static readonly List<LoggerBase> Loggers = new List<LoggerBase>();

        public static void Clear() { lock (Loggers) Loggers.Clear(); }

        public static void Add(LoggerBase logger) { lock (Loggers) Loggers.Add(logger); }

        /// <summary>Writes to each logger whose level the message reaches.</summary>
        public static void LogMsg(LogLevel level, string format, params object[] args) => Log(level, false, format, args);

        /// <summary>Writes to every logger, whatever its level.</summary>
        public static void LogMsgUncond(LogLevel level, string format, params object[] args) => Log(level, true, format, args);

        private static void Log(LogLevel level, bool always, string format, object[] args)
        {
            string message = args == null || args.Length == 0 ? format : string.Format(format, args);
            LoggerBase[] loggers;
            lock (Loggers) loggers = Loggers.ToArray();
            foreach (LoggerBase logger in loggers)
            {
                if (always || level >= logger.Level)
                {
                    try { logger.Write(level, message); } catch (IOException) { }
                }
            }
        }
    }
}
