/*
 * Tests settings profiles, the log writer, exception reports and the registration check, each
 * against its own temporary user data folder. xUnit makes a new instance of the class per test, so
 * the constructor points Environments.UserDataDirectory at a fresh folder and Dispose deletes it.
 * The collection attribute keeps other tests that use this static state from running at the same
 * time. Setting keeps one loaded file and profile at a time: Load picks both, and Save writes the
 * loaded profile back while other profiles in the file remain.
 */
using System;
using System.IO;
using SellaVia;
using SellaVia.Log;
using SellaVia.SoftReg;
using Xunit;

namespace SellaVia.Tests
{
    // Setting, Logger and the registration check share static state: one collection, run in turn.
    [Collection("SellaVia static state")]
    public class SettingAndLogTests : IDisposable
    {
        /// <summary>
        /// A new GUID per instance gives each test a folder no other test uses.
        /// </summary>
        private readonly string m_dir = Path.Combine(Path.GetTempPath(), "SellaViaTests-" + Guid.NewGuid().ToString("N"));

        public SettingAndLogTests()
        {
            Environments.UserDataDirectory = m_dir;
        }

        public void Dispose()
        {
            // Not every test writes a file, so the folder may not exist.
            if (Directory.Exists(m_dir))
                Directory.Delete(m_dir, true);
        }

        [Fact]
        public void SettingsRoundTripThroughTheFileAndKeepOtherProfiles()
        {
            string file = Path.Combine(m_dir, "user", "HDB.cfg");
            // A value saved under profile "Other" must stay invisible to "Default", as the next
            // Load shows.
            Setting.Load(file, "Other");
            Setting.SetValue("Options", "InputArea", "Kept");
            Setting.Save();

            Setting.Load(file, "Default");
            // Default has no value of its own here, so the fallback "TabPages" is returned.
            Assert.Equal("TabPages", Setting.GetValue<string>("Options", "InputArea", "TabPages"));
            Setting.SetValue("MainForm", "FirstDay", "Monday");
            Setting.SetValue("Margins", "Left", "30");
            Setting.SetValue("UserSettings", "ShowDuraInfo", "False");
            Setting.Save();

            Setting.Load(file, "Default");
            // The stored text "Monday" is parsed into the enum type of the default.
            Assert.Equal(DayOfWeek.Monday, Setting.GetValue("MainForm", "FirstDay", DayOfWeek.Sunday));
            Assert.Equal(30, Setting.GetValue<int>("Margins", "Left", 25));
            Assert.False(Setting.GetValue<bool>("UserSettings", "ShowDuraInfo", true));
            // A key never written returns the given default, here null.
            Assert.Null(Setting.GetValue("MainForm", "Left", null));
            Setting.Load(file, "Other");
            // Saving "Default" left the value of "Other" in the file.
            Assert.Equal("Kept", Setting.GetValue<string>("Options", "InputArea", ""));
        }

        [Fact]
        public void UnreadableValuesAndAnEmptyFileNameFallBack()
        {
            // An empty file name makes Save write HDB.cfg directly in the user data folder, as the
            // assert below checks.
            Setting.Load(string.Empty, "Default");
            Setting.SetValue("Margins", "Left", "wide");
            // "wide" is not an int, so the default 25 is returned.
            Assert.Equal(25, Setting.GetValue<int>("Margins", "Left", 25));
            Setting.Save();
            Assert.True(File.Exists(Path.Combine(m_dir, "HDB.cfg")));
        }

        [Fact]
        public void LogWriterAppendsEntriesToTheLogFile()
        {
            // With no log file set, the writer uses HDB.log in the user data folder.
            Logger.LogFile = null;
            LogWriter.Write(ELogType.Error, new InvalidOperationException("first"), "<Position/>");
            LogWriter.Write(ELogType.Bug, new ArgumentException("second"));

            string log = File.ReadAllText(Path.Combine(m_dir, "HDB.log"));
            Assert.Contains("[Error] System.InvalidOperationException: first", log);
            Assert.Contains("<Position/>", log);
            Assert.Contains("[Bug] System.ArgumentException: second", log);
            // The entries are appended, so the first stays before the second.
            Assert.True(log.IndexOf("first") < log.IndexOf("second"));
        }

        [Fact]
        public void ExceptionInfoIsSavedAsXmlWithDataAndInnerException()
        {
            var ex = new InvalidOperationException("outer", new ArgumentException("inner"));
            ex.Data.Add("Position", "<Pos/>");
            string file = Path.Combine(m_dir, "HDB - ExceptionInfo.xml");
            new SellaVia.ExceptionHandling.ExceptionInfo(ex).Save(file);

            var root = System.Xml.Linq.XDocument.Load(file).Root;
            var outer = root.Element("Exception");
            Assert.Equal("System.InvalidOperationException", (string)outer.Attribute("Type"));
            // The Data value is written as text and read back unchanged, markup included.
            Assert.Equal("<Pos/>", (string)outer.Element("Data"));
            // The inner exception is nested as a child element of the outer one.
            Assert.Equal("inner", (string)outer.Element("Exception").Element("Message"));
        }

        [Fact]
        public void RegistrationIsRefusedEvenWithAStoredAnswerAndNothingIsStored()
        {
            Setting.Load(Path.Combine(m_dir, "HDB.cfg"), "Default");
            // No answer is stored yet: the check fails and no term remains.
            IHDSoftReg softReg = SRFactory.SoftReg("BA9", "YOUR_GEN_KEY");
            Assert.False(softReg.CheckFromSettings());
            Assert.Equal(0, softReg.RemainingTerm);

            // A stored answer of the expected shape is still refused.
            Setting.SetValue("Registration", "BA9", "ABCD-1234");
            Assert.False(SRFactory.SoftReg().CheckFromSettings());
            Setting.SetValue("Registration", "BA9", "");

            Setting.Save();
            // The key handed to SRFactory must not be written to the saved settings file.
            Assert.DoesNotContain("YOUR_GEN_KEY", File.ReadAllText(Path.Combine(m_dir, "HDB.cfg")));
        }
    }
}
