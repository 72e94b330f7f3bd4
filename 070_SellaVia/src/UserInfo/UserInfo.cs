using System;
using System.IO;
using System.Reflection;

namespace SellaVia.UserInfo
{
    /// <summary>Who saved a position, with which program version and options.</summary>
    public class User
    {
        /// <summary>"1.2.3.4 BuildDate 2020-01-31": the program version and build date.</summary>
        public string VersionPositionSaved { get; set; }

        public bool HasPlusTools { get; set; }
    }

    public class UserFactory
    {
        /// <summary>A user record for the running program.</summary>
        public User CreateNewUser()
        {
            Assembly program = Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly();
            DateTime built = File.GetLastWriteTime(program.Location);
            return new User { VersionPositionSaved = $"{program.GetName().Version} BuildDate {built:yyyy-MM-dd}" };
        }
    }

    /// <summary>Facts about the user and the machine for support requests.</summary>
    public static class Info
    {
        /// <summary>The user as registered in the operating system, "DOMAIN\user".</summary>
        public static string UserRegID()
        {
            return Environment.UserDomainName + "\\" + Environment.UserName;
        }

        public static string WindowsVersion()
        {
            return Environment.OSVersion.VersionString + (Environment.Is64BitOperatingSystem ? " (64 bit)" : " (32 bit)");
        }
    }
}
