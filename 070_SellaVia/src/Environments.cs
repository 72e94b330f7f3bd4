using System;
using System.IO;
using System.Reflection;

namespace SellaVia
{
    /// <summary>Where the program runs (local desktop, Citrix, terminal server) and its user data folder.</summary>
    public static class Environments
    {
        /// <summary>The user's data folder of the program: settings, log and consent files lie here.</summary>
        public static string UserDataDirectory { get; set; } =
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "HDB");

        /// <summary>"Citrix" in an ICA session, "TerminalServer" in a remote desktop session, else "Local".</summary>
        public static string GetTypeOfRuntimeEnvironment()
        {
            string session = Environment.GetEnvironmentVariable("SESSIONNAME") ?? string.Empty;
            if (session.StartsWith("ICA", StringComparison.OrdinalIgnoreCase))
                return "Citrix";
            if (session.StartsWith("RDP", StringComparison.OrdinalIgnoreCase))
                return "TerminalServer";
            return "Local";
        }

        /// <summary>
        /// Copies the database files of the Data folder beside the executable into the user's folder,
        /// each one that is missing there or older than the shipped one.
        /// </summary>
        public static void CopyDatabases(string targetDirectory)
        {
            Assembly entry = Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly();
            string source = Path.Combine(Path.GetDirectoryName(entry.Location), "Data");
            if (!Directory.Exists(source))
                return;
            Directory.CreateDirectory(targetDirectory);
            foreach (string file in Directory.GetFiles(source))
            {
                string target = Path.Combine(targetDirectory, Path.GetFileName(file));
                if (!File.Exists(target) || File.GetLastWriteTimeUtc(target) < File.GetLastWriteTimeUtc(file))
                    File.Copy(file, target, true);
            }
        }
    }
}
