/*
 * Base for result panels that render a calculation outcome into a WPF FlowDocument. The
 * constructor takes the view controller, calculation service and measurement units from the
 * application service locator, and styles both the document and a reusable header paragraph.
 * Refresh reloads the current position from the view controller, then either writes failure text
 * built by a FlowDocumentFormatTextCreator or calls the overridable Refreshing, which derived
 * classes replace with their own output. Helpers format values with unit symbols and describe the
 * slab reinforcement for those overrides.
 */
using System.Windows;
using System.Windows.Documents;
using System.Windows.Media;

using SOLRITO.Contracts.HDBS;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using System.Text;
using SOLRITO.Contracts;
using SellaVia.Measurement;
using SellaVia.Globalization;
using System.Resources;
using ASFrame.Extensions;


namespace SOLRITO.ViewModel.InfoArea.SpecificResults
{
    internal class SpecificResultsBase : ISpecificResults, IRefresh
    {
        #region fields
        protected FlowDocument resultFlowDocument;
        protected IViewController viewController;
        protected AppMeasureUnit m_measurementService;
        protected HDBPosition position;
        protected Paragraph paraHeader;
        protected ICalculationService calculation;
        #endregion fields

        public SpecificResultsBase(FlowDocument resultFlowDocument)
        {
            viewController = (IViewController)ApplicationServices.GetInstance().GetService(typeof(IViewController));

            calculation = ApplicationServices.GetInstance().GetService<ICalculationService>();
            m_measurementService = ApplicationServices.GetInstance().GetService<AppMeasureUnit>();

            this.resultFlowDocument = resultFlowDocument;
            paraHeader = new Paragraph();
            paraHeader.FontSize = 12;
            paraHeader.FontFamily = new FontFamily("Arial");
            paraHeader.Foreground = Brushes.Blue;

            resultFlowDocument.FontSize = 12;
            resultFlowDocument.FontFamily = new FontFamily("Arial");
            resultFlowDocument.Foreground = Brushes.Blue;
        }

        /// <summary>
        /// Leaves every field null, so Refresh and the helpers can only be used after a derived
        /// class fills them.
        /// </summary>
        protected SpecificResultsBase() { }

        #region methods
        /// <summary>
        /// Joins the value, formatted with the pattern the measurement service gives for the unit,
        /// and the unit symbol with one space; a value rendered as 12.5 with symbol cm gives "12.5
        /// cm".
        /// </summary>
        protected string GetFormatValueString(double value, MeasurementUnit unit)
        {
            return string.Format("{0} {1}", value.ToString(m_measurementService.Format(unit)), unit.Symbol);
        }

        /// <summary>
        /// Méthode d'actualisation d'un soertie des résultats
        /// </summary>
        public virtual void Refresh()
        {
            // A model that is not a HDBPosition gives null here, and the failure branch below
            // reads position without a check.
            position = viewController.Model as HDBPosition;
            // Clearing first keeps text from an earlier refresh out of the header paragraph.
            paraHeader.Inlines.Clear();
           
            // On failure only the error blocks are appended, and Refreshing is skipped.
            if (!calculation.Status.OK)
            {
                FlowDocumentFormatTextCreator fdc = new FlowDocumentFormatTextCreator("Blue");
                fdc.InitFlowDocument();
                if (position.IsHDBS)
                {
                    fdc.WriteFLine(Ressource.ResultRessource.ProofOfShearResistanceNotRealised, "Red", true);
                    IPositionHDBS hdbspos = position as IPositionHDBS;
                    // The hint is written unless Da is NaN and InputOptions has both bit 1 and bit
                    // 4 set.
                    if (!double.IsNaN(hdbspos.AnchorConfig.Da.get_Value(Linear.mm))
                        || ((int)hdbspos.AnchorConfig.InputOptions & 1) != 1
                        || ((int)hdbspos.AnchorConfig.InputOptions & 4) != 4)
                    {
                        fdc.WriteFLine(Ressource.ResultRessource.WithAllTheAnchorOptionsToAutoCouldPossibly, "Blue", false);
                    }
                }
                else
                {
                    fdc.WriteFLine(Ressource.ResultRessource.ProofOfPunchingShearResistanceNotRealised, "Red", true);
                    // Non-HDBS positions let derived classes add their own error lines through
                    // this hook, which is empty here.
                    RefreshErrorMessages(fdc);
                }
                fdc.ExitFlowDocument();
                
                Block[] errorBlocs = fdc.Blocks;
                // Copies the creator's blocks into the result document in their order.
                for (int i = 0; i <= errorBlocs.GetUpperBound(0); i++)
                    resultFlowDocument.Blocks.Add(errorBlocs[i]);
                return;
            }

            // Resets the header style before a derived class writes into it.
            paraHeader.Foreground = Brushes.Blue;
            paraHeader.FontWeight = FontWeights.Normal;

            Refreshing();
        }

        /// <summary>
        /// Default output for panels without their own results: a bold red note appended as a
        /// separate paragraph.
        /// </summary>
        public virtual void Refreshing()
        {
            // Ausgabe Berechnung noch nicht Ergebnisse
            Paragraph paraSubHeader = new Paragraph();
            paraSubHeader.FontSize = 12;
            paraSubHeader.FontFamily = new FontFamily("Arial");
            paraSubHeader.Foreground = Brushes.Red;
            paraSubHeader.FontWeight = FontWeights.Bold;
            paraSubHeader.Inlines.Add(new Run(Ressource.ResultRessource.TheCalculationOrShortResultsIsNotYetImplemented));
            resultFlowDocument.Blocks.Add(paraSubHeader);
        }


        public virtual void RefreshErrorMessages(FlowDocumentFormatTextCreator fd)
        {
            
        }

        /// <summary>
        /// Adds an empty line, then the reinforcement text, which may itself be empty for an
        /// unhandled input option.
        /// </summary>
        protected void AddReinforcement(StringBuilder sb)
        {
            sb.AppendLine();
            sb.AppendLine(GetReinforcement());
        }

        private string GetReinforcement()
        {
            // Relies on position having been set by Refresh.
            var slab = position.Geometry.Slab;

            double dm=slab.dm.get_Value(Linear.cm);
            double dnet = slab.dm.get_Value(Linear.cm);
            // The SIA 262 variants take the y-direction depth from DmY; every other code keeps dm
            // for both directions, so under SIA 262 the Ratio case gives asy as RohY times DmY in
            // cm.
            switch (position.Common.DesignCode)
            {
                case "SIA 262": case "SIA 262 03": case "SIA 262:2013": case "SIA 262:2013 03":
                    dnet = slab.DmY.get_Value(Linear.cm); break;

                default:
                dnet = slab.dm.get_Value(Linear.cm); break;
            }

            // Area reads the stored areas directly; Ratio and BarDistanceAndDiameter multiply each
            // ratio by the depth in cm, so a ratio of 0.5 and a dm of 20 give asx = 10.0.
            switch (position.Geometry.Slab.ReinforcementInputOptionIndex)
            {
                case EInputOptionsReinforcement.Area:
                    return string.Format("asx = {0:0.0} cm²/m | asy = {1:0.0} cm²/m",
                        ((reinfArea)slab.RhoProvider).get_asX(Surface.cm2),
                        ((reinfArea)slab.RhoProvider).get_asY(Surface.cm2));
                case EInputOptionsReinforcement.Ratio:
                    return string.Format("asx = {0:0.0} cm²/m | asy = {1:0.0} cm²/m",
                        slab.RhoProvider.GetRohX() * dm, slab.RhoProvider.GetRohY() * dnet);
                case EInputOptionsReinforcement.BarDistanceAndDiameter:
                    return string.Format("asx = {0:0.0} cm²/m | asy = {1:0.0} cm²/m",
                        slab.RhoProvider.GetRohX() * dm, slab.RhoProvider.GetRohY() * dnet);

                default:
                    return string.Empty;
            }
        }


        #endregion methods

        #region Properties
        protected string Steelshearhead_Description
        {
            get
            {
                // Europilz arrangements get a fixed type name; every other arrangement takes its text
                // from the resources.
                if (position.Arrangement.Art == HDBArt.Europilz) return "Europilz type";
                else return Ressource.SteelShearHeadRessource.DALNONOSteelshearheadType;
            }
        }
        #endregion
    }
}
