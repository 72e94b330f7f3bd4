/*
 * Builds the status bar's unit and design-code context menus and writes the user's pick back to
 * shared services. The constructor fills each menu from the measurement library's unit symbols or
 * from the design-code service. Click handlers match the clicked item's Header text against unit
 * symbols or code names and assign the match to the measurement service or the design-code
 * service. ContextMenuOpening handlers tick the item whose Header equals the matching value on the
 * StatusPageViewModel held as DataContext. Items carry only a string Header, so that text is the
 * only link between an item and the unit or code it stands for.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using SOLRITO.Project;
using SellaVia.Measurement;
using SOLRITO.ViewModel;
using SOLRITO.Windows;
using SOLRITO.Windows.Commands;
using System.Windows.Media.TextFormatting;
using SOLRITO.Contracts;
using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
using SellaVia.Common;

namespace SOLRITO.Windows
{
    /// <summary>
    /// StatusPage.xaml 的互動邏輯
    /// </summary>
    public partial class StatusPage : System.Windows.Controls.UserControl
    {
        /// <summary>
        /// Comes from the IMeasurementService registration through an `as` cast, so it is null when
        /// that service is not an AppMeasureUnit. Every unit Click handler assigns through it
        /// without a check.
        /// </summary>
        protected AppMeasureUnit _locAppMeasureUnit;
        /// <summary>
        /// Resolved by the field initializer, before the constructor body runs. The direct cast
        /// throws InvalidCastException if the registered object is not an IViewController.
        /// </summary>
        private SOLRITO.Contracts.IViewController _viewController = (SOLRITO.Contracts.IViewController)ApplicationServices.GetInstance().GetService(typeof(SOLRITO.Contracts.IViewController));
        /// <summary>
        /// The `as` cast yields null on a type mismatch, and InitDesignCodeContextMenu dereferences
        /// this from the constructor.
        /// </summary>
        private SOLRITO.Contracts.IDesignCodeService _Designcodeservice =
           ApplicationServices.GetInstance().GetService(typeof(SOLRITO.Contracts.IDesignCodeService)) as SOLRITO.Contracts.IDesignCodeService;

        public StatusPage()
        {
            InitializeComponent();

            _locAppMeasureUnit = ApplicationServices.GetInstance().GetService(typeof(IMeasurementService)) as AppMeasureUnit;
            // Each page gets its own view model. The ContextMenuOpening handlers read current
            // values from it and do nothing if DataContext is later replaced by another type.
            this.DataContext = new StatusPageViewModel();

            // Each Init method appends items, so a second call would duplicate entries. Only
            // InitDesignCodeContextMenu guards against that, with its Count check.
            InitMeasureContextMenus();
            InitAsSurfaceContextMenus();
            InitPointloadContextMenu();
            InitPointMomentContextMenu();
            InitDesignCodeContextMenu();
        }

        #region Init ContextMenu

        private void InitMeasureContextMenus()
        {
            // Enumerable.Except has set semantics: it removes these symbols and also collapses any
            // repeated symbol to a single entry.
            List<string> lstExceptSymbols = new List<string>() { "km", "yard", "mi", "nm", "µm" };
            string[] units = MeasurementBase<Linear, MeasurementUnit<Linear>>.GetUnitSymbols().Except(lstExceptSymbols).ToArray();
            
            // The same filtered list feeds both menus, so the main and second linear menus always
            // offer identical items. `i <= GetUpperBound(0)` is the same as `i < Length`, and an
            // empty array adds nothing.
            for (int i = 0; i <= units.GetUpperBound(0); i++)
            {
                System.Windows.Controls.MenuItem cmiMainLinearMeasureUnit = new System.Windows.Controls.MenuItem();
                System.Windows.Controls.MenuItem cmiSecondLinearMeasureUnit = new System.Windows.Controls.MenuItem();

                cmiMainLinearMeasureUnit.Header = units[i];
                cmiSecondLinearMeasureUnit.Header = units[i];
                this.cmsMainLinearMeasureUnit.Items.Add(cmiMainLinearMeasureUnit);
                this.cmsSecondLinearMeasureUnit.Items.Add(cmiSecondLinearMeasureUnit);
            }
        }

        private void InitAsSurfaceContextMenus()
        {
            // A symbol listed here that the library does not return simply removes nothing. A
            // surface symbol absent from this list stays in the menu.
            List<string> lstExceptSymbols = new List<string>() { "km²", "yard²", "mi²", "nm²", "µm²", "ha", "ar", "mile²", "acre²" };
            string[] units = SellaVia.Measurement.MeasurementBase<SellaVia.Measurement.Surface, SellaVia.Measurement.MeasurementUnit<SellaVia.Measurement.Surface>>
                .GetUnitSymbols().Except(lstExceptSymbols).ToArray();
            
            for (int i = 0; i <= units.GetUpperBound(0); i++)
            {
                System.Windows.Controls.MenuItem cmiAsSurfaceMeasureUnit = new System.Windows.Controls.MenuItem();

                cmiAsSurfaceMeasureUnit.Header = units[i];
                this.cmsAsSurfaceMeasureUnit.Items.Add(cmiAsSurfaceMeasureUnit);
            }
        }

        private void InitPointloadContextMenu()
        {
            // No exclusion list here, so every pointload symbol the library returns gets an item.
            string[] units = MeasurementBase<Pointload, MeasurementUnit<Pointload>>.GetUnitSymbols();
            for (int i = 0; i <= units.GetUpperBound(0); i++)
            {
                System.Windows.Controls.MenuItem cmiPointloadUnit = new System.Windows.Controls.MenuItem();

                cmiPointloadUnit.Header = units[i];
                this.cmsPointloadUnit.Items.Add(cmiPointloadUnit);
            }
        }

        private void InitPointMomentContextMenu()
        {
            string[] units = MeasurementBase<PointMoment, MeasurementUnit<PointMoment>>.GetUnitSymbols();
            for (int i = 0; i <= units.GetUpperBound(0); i++)
            {
                var cmiPointMomentUnit = new System.Windows.Controls.MenuItem();

                cmiPointMomentUnit.Header = units[i];
                this.cmsPointMomentUnit.Items.Add(cmiPointMomentUnit);
            }
        }

        private void InitDesignCodeContextMenu()
        {

            // Items are added only while the menu is empty, so a repeated call refreshes only the
            // IsEnabled state below.
            if (this.cmsCurrentDesginCode.Items.Count == 0)
            {
                for (int i = 0; i < _Designcodeservice.AvailableCodes.Count; i++)
                {
                    // Only codes whose Enabled flag is set get an item. The `as` result is
                    // dereferenced directly, so every available code must implement
                    // IHDBDesignCode.
                    if ((_Designcodeservice.AvailableCodes[i] as SOLRITO.Contracts.IHDBDesignCode).Enabled)
                    {
                        System.Windows.Controls.MenuItem cmiDesignCodeUnit = new System.Windows.Controls.MenuItem();

                        // The Header is the code's ToString() text, which
                        // cmsCurrentDesginCode_Click and sbiCurrentDesginCode_ContextMenuOpening
                        // later compare against.
                        cmiDesignCodeUnit.Header = _Designcodeservice.AvailableCodes[i].ToString();
                        this.cmsCurrentDesginCode.Items.Add(cmiDesignCodeUnit);
                    }
                }

            }

            // If the root is missing or not HdbData, the menu keeps whatever IsEnabled state it
            // already had.
            HdbData hdbrootdata = ApplicationServices.getSingletonService<IDataElementService>().Root as HdbData;
            if (hdbrootdata!=null)
            {
                // The menu is disabled when ProgramMode is Interacitve and enabled for any other
                // mode.
                cmsCurrentDesginCode.IsEnabled = !(hdbrootdata.ProgramMode == EnumDictionary.ProgramMode.Interacitve);
            }            
        }



        #endregion


        #region events

        private void cmsMainLinearMeasureUnit_Click(object sender, RoutedEventArgs e)
        {
            // e.Source is the MenuItem the click came from.
            System.Windows.Controls.MenuItem cmsClicked = e.Source as System.Windows.Controls.MenuItem;

            MeasurementUnit<Linear>[] linear = MeasurementUnit<Linear>.GetUnits();
            for (int i = 0; i <= linear.GetUpperBound(0); i++)
            {
                // Header is an object, so this is string.Equals(object), which is true only when
                // Header is a string with the same characters. The loop has no break: if two units
                // shared a symbol, the last one would win.
                if (linear[i].Symbol.Equals(cmsClicked.Header))
                {
                    _locAppMeasureUnit.MainLinearUnit = linear[i];
                }
            }
        }

        private void cmsSecondLinearMeasureUnit_Click(object sender, RoutedEventArgs e)
        {
            System.Windows.Controls.MenuItem cmsClicked = e.Source as System.Windows.Controls.MenuItem;

            MeasurementUnit<Linear>[] linear = MeasurementUnit<Linear>.GetUnits();
            for (int i = 0; i <= linear.GetUpperBound(0); i++)
            {
                if (linear[i].Symbol.Equals(cmsClicked.Header))
                {
                    // The picked unit goes to SlabLinearUnit, while the matching opening handler
                    // ticks against svm.SecondLinearUnit.
                    _locAppMeasureUnit.SlabLinearUnit = linear[i];
                }
            }
        }

        private void cmsPointloadUnit_Click(object sender, RoutedEventArgs e)
        {
            System.Windows.Controls.MenuItem cmsClicked = e.Source as System.Windows.Controls.MenuItem;

            MeasurementUnit<Pointload>[] pointloadUnits = MeasurementUnit<Pointload>.GetUnits();
            for (int i = 0; i <= pointloadUnits.GetUpperBound(0); i++)
            {
                if (pointloadUnits[i].Symbol.Equals(cmsClicked.Header))
                {
                    _locAppMeasureUnit.PointloadUnit = pointloadUnits[i];
                }
            }
        }

        private void cmsPointMomentUnit_Click(object sender, RoutedEventArgs e)
        {
            System.Windows.Controls.MenuItem cmsClicked = e.Source as System.Windows.Controls.MenuItem;

            MeasurementUnit<PointMoment>[] pointMomentUnits = MeasurementUnit<PointMoment>.GetUnits();
            for (int i = 0; i <= pointMomentUnits.GetUpperBound(0); i++)
            {
                if (pointMomentUnits[i].Symbol.Equals(cmsClicked.Header))
                {
                    _locAppMeasureUnit.PointmomentUnit = pointMomentUnits[i];
                }
            }
        }

        /// <summary>
        /// Ticks run before the menu shows and reflect the view model's value at that moment, not
        /// the last click.
        /// </summary>
        private void sbiMainLinearUnit_ContextMenuOpening(object sender, System.Windows.Controls.ContextMenuEventArgs e)
        {
            StatusPageViewModel svm = this.DataContext as StatusPageViewModel;
            if (svm == null)
                return;
            for (int i = 0; i < this.cmsMainLinearMeasureUnit.Items.Count; i++)
            {
                var x = this.cmsMainLinearMeasureUnit.Items[i] as System.Windows.Controls.MenuItem;
                // Header is a string, so the tick appears only when svm.MainLinearUnit is a string
                // with exactly that symbol. Every other item is unticked, which leaves at most one
                // tick while symbols are distinct.
                x.IsChecked = x.Header.Equals(svm.MainLinearUnit);
            }
        }

        private void sbiSecondLinearUnit_ContextMenuOpening(object sender, System.Windows.Controls.ContextMenuEventArgs e)
        {
            StatusPageViewModel svm = this.DataContext as StatusPageViewModel;
            if (svm == null)
                return;
            for (int i = 0; i < this.cmsSecondLinearMeasureUnit.Items.Count; i++)
            {
                var x = this.cmsSecondLinearMeasureUnit.Items[i] as System.Windows.Controls.MenuItem;
                x.IsChecked = x.Header.Equals(svm.SecondLinearUnit);
            }
        }

        private void sbiPointloadUnit_ContextMenuOpening(object sender, System.Windows.Controls.ContextMenuEventArgs e)
        {
            StatusPageViewModel svm = this.DataContext as StatusPageViewModel;
            if (svm == null)
                return; 
            for (int i = 0; i < this.cmsPointloadUnit.Items.Count; i++)
            {
                var x = this.cmsPointloadUnit.Items[i] as System.Windows.Controls.MenuItem;
                x.IsChecked = x.Header.Equals(svm.PointloadUnit);
            }

        }

        private void sbiPointMomentUnit_ContextMenuOpening(object sender, System.Windows.Controls.ContextMenuEventArgs e)
        {
            StatusPageViewModel svm = this.DataContext as StatusPageViewModel;
            if (svm == null)
                return;
            for (int i = 0; i < this.cmsPointMomentUnit.Items.Count; i++)
            {
                var x = this.cmsPointMomentUnit.Items[i] as System.Windows.Controls.MenuItem;
                x.IsChecked = x.Header.Equals(svm.PointMomentUnit);
            }

        }

        private void sbiCurrentDesginCode_ContextMenuOpening(object sender, System.Windows.Controls.ContextMenuEventArgs e)
        {
            StatusPageViewModel svm = this.DataContext as StatusPageViewModel;
            if (svm == null)
                return;

            for (int i = 0; i < this.cmsCurrentDesginCode.Items.Count; i++)
            {
                var x = this.cmsCurrentDesginCode.Items[i] as System.Windows.Controls.MenuItem;
                // Ticks only when svm.DesignCode equals the code's ToString() text used as the
                // Header.
                x.IsChecked = x.Header.Equals(svm.DesignCode);
            }
        }

        /// <summary>
        /// Unlike the unit handlers, this stops at the first code whose ToString() matches the
        /// Header.
        /// </summary>
        private void cmsCurrentDesginCode_Click(object sender, RoutedEventArgs e)
        {

            System.Windows.Controls.MenuItem cmsClicked = e.Source as System.Windows.Controls.MenuItem;

            for (int i=0;i<_Designcodeservice.AvailableCodes.Count;i++)
            {
                if (_Designcodeservice.AvailableCodes[i].ToString().Equals(cmsClicked.Header.ToString()))
                {
                    // The service is switched by ID first, then the same ID is copied onto the
                    // model. The `as HDBPosition` result is dereferenced directly, so Model must
                    // be an HDBPosition here.
                    _Designcodeservice.SetCodeAsString(_Designcodeservice.AvailableCodes[i].ID);
                    (_viewController.Model as HDBPosition).Common.DesignCode = _Designcodeservice.AvailableCodes[i].ID;
                    return;
                }
            }
        }



        private void cmsAsSurfaceMeasureUnit_Click(object sender, RoutedEventArgs e)
        {
            System.Windows.Controls.MenuItem cmsClicked = e.Source as System.Windows.Controls.MenuItem;

            MeasurementUnit<Surface>[] units = MeasurementUnit<Surface>.GetUnits();
            for (int i = 0; i <= units.GetUpperBound(0); i++)
            {
                if (units[i].Symbol.Equals(cmsClicked.Header))
                {
                    // Picks from the full surface unit list, but only symbols that survived the
                    // exclusions in InitAsSurfaceContextMenus can be clicked.
                    _locAppMeasureUnit.AsSurfaceUnit = units[i];
                }
            }
        }

        private void sbiAsSurface_ContextMenuOpening(object sender, ContextMenuEventArgs e)
        {
            StatusPageViewModel svm = this.DataContext as StatusPageViewModel;
            if (svm == null)
                return;
            for (int i = 0; i < this.cmsAsSurfaceMeasureUnit.Items.Count; i++)
            {
                var x = this.cmsAsSurfaceMeasureUnit.Items[i] as System.Windows.Controls.MenuItem;
                // Ticks only when svm.AsSurfaceUnit is a string equal to the item's symbol.
                x.IsChecked = x.Header.Equals(svm.AsSurfaceUnit);
            }
        }

        #endregion

    }

}
