/*
 * Marks every HDBPosition as needing an update, whatever version it was saved with; any other
 * StructurePosition is never selected.
 */
namespace SOLRITO.Project.Update
{
    using System;
    using ASFrame.Extensions;
    using SellaVia.Data;
    using SellaVia.Data.Update;

    internal sealed class OutdatedAllPositionSurvey : IOutdatedPositionSurvey
    {
        private readonly Version m_applicationVersion;

        public OutdatedAllPositionSurvey(Version applicationVersion)
        {
            m_applicationVersion = applicationVersion.ThrowIfNull(nameof(applicationVersion));
        }

        bool IOutdatedPositionSurvey.UpdateNecessary(StructurePosition position)
        {
            return position is HDBPosition ? true : false;
        }
    }
}
