/*
 * Assembles a ResultUpdateProcess from its parts, choosing between updating only outdated
 * positions or all positions. Create wires a survey into the outdated-position provider, then adds
 * a WPF view controller with a report factory and the runtime-based recalculator. It also adds an
 * applier that compares old and new positions by their product counts.
 */
namespace SOLRITO.Project.Update
{
    using ASFrame.Extensions;
    using SOLRITO.Project.Update.PositionDifference;
    using SellaVia.Data.Update;
    using SellaVia.Data.Update.Wpf.ViewModels.PositionDifference.FlowDocument;
    using System;
    using System.Reflection;

    internal sealed class ResultUpdateProcessFactory
    {
        private readonly Version m_applicationVersion;
        private readonly IServiceProvider m_serviceProvider;

        /// <summary>
        /// Takes the version from the entry assembly. Without an entry assembly it stays null, and
        /// either survey constructor then throws in Create.
        /// </summary>
        public ResultUpdateProcessFactory()
        {
            Assembly entry = Assembly.GetEntryAssembly();
            if (entry != null)
            {
                m_applicationVersion = entry.GetName().Version;
            }
        }

        public ResultUpdateProcessFactory(IServiceProvider serviceProvider)
            : this()
        {
            m_serviceProvider = serviceProvider
                .ThrowIfNull(() => serviceProvider);
        }

        /// <summary>
        /// The recalculator rejects a null provider, so Create needs an instance made with the
        /// service-provider constructor.
        /// </summary>
        public ResultUpdateProcess Create(bool allPositions = false)
        {
            var comparer = new HdbPositionProductComparer();
            IOutdatedPositionSurvey positionSurvey;
            if (!allPositions)
            {
                var oups = new OutdatedPositionSurvey(m_applicationVersion);
                positionSurvey = oups;
            }
            else
            {
                var oups = new OutdatedAllPositionSurvey(m_applicationVersion);
                positionSurvey = oups;
            }
            
            // For all positions, the controller's overview is a single yes/no question.
            var viewController = allPositions ? new WpfViewControllerAllPositions(new ReportFactory()) : new WpfViewController(new ReportFactory());
            var outdatedPositionProvider = new OutdatedPositionProvider(positionSurvey);
            var recalculator = new OutdatedPositionUpdateProgress(m_serviceProvider);
            var applier = new ApplySummaryProgress(viewController, comparer);

            var result = new ResultUpdateProcess(outdatedPositionProvider, positionSurvey, viewController, recalculator, applier);
            return result;
        }
    }
}
