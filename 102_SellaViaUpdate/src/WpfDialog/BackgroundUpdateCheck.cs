using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;

namespace SellaVia.Update.WpfDialog
{
    /// <summary>
    /// The update check at the program's start, which must not hold the start up: it reads the update
    /// source in the background and shows the update dialog only when the source offers a version
    /// newer than the running one. The source is a file listing versions, one a line, named by the
    /// setting Update/Source; by default the stand-in UpdateSource.txt beside this assembly.
    /// </summary>
    public class BackgroundUpdateCheck
    {
        public void Start()
        {
            Version running = Assembly.GetEntryAssembly().GetName().Version;
            Task.Run(() => NewerVersion(running)).ContinueWith(check =>
            {
                if (check.Result != null) new UpdateWindow().ShowDialog(running);
            }, TaskScheduler.FromCurrentSynchronizationContext());
        }

        /// <summary>
        /// The newest version the update source offers where it is newer than the running one, else null.
        /// </summary>
        public static Version NewerVersion(Version running)
        {
            string source = Setting.GetValue("Update", "Source", Path.Combine(Path.GetDirectoryName(typeof(BackgroundUpdateCheck).Assembly.Location), "UpdateSource.txt"));
            Version newest = (File.Exists(source) ? File.ReadAllLines(source) : new string[0])
                .Select(line => Version.TryParse(line.Trim(), out Version offered) ? offered : null)
                .Where(offered => offered != null).DefaultIfEmpty(running).Max();
            return newest > running ? newest : null;
        }
    }
}
