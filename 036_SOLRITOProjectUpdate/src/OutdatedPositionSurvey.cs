/*
 * Decides whether an HDB position is outdated by comparing the version it was saved with against
 * the running application's version. Non-HDB positions are never outdated.
 */
namespace SOLRITO.Project.Update
{
    using ASFrame.Extensions;
    using SellaVia.Data;
    using SellaVia.Data.Update;
    using System;
    using System.Text.RegularExpressions;

    internal sealed class OutdatedPositionSurvey : IOutdatedPositionSurvey
    {
        private readonly Version m_applicationVersion;

        public OutdatedPositionSurvey(Version applicationVersion)
        {
            m_applicationVersion = applicationVersion.ThrowIfNull(nameof(applicationVersion));
        }

        bool IOutdatedPositionSurvey.UpdateNecessary(StructurePosition position)
        {
            return position is HDBPosition ?
                this.UpdateNecessary((HDBPosition)position) : false;
        }

        public bool UpdateNecessary(HDBPosition position)
        {
            // A position without user data has no saved version and always counts as outdated.
            if (position.ThrowIfNull(nameof(position)).User == null)
            {
                return true;
            }

            Version version = null;
            if (position.User.VersionPositionSaved.Contains("BuildDate"))
            {
                version = new Version(
                    Regex.Match(position.User.VersionPositionSaved, @"\d+\.\d+\.\d+\.\d+ BuildDate").Value.Replace(" BuildDate", string.Empty));
            }
            else
            { 
                version = new Version(position.User.VersionPositionSaved);
            }

            return version < m_applicationVersion;
        }
    }
}
