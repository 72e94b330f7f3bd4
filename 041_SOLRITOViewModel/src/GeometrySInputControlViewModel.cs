/*
 * Shows the support and slab geometry of a position in a WPF input view as text in the current
 * main linear unit, along with a localized label and a variable-name wrapper for each quantity.
 * Each *_Value getter reads the measured value from Position.Geometry in MainLinearUnit and
 * formats it with ToString. Each setter parses the text with double.TryParse, stores it in the
 * same unit and raises a change notification; text that does not parse is ignored.
 * OnPropertyChanged maps model property paths such as "Slab.H" onto the matching view properties,
 * and OnMeasurementUnitChanged re-raises the value properties so the view reformats them after a
 * unit switch. The two Z input options are flags on the slab, and each option's setter clears the
 * other flag.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;
using SOLRITO.ViewModel.Ressource;
using SOLRITO.ViewModel;
using SellaVia.Measurement;
using ASFrame.Formula;

namespace SOLRITO.ViewModel
{
    public class GeometrySInputControlViewModel : ViewModelBaseSolritoS,
                                                  IFocusableCommandProvider
    {
        #region Constructors

        /// <summary>
        /// Creates the commands before looking up the focus service. If getService finds no focus
        /// service, FocusService stays null and both focus handlers do nothing, because they check
        /// it for null.
        /// </summary>
        public GeometrySInputControlViewModel()
        {
            GotFocusCommand = new ActionCommand(executeGotFocus);
            LostFocusCommand = new ActionCommand(executeLostFocus);

            FocusService = getService<IFocusService>();
        }
        #endregion

        #region ViewModelBase-Overrides
        /// <summary>
        /// Forces IsEnabled to true while the notifications are raised and restores the previous
        /// value afterwards. A change to any unit other than "MainLinearUnit" only toggles
        /// IsEnabled and raises nothing.
        /// </summary>
        protected override void OnMeasurementUnitChanged(string propertyName)
        {
            bool enabled = IsEnabled;
            IsEnabled = true;

            // Position must be checked because every *_Value getter dereferences
            // Position.Geometry, so reformatting without a model would throw.
            if (string.Equals(propertyName, "MainLinearUnit"))
                // umschalten der Einheit kann nur erfolgen, wenn auch ein Model vorhanden ist
                if (Position != null)
                {
                    firePropertyChanged("MainLinearUnit_Value");
                    firePropertyChanged("Beff_Value");
                    firePropertyChanged("T_Value");
                    firePropertyChanged("H_Value");
                    firePropertyChanged("D_Value");
                    firePropertyChanged("Dy_Value");
                    firePropertyChanged("Co_Value");
                    firePropertyChanged("Cu_Value");
                    firePropertyChanged("Z_Value");
                    firePropertyChanged("IsOptionBlanketZ_Value");
                    firePropertyChanged("IsOptionInputZ_Value");
                }

            IsEnabled = enabled;
        }

        public override void RefreshLanguage()
        {
            firePropertyChanged("Support_Header");
            firePropertyChanged("Slab_Header");
            firePropertyChanged("Sa_Description");
            firePropertyChanged("T_Description");
            firePropertyChanged("Beff_Description");
            firePropertyChanged("H_Description");
            firePropertyChanged("D_Description");
            firePropertyChanged("Dy_Description");
            firePropertyChanged("Co_Description");
            firePropertyChanged("Cu_Description");
            firePropertyChanged("Z_Description");
            firePropertyChanged("IsOptionBlanketZ_Description");
        }

        /// <summary>
        /// Model changes arrive as dotted paths and each path is mapped onto the view properties
        /// that read it. "IModel" means the whole model changed, so all values, the width option,
        /// the Z option flags and the Z description are raised together.
        /// </summary>
        protected override void OnPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                    firePropertyChanged("SlabWidthOption");
                    firePropertyChanged("Beff_Value");
                    firePropertyChanged("H_Value");
                    firePropertyChanged("D_Value");
                    firePropertyChanged("Dy_Value");
                    firePropertyChanged("Dy_IsVisible");
                    firePropertyChanged("Co_Value");
                    firePropertyChanged("Cu_Value");
                    firePropertyChanged("T_Value");
                    firePropertyChanged("Z_Value");
                    firePropertyChanged("IsOptionBlanketZ_Value");
                    firePropertyChanged("IsOptionInputZ_Value");
                    firePropertyChanged("IsOptionBlanketZ_Description");
                    break;

                // The design code selects the text of IsOptionBlanketZ_Description, so a code
                // change must refresh it along with the D and Dy wrappers.
                case "Common.DesignCode":
                    firePropertyChanged("D");
                    firePropertyChanged("Dy");
                    firePropertyChanged("Dy_IsVisible");
                    firePropertyChanged("IsOptionBlanketZ_Description");
                    break;

                // Beff is re-raised along with the option because its wrapper switches between two
                // variable names depending on SlabWidthOption.
                case "Slab.SlabWidthOption":
                    firePropertyChanged("SlabWidthOption");
                    firePropertyChanged("Beff");
                    break;

                case "Slab.Beff":
                    firePropertyChanged("Beff_Value");
                    break;

                case "Slab.H":
                    firePropertyChanged("H_Value");
                    break;

                case "Slab.D":
                    firePropertyChanged("D_Value");
                    break;

                case "Slab.Dy":
                    firePropertyChanged("Dy_Value");
                    break;

                case "Slab.Co":
                    firePropertyChanged("Co_Value");
                    break;

                case "Slab.Cu":
                    firePropertyChanged("Cu_Value");
                    break;

                case "Slab.Z":
                    firePropertyChanged("Z_Value");
                    break;

                case "Slab.InputOptions":
                    firePropertyChanged("IsOptionBlanketZ_Value");
                    firePropertyChanged("IsOptionInputZ_Value");
                    break;

                case "Support.T":
                    firePropertyChanged("T_Value");
                    break;
            }
        }
        #endregion

        #region SA Support

        #region MainLinearUnit_Value

        /// <summary>
        /// Wraps the unit symbol in brackets: for a unit whose symbol is "cm" the result is "[cm]".
        /// </summary>
        public string MainLinearUnit_Value
        {
            get { return string.Format("[{0}]", MainLinearUnit.Symbol); }
        }
        #endregion
        #endregion

        #region Support

        #region Support Header
        public string Support_Header
        {
            get { return Ressource.HDB_SRessource.Support; }
        }
        #endregion
        #region T

        public string T_Description
        {
            get { return Ressource.HDB_SRessource.PointOfSupport; }
        }

        /// <summary>
        /// Looks up the wrapper by its fixed key in VarNameService on each read.
        /// </summary>
        public IVarNameWrapper T
        {
            get { return VarNameService["HDBS.Support.T"]; }
        }
        /// <summary>
        /// The getter and setter both use MainLinearUnit, so the text always shows the value in the
        /// unit currently selected.
        /// </summary>
        public string T_Value
        {
            get
            {
                return Position.Geometry.Support
                    .T.get_Value(MainLinearUnit).ToString();
            }
            // double.TryParse uses the current culture, so the decimal separator follows it: under
            // a culture with a comma separator, "12,5" stores 12.5. Input such as "abc" fails to
            // parse and leaves the model unchanged. A successful write raises H_Value.
            set
            {
                double help = 0;
                if (double.TryParse(value, out help))
                {
                    Position.Geometry.Support
                        .T.set_Value(MainLinearUnit, help);
                    firePropertyChanged("H_Value");
                }
            }
        }
        #endregion

        #endregion

        #region Slab
        #region Slab Header
        public string Slab_Header
        {
            get { return GeometryRessource.Slab; }
        }
        #endregion
        #region FVW
        /// <summary>
        /// Casts Position to IPositionHDBS to reach the slab's width option. The setter raises
        /// nothing itself; when the model reports "Slab.SlabWidthOption", OnPropertyChanged
        /// re-raises this property and Beff.
        /// </summary>
        public ESlabWidthOption SlabWidthOption
        {
            get { return ((IPositionHDBS)Position).Geometry.Slab.SlabWidthOption; }
            set { ((IPositionHDBS)Position).Geometry.Slab.SlabWidthOption = value; }
        }
        #endregion

        #region PanelStrip_Description
        public string PanelStrip_Description
        {
            get { return Ressource.HDB_SRessource.IsPanelStrip; }
        }
        #endregion
        #region EffectiveWidth_Description
        public string EffectiveWidth_Description
        {
            get { return Ressource.HDB_SRessource.IsEffectiveWidth; }
        }
        #endregion
        #region ActualWidth_Description
        public string ActualWidth_Description
        {
            get { return Ressource.HDB_SRessource.IsActualWidth; }
        }
        #endregion
        #region Beff

        public string Beff_Description
        {
            get { return Ressource.HDB_SRessource.SlabWidth; }
        }

        /// <summary>
        /// The ActualWidth option maps to the "HDBS.Slab.B" variable name. Any other option maps to
        /// "HDBS.Slab.Beff".
        /// </summary>
        public IVarNameWrapper Beff
        {
            get
            {
                if (((IPositionHDBS)Position).Geometry.Slab.SlabWidthOption == ESlabWidthOption.ActualWidth)
                    return VarNameService["HDBS.Slab.B"];

                return VarNameService["HDBS.Slab.Beff"];
            }
        }
        public string Beff_Value
        {
            get
            {
                return Position.Geometry.Slab
                    .Beff.get_Value(MainLinearUnit).ToString();
            }
            // Follows the same parse-and-store pattern as T_Value. Only a successfully parsed
            // number is written, and only then is Beff_Value raised.
            set
            {
                double help = 0;
                if (double.TryParse(value, out help))
                {
                    Position.Geometry.Slab
                        .Beff.set_Value(MainLinearUnit, help);
                    firePropertyChanged("Beff_Value");
                }
            }
        }
        #endregion

        #region H

        public string H_Description
        {
            get { return Ressource.GeometryRessource.SlabThickness; }
        }

        public IVarNameWrapper H
        {
            get { return VarNameService["HDBS.Slab.H"]; }
        }
        public string H_Value
        {
            get { return Position.Geometry.Slab.H.get_Value(MainLinearUnit).ToString(); }
            set
            {
                double help = 0;
                if (double.TryParse(value, out help))
                {
                    Position.Geometry.Slab.H.set_Value(MainLinearUnit, help);
                    firePropertyChanged("H_Value");
                }
            }
        }
        #endregion
        #region D

        public string D_Description
        {
            get { return Ressource.HDB_SRessource.EffectiveDepth; }
        }

        public IVarNameWrapper D
        {
            get { return VarNameService["HDBS.Slab.D"]; }
        }
        public string D_Value
        {
            get { return Position.Geometry.Slab.D.get_Value(MainLinearUnit).ToString(); }
            set
            {
                double help = 0;
                if (double.TryParse(value, out help))
                {
                    Position.Geometry.Slab.D.set_Value(MainLinearUnit, help);
                    firePropertyChanged("D_Value");
                }
            }
        }
        #endregion
        #region Dy

        public string Dy_Description
        {
            get { return Ressource.HDB_SRessource.EffectiveDepth; }
        }

        public IVarNameWrapper Dy
        {
            get { return VarNameService["HDBS.Slab.Dy"]; }
        }
        /// <summary>
        /// Always returns false, so the Dy input stays hidden whatever the design code. The
        /// notifications raised for it only make the view read it again.
        /// </summary>
        public bool Dy_IsVisible
        {
            get { return false; }
        }
        public string Dy_Value
        {
            get { return Position.Geometry.Slab.Dy.get_Value(MainLinearUnit).ToString(); }
            set
            {
                double help = 0;
                if (double.TryParse(value, out help))
                {
                    Position.Geometry.Slab.Dy.set_Value(MainLinearUnit, help);
                    firePropertyChanged("Dy_Value");
                }
            }
        }
        #endregion
        #region Co

        public string Co_Description
        {
            get { return Ressource.GeometryRessource.ConcreteCover; }
        }

        public IVarNameWrapper Co
        {
            get { return VarNameService["HDBS.Slab.Co"]; }
        }
        /// <summary>
        /// Co is reached by casting the slab to IBaseSlab; the other slab values are read directly
        /// from Position.Geometry.Slab.
        /// </summary>
        public string Co_Value
        {
            get
            {
                return ((IBaseSlab)Position.Geometry.Slab)
                    .Co.get_Value(MainLinearUnit).ToString();
            }
            set
            {
                double help = 0;
                if (double.TryParse(value, out help))
                {
                    ((IBaseSlab)Position.Geometry.Slab)
                        .Co.set_Value(MainLinearUnit, help);
                    firePropertyChanged("Co_Value");
                }
            }
        }
        #endregion
        #region Cu

        public string Cu_Description
        {
            get { return Ressource.GeometryRessource.ConcreteCover; }
        }

        public IVarNameWrapper Cu
        {
            get { return VarNameService["HDBS.Slab.Cu"]; }
        }
        /// <summary>
        /// Like Co_Value, this reads and writes through the IBaseSlab cast, converting in
        /// MainLinearUnit.
        /// </summary>
        public string Cu_Value
        {
            get
            {
                return ((IBaseSlab)Position.Geometry.Slab).
                    Cu.get_Value(MainLinearUnit).ToString();
            }
            set
            {
                double help = 0;
                if (double.TryParse(value, out help))
                {
                    ((IBaseSlab)Position.Geometry.Slab)
                    .Cu.set_Value(MainLinearUnit, help);
                    firePropertyChanged("Cu_Value");
                }
            }
        }
        #endregion
        #region Z

        public string Z_Description
        {
            get { return Ressource.HDB_SRessource.InnerMomentArm; }
        }

        public IVarNameWrapper Z
        {
            get { return VarNameService["HDBS.Slab.Z"]; }
        }

        /// <summary>
        /// The getter tests bit 0x01 of the slab's InputOptions.
        /// </summary>
        public bool IsOptionBlanketZ_Value
        {
            get
            {
                return ((int)((IPositionHDBS)Position).Geometry.Slab.InputOptions & 0x01) == 0x01;
            }
            // The guard is required because the setter toggles a flag: without it, assigning true
            // twice would switch the option off again. Example: with Input set and Blanket clear,
            // assigning true XORs Blanket on and masks Input off, leaving only Blanket set.
            set
            {
                if (value != IsOptionBlanketZ_Value)
                {
                    SOLRITO.Contracts.HDBS.ISlab slab = ((IPositionHDBS)Position).Geometry.Slab;
                    slab.InputOptions = (slab.InputOptions ^ ESlabInputOption.Blanket) & ~ESlabInputOption.Input;
                    firePropertyChanged("IsOptionBlanketZ_Value");
                }
            }
        }

        /// <summary>
        /// The check uses string.Contains, which is ordinal and case-sensitive. A design code
        /// containing "EC2" or "ETA" shows the Auto text, and any other code shows the literal "0,9
        /// x d".
        /// </summary>
        public string IsOptionBlanketZ_Description
        {
            get
            {
                if (Position.Common.DesignCode.Contains("EC2") ||
                    Position.Common.DesignCode.Contains("ETA"))
                    return Ressource.HDB_SRessource.Auto;
                else
                    return "0,9 x d";
            }
        }

        /// <summary>
        /// This mirrors IsOptionBlanketZ_Value for bit 0x02. Setting it toggles Input and clears
        /// Blanket, so after a change through either setter the other flag is off.
        /// </summary>
        public bool IsOptionInputZ_Value
        {
            get
            {
                return ((int)((IPositionHDBS)Position).Geometry.Slab.InputOptions & 0x02) == 0x02;
            }
            set
            {
                if (value != IsOptionInputZ_Value)
                {
                    SOLRITO.Contracts.HDBS.ISlab slab = ((IPositionHDBS)Position).Geometry.Slab;
                    slab.InputOptions = (slab.InputOptions ^ ESlabInputOption.Input) & ~ESlabInputOption.Blanket;
                    firePropertyChanged("IsOptionInputZ_Value");
                }
            }
        }

        public string Z_Value
        {
            get
            {
                return Position.Geometry.Slab.Z
                    .get_Value(MainLinearUnit).ToString();
            }
            set
            {
                double help = 0;
                if (double.TryParse(value, out help))
                {
                    Position.Geometry.Slab.Z.set_Value(MainLinearUnit, help);
                    firePropertyChanged("Z_Value");
                }
            }
        }
        #endregion
        #endregion

        #region IFocusableCommandProvider

        #region protected properties
        /// <summary>
        /// Falls back to centimetres when no measurement service is available, so the *_Value
        /// properties can still convert values.
        /// </summary>
        protected MeasurementUnit<Linear> MainLinearUnit
        {
            get
            {
                if (MeasurementService != null)
                    return MeasurementService.MainLinearUnit;

                return SellaVia.Measurement.Linear.cm;
            }
        }

        protected IFocusService FocusService { get; set; }
        #endregion

        #region IFocusableCommandProvider Members

        public ICommand GotFocusCommand { get; private set; }
        public ICommand LostFocusCommand { get; private set; }
        #endregion
        /// <summary>
        /// The command parameter's string form is passed as the focus key, with null as the first
        /// argument. A null parameter is ignored.
        /// </summary>
        private void executeGotFocus(object parameter)
        {
            if (parameter != null && FocusService != null)
            {
                FocusService.Focus(null, parameter.ToString());
            }
        }

        private void executeLostFocus(object parameter)
        {
            if (parameter != null && FocusService != null)
            {
                FocusService.UnFocus(null, parameter.ToString());
            }
        }
        #endregion
    }
}
