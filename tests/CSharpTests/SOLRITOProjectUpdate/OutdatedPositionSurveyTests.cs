using System;
using SOLRITO.Project;
using SellaVia.Data.Update;
using SellaVia.UserInfo;
using Xunit;

namespace SOLRITO.Project.Update.Tests
{
    public class OutdatedPositionSurveyTests
    {
        private static bool UpdateNecessary(string versionSaved)
        {
            // throwOnError true makes a missing type fail the test at once instead of yielding
            // null.
            var surveyType = Type.GetType("SOLRITO.Project.Update.OutdatedPositionSurvey, SOLRITOProjectUpdate", true);
            var survey = (IOutdatedPositionSurvey)Activator.CreateInstance(surveyType, new Version(2, 1, 0, 0));
            var position = new HDBPosition { User = versionSaved == null ? null : new User { VersionPositionSaved = versionSaved } };
            return survey.UpdateNecessary(position);
        }

        [Fact]
        public void OnlyPositionsSavedByAnOlderVersionAreOutdated()
        {
            Assert.True(UpdateNecessary("2.0.9.0 BuildDate 2019-05-02"));
            Assert.False(UpdateNecessary("2.1.0.0 BuildDate 2020-01-31"));
            // A newer saved version is not outdated either, and the text after the version number
            // does not matter.
            Assert.False(UpdateNecessary("2.1.0.1"));
            // A position without User data has no saved version and is treated as outdated.
            Assert.True(UpdateNecessary(null));
        }

        [Fact]
        public void AnUnreadableVersionStopsTheSurvey()
        {
            Assert.Throws<ArgumentException>(() => UpdateNecessary("two"));
        }
    }
}
