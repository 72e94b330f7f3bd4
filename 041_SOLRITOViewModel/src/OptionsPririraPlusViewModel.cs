/*
 * Exposes the additional Pririra parameters of the plus version: two distances and a maximum
 * lattice girder length in millimetres, and two maximum girder counts, each with a manual-input
 * flag. Everything reads and writes Position.Pririra directly, and the setters raise no
 * notifications. Bindings refresh only when a new model arrives, or through the plus service,
 * whose IsUnlock and IsActive changes re-announce Visibility. In design mode no service is looked
 * up.
 */
using System;
using System.Windows;
using System.ComponentModel;

using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.ViewModel.Ressource;

using SellaVia.Measurement;

namespace SOLRITO.ViewModel
{
    public class OptionsPririraPlusViewModel : ViewModelBase
    {
        /// <summary>
        /// Looked up once in the constructor; stays null in design mode or when the lookup yields
        /// no IPlusService.
        /// </summary>
        IPlusService plusService;

        public OptionsPririraPlusViewModel()
        {
            if (IsDesignMode)
                return;
            
            this.plusService = ApplicationServices.GetInstance().GetService(typeof(IPlusService)) as IPlusService;
            if (plusService != null)
            {
                // Only IsUnlock and IsActive matter here; both re-announce Visibility.
                plusService.PropertyChanged += (s, e) =>
                {
                    switch (e.PropertyName)
                    {
                        case "IsUnlock":
                        case "IsActive":
                            OnPropertyChanged("Visibility");
                            break;
                    }
                };
            }
        }

        #region unit

        /// <summary>
        /// Visible only while the service reports Enabled; reads plusService directly, so the
        /// service must be present.
        /// </summary>
        public Visibility Visibility => plusService.Enabled ? Visibility.Visible : Visibility.Collapsed;

        /// <summary>
        /// Unit suffix added to the length descriptions; all three lengths are in millimetres,
        /// whatever the main unit is.
        /// </summary>
        private string LinearMeasureUnit { get { return string.Format(" [{0}]", Linear.mm.Symbol); } }

        #endregion

        #region AdditionalParameters_Description
        public string AdditionalParameters_Description
        {
            get { return SteelShearHeadRessource.AdditionalParametersPlusVersion; }
        }

        #region DistanceBesideColumn
        public string DistanceBesideColumn_Description
        {
            get { return GeneralRessource.DistanceBesideColumn + LinearMeasureUnit; }
        }
        public string DistanceBesideColumn_Value
        {
            // Shown through GiveRelevantDecimalPlaces; the setter stores any text that parses as a
            // number and ignores the rest, leaving the model value as it was.
            get { return GiveRelevantDecimalPlaces(Position.Pririra.DistanceBesideColumn[Linear.mm]); }
            set
            {
                double vDouble = 0;
                if(Double.TryParse(value, out vDouble))
                {
                    Position.Pririra.DistanceBesideColumn[Linear.mm] = vDouble;
                }
            }
        }
        #endregion DistanceBesideColumn
        #region DistanceToFaceOfColumn
        public string DistanceToFaceOfColumn_Description
        {
            get { return GeneralRessource.DistanceToFaceOfColumn + LinearMeasureUnit; }
        }
        public string DistanceToFaceOfColumn_Value
        {
            get { return GiveRelevantDecimalPlaces(Position.Pririra.DistanceToFaceOfColumn[Linear.mm]); }
            set
            {
                double vDouble = 0;
                if (Double.TryParse(value, out vDouble))
                {
                    Position.Pririra.DistanceToFaceOfColumn[Linear.mm] = vDouble;
                }
            }
        }
        #endregion DistanceToFaceOfColumn
        #region MaxLatticeGirderLength
        public string MaxLatticeGirderLength_Description
        {
            get { return GeneralRessource.MaxLatticegirderLength + LinearMeasureUnit; }
        }
        public string MaxLatticeGirderLength_Value
        {
            get { return GiveRelevantDecimalPlaces(Position.Pririra.MaxLatticeGirderLength[Linear.mm]); }
            set
            {
                double vDouble = 0;
                if (Double.TryParse(value, out vDouble))
                {
                    Position.Pririra.MaxLatticeGirderLength[Linear.mm] = vDouble;
                }
            }
        }
        #endregion
        #region GirdFrontCount
        public string MaxGirdFrontCount_Description
        {
            get { return GeneralRessource.MaxGirderCountFrontColumn; }
        }
        /// <summary>
        /// Flag for entering the front girder count by hand; the count itself is edited through
        /// MaxGirdFrontCount_Value.
        /// </summary>
        public bool MaxGirdFrontCount_IsChecked
        {
            get { return Position.Pririra.IsManualInputMaxGirdFrontCount; }
            set { Position.Pririra.IsManualInputMaxGirdFrontCount = value; }
        }
        public string MaxGirdFrontCount_Value
        {
            get { return Position.Pririra.MaxGirdFrontCount.ToString(); }
            set
            {
                int vInt = 0;
                // Only integer text is accepted; for example, "3.5" fails Int32.TryParse and
                // leaves the count unchanged.
                if (Int32.TryParse(value, out vInt))
                {
                    Position.Pririra.MaxGirdFrontCount = vInt;
                }
            }
        }
        #endregion GirdFrontCount
        #region GirdBesidesCount
        public string MaxGirdBesidesCount_Description
        {
            get { return GeneralRessource.MaxGirderCountBesideColumn; }
        }
        public bool MaxGirdBesidesCount_IsChecked
        {
            get { return Position.Pririra.IsManualInputMaxGirdBesidesCount; }
            set { Position.Pririra.IsManualInputMaxGirdBesidesCount = value; }
        }
        public string MaxGirdBesidesCount_Value
        {
            get { return Position.Pririra.MaxGirdBesidesCount.ToString(); }
            set
            {
                int vInt = 0;
                if (Int32.TryParse(value, out vInt))
                {
                    Position.Pririra.MaxGirdBesidesCount = vInt;
                }
            }
        }
        #endregion GirdBesidesCount
        #endregion AdditionalParameters_Description
        #region Overridable function by child
        /// <summary>
        /// Only a model replacement is handled; other model notifications leave these bindings as
        /// they are.
        /// </summary>
        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // A new model refreshes every binding at once, because all values here read from
            // Position.Pririra.
            if (e.PropertyName == "IModel")
            {
                OnPropertyChanged(string.Empty);
            }
        }
        #endregion Overridable function by child
    }
}
