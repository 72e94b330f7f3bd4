using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;

namespace SellaVia.Log
{
    /// <summary>Kinds of log entries.</summary>
    public enum ELogType
    {
        Bug,
        Error,
        Critical
    }

    /// <summary>The program's log file, HDB.log in the user data folder; the Log dialog shows it.</summary>
    public static class Logger
    {
        private static readonly object s_lock = new object();
        private static string s_logFile;

        /// <summary>Full path of the log file.</summary>
        public static string LogFile
        {
            get { return s_logFile ?? Path.Combine(Environments.UserDataDirectory, "HDB.log"); }
            set { s_logFile = value; }
        }

        /// <summary>The calling thread's current stack, one "Type.Method" per line, without the logging frames.</summary>
        public static string CurrentStackCustomizedLog()
        {
            var lines = new StackTrace(1, false).GetFrames()
                .Select(f => f.GetMethod())
                .Where(m => m != null && m.DeclaringType != null && m.DeclaringType.Namespace != typeof(Logger).Namespace)
                .Select(m => m.DeclaringType.FullName + "." + m.Name);
            return string.Join(Environment.NewLine, lines);
        }

        /// <summary>Appends one entry; a log that cannot be written never stops the program.</summary>
        internal static void Append(string entry)
        {
            lock (s_lock)
            {
                try
                {
                    string file = LogFile;
                    Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(file)));
                    File.AppendAllText(file, entry, Encoding.UTF8);
                }
                catch (IOException)
                {
                }
                catch (UnauthorizedAccessException)
                {
                }
            }
        }
    }

    /// <summary>Writes exceptions with their type, optional data (e.g. the position's XML) into the log file.</summary>
    public static class LogWriter
    {
        public static void Write(ELogType type, Exception exception, string data = null)
        {
            var entry = new StringBuilder();
            entry.AppendLine($"{DateTime.Now:yyyy-MM-dd HH:mm:ss} [{type}] {exception?.GetType().FullName}: {exception?.Message}");
            if (exception?.StackTrace != null)
                entry.AppendLine(exception.StackTrace);
            for (Exception inner = exception?.InnerException; inner != null; inner = inner.InnerException)
                entry.AppendLine($"  Inner {inner.GetType().FullName}: {inner.Message}");
            if (!string.IsNullOrEmpty(data))
                entry.AppendLine(data);
            entry.AppendLine();
            Logger.Append(entry.ToString());
        }
    }
}
