using System.ComponentModel;
using SellaVia;
using SellaVia.Measurement;
using SOLRITO.Contracts;
using SOLRITO.Project;

namespace SOLRITO.Views
{
    /// <summary>
    /// The view model of the 2D page (Graphic2DPage): the length unit the 2D drawing is measured
    /// in, which the drawing's measurement controller holds, and the transparency of the
    /// reinforcement grid.
    /// </summary>
    public class Graphic2DViewModel : INotifyPropertyChanged
    {
        private readonly IGraphic2DMeasurementController m_measurementController;
        private readonly IReinforcementGridService m_reinforcementGridService;

        public Graphic2DViewModel(IGraphic2DMeasurementController measurementController)
        {
            m_measurementController = measurementController;
            m_reinforcementGridService = ApplicationServices.getSingletonService<IReinforcementGridService>();
            // The controller follows the program's main length unit: the symbol shown follows it.
            var notifying = measurementController as INotifyPropertyChanged;
            if (notifying != null)
                PropertyChangedEventManager.AddHandler(notifying, (sender, e) => OnPropertyChanged("LinearUnitSymbol"), "LinearUnit");
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// The symbol of the drawing's length unit; a symbol of another length unit switches the
        /// drawing to that unit.
        /// </summary>
        public string LinearUnitSymbol
        {
            get { return m_measurementController.LinearUnit.Symbol; }
            set
            {
                foreach (MeasurementUnit<Linear> unit in MeasurementUnit<Linear>.GetUnits())
                {
                    if (unit.Symbol == value)
                        m_measurementController.LinearUnit = unit;
                }
                OnPropertyChanged("LinearUnitSymbol");
            }
        }

        /// <summary>
        /// A new alpha (0 to 255) of the reinforcement grid: kept in the settings, where the page
        /// and the 2D grid read it, and passed to the grid's listeners.
        /// </summary>
        public void OnTransparencyValueChanged(int alpha)
        {
            Setting.SetValue("GraphicOptions", "ReinforcementGridAlpha", alpha.ToString());
            m_reinforcementGridService?.OnTransparencyValueChanged(alpha);
        }

        private void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
