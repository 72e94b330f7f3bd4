/*
 * Checks that the background update check reads offered versions from the file named by the Update
 * Source setting and reports the highest only when it exceeds the running version.
 */
using System;
using System.IO;
using SellaVia.Update.WpfDialog;
using Xunit;

namespace SellaVia.Update.Tests
{
    public class BackgroundUpdateCheckTests
    {
        [Fact]
        public void TheCheckTellsOfTheNewestOfferedVersionOnlyWhereItIsNewerThanTheRunningOne()
        {
            Version running = typeof(BackgroundUpdateCheck).Assembly.GetName().Version;
            string source = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".txt");
            Setting.SetValue("Update", "Source", source);

            File.WriteAllLines(source, new[] { "# offered", "11.40.0.0", "11.42.0.0", "11.41.1.0" });
            Version newer = BackgroundUpdateCheck.NewerVersion(running);
            File.WriteAllLines(source, new[] { "11.40.0.0", running.ToString() });
            Version none = BackgroundUpdateCheck.NewerVersion(running);
            Setting.SetValue("Update", "Source", null);

            Assert.Equal(new Version(11, 42, 0, 0), newer);
            Assert.Null(none);
        }
    }
}
