using System;
using System.Drawing;
using System.Windows;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Extended;
using SOLRITO.Options.View;
using SOLRITO.Options.ViewModel;

namespace SOLRITO.Options.Services
{
    /// <summary>
    /// The program's options with their defaults. Callers read them; a change goes through SetValue
    /// (the project file's options, the options dialog), is announced as "&lt;option path&gt;.Value"
    /// and kept in the program's settings for the next session. The 3D colours and the progress bar
    /// margin are WPF values, so their nodes are made on first use.
    /// </summary>
    public class OptionsService : OptionGroup, IOptionsService
    {
        private IOptions3D m_options3D;
        private IOptionsUtilizationProgressBar m_optionsUtilizationProgressBar;

        public OptionsService() : base("Options")
        {
            Create(nameof(IsSearchForProgramUpdates), true);
            Create(nameof(AllowDependencySettings), true);
            Create(nameof(CreatePositions), ECreatePositionsWith.NEW);
            Create(nameof(SetMeasurementsOnDesignCodeChange), true);
            Create(nameof(ProgramStartType), Contracts.EnumDictionary.ProgramStartType.STANDARD);
            Create(nameof(AlternativeDefaultPrinter), string.Empty);
            Create(nameof(PrintexportAllowedWhenHighDPI), false);
            Options2D = Attach(nameof(Options2D), new Options2DGroup());
            OptionsCalculation = Attach(nameof(OptionsCalculation), new OptionCalculationGroup());
            OptionsPririra = Attach(nameof(OptionsPririra), new OptionsPririraGroup());
        }

        public IOption<bool> IsSearchForProgramUpdates => Get<bool>(nameof(IsSearchForProgramUpdates));
        public IOption<bool> AllowDependencySettings => Get<bool>(nameof(AllowDependencySettings));
        public IOption<ECreatePositionsWith> CreatePositions => Get<ECreatePositionsWith>(nameof(CreatePositions));
        public IOption<bool> SetMeasurementsOnDesignCodeChange => Get<bool>(nameof(SetMeasurementsOnDesignCodeChange));
        public IOption<ProgramStartType> ProgramStartType => Get<ProgramStartType>(nameof(ProgramStartType));
        public IOption<string> AlternativeDefaultPrinter => Get<string>(nameof(AlternativeDefaultPrinter));
        public IOption<bool> PrintexportAllowedWhenHighDPI => Get<bool>(nameof(PrintexportAllowedWhenHighDPI));
        public IOptions2D Options2D { get; }
        public IOptionCalculation OptionsCalculation { get; }
        public IOptionsPririra OptionsPririra { get; }

        public IOptions3D Options3D => m_options3D ?? (m_options3D = Attach(nameof(Options3D), new Options3DGroup()));

        public IOptionsUtilizationProgressBar OptionsUtilizationProgressBar =>
            m_optionsUtilizationProgressBar ?? (m_optionsUtilizationProgressBar = Attach(nameof(OptionsUtilizationProgressBar), new OptionsUtilizationProgressBarGroup()));

        /// <summary>
        /// Sets an option of this service; an option of another kind is refused.
        /// </summary>
        public void SetValue<T>(IOption<T> option, T value)
        {
            var own = option as Option<T>;
            if (own == null) throw new ArgumentException("The option is not one of the options service.", nameof(option));
            own.Value = value;
        }

        /// <summary>
        /// Shows the options dialog on its view model; on OK the edited values are set.
        /// </summary>
        public void ShowDialog()
        {
            var viewModel = new OptionsViewModel(this);
            var window = new OptionsWindow { DataContext = viewModel, Owner = Application.Current?.MainWindow };
            if (window.ShowDialog() == true) {
                SetValue(IsSearchForProgramUpdates, viewModel.IsSearchForProgramUpdates);
                SetValue(AllowDependencySettings, viewModel.AllowDependencySettings_Value);
                SetValue(CreatePositions, viewModel.CreatePositionWithApplyButton_Value ? ECreatePositionsWith.OK : ECreatePositionsWith.NEW);
                SetValue(SetMeasurementsOnDesignCodeChange, viewModel.SetMeasurementsOnDesignCodeChange_Value);
                SetValue(ProgramStartType, viewModel.ProgramStart_LastSetting_IsChecked ? Contracts.EnumDictionary.ProgramStartType.LASTSETTINGS
                    : viewModel.ProgramStart_UserDefined_IsChecked ? Contracts.EnumDictionary.ProgramStartType.USER_DEFINED : Contracts.EnumDictionary.ProgramStartType.STANDARD);
                SetValue(OptionsCalculation.LimitZoneC1_0d, viewModel.IsRegionCLimited1_0d);
                SetValue(OptionsCalculation.CalculationMinimumBarlengthsAccordingBooklet600, viewModel.IsCalculationMinimumBarlengthsAccordingBooklet600);
                SetValue(OptionsPririra.IfPrefabricatedSlabIsToSelectHDBAllowed, viewModel.IfPrefabricatedSlabIsToSelectHDBAllowed);
                SetValue(OptionsPririra.MaxLatticeGirderLength, (double)viewModel.MaxLatticeGirderLength_Value);
            }
        }

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
        }

        public void Dispose()
        {
        }

        private class OptionCalculationGroup : OptionGroup, IOptionCalculation
        {
            public OptionCalculationGroup() : base("OptionsCalculation")
            {
                // Files older than 11.41.0.0 and newer files without program options are read with
                // the limit, so it is the default.
                Create(nameof(LimitZoneC1_0d), true);
                Create(nameof(CalculationMinimumBarlengthsAccordingBooklet600), false);
            }

            public IOption<bool> LimitZoneC1_0d => Get<bool>(nameof(LimitZoneC1_0d));
            public IOption<bool> CalculationMinimumBarlengthsAccordingBooklet600 => Get<bool>(nameof(CalculationMinimumBarlengthsAccordingBooklet600));
        }

        /// <summary>
        /// Lengths in cm: the dialog offers 400 to the selectable maximum in steps of 200.
        /// </summary>
        private class OptionsPririraGroup : OptionGroup, IOptionsPririra
        {
            public OptionsPririraGroup() : base("OptionsPririra")
            {
                Create(nameof(DistanceBesideColumn), 0.0);
                Create(nameof(DistanceToFaceOfColumn), 0.0);
                Create(nameof(MaxLatticeGirderLength), 1200.0);
                Create(nameof(MaxSelectableLatticeGirderLength), 1200.0);
                Create(nameof(IfPrefabricatedSlabIsToSelectHDBAllowed), false);
                Create(nameof(IsGradingOfGirdersAllowed), false);
            }

            public IOption<double> DistanceBesideColumn => Get<double>(nameof(DistanceBesideColumn));
            public IOption<double> DistanceToFaceOfColumn => Get<double>(nameof(DistanceToFaceOfColumn));
            public IOption<double> MaxLatticeGirderLength => Get<double>(nameof(MaxLatticeGirderLength));
            public IOption<double> MaxSelectableLatticeGirderLength => Get<double>(nameof(MaxSelectableLatticeGirderLength));
            public IOption<bool> IfPrefabricatedSlabIsToSelectHDBAllowed => Get<bool>(nameof(IfPrefabricatedSlabIsToSelectHDBAllowed));
            public IOption<bool> IsGradingOfGirdersAllowed => Get<bool>(nameof(IsGradingOfGirdersAllowed));
        }

        private class Options2DGroup : OptionGroup, IOptions2D
        {
            public Options2DGroup() : base("Options2D")
            {
                Create(nameof(SlabColorOption), Color.LightGray);
                Create(nameof(ColumnColorOption), Color.Gray);
                Create(nameof(StudRailBarColorOption), Color.Red);
                Create(nameof(StudRailAnchorColorOption), Color.DarkRed);
                Create(nameof(SteelShearHeadColorOption), Color.Blue);
                Create(nameof(DimensionLineColorOption), Color.Black);
                Create(nameof(BackgroundColorOption), Color.White);
                Create(nameof(LatticeGirdersFDBIIColorOption), Color.Green);
            }

            public IOption<Color> SlabColorOption => Get<Color>(nameof(SlabColorOption));
            public IOption<Color> ColumnColorOption => Get<Color>(nameof(ColumnColorOption));
            public IOption<Color> StudRailBarColorOption => Get<Color>(nameof(StudRailBarColorOption));
            public IOption<Color> StudRailAnchorColorOption => Get<Color>(nameof(StudRailAnchorColorOption));
            public IOption<Color> SteelShearHeadColorOption => Get<Color>(nameof(SteelShearHeadColorOption));
            public IOption<Color> DimensionLineColorOption => Get<Color>(nameof(DimensionLineColorOption));
            public IOption<Color> BackgroundColorOption => Get<Color>(nameof(BackgroundColorOption));
            public IOption<Color> LatticeGirdersFDBIIColorOption => Get<Color>(nameof(LatticeGirdersFDBIIColorOption));
        }

        /// <summary>
        /// The colours of IOptions2D as WPF colours.
        /// </summary>
        private class Options3DGroup : OptionGroup, IOptions3D
        {
            public Options3DGroup() : base("Options3D")
            {
                Create(nameof(SlabColorOption), System.Windows.Media.Colors.LightGray);
                Create(nameof(ColumnColorOption), System.Windows.Media.Colors.Gray);
                Create(nameof(StudRailBarColorOption), System.Windows.Media.Colors.Red);
                Create(nameof(StudRailAnchorColorOption), System.Windows.Media.Colors.DarkRed);
                Create(nameof(SteelShearHeadColorOption), System.Windows.Media.Colors.Blue);
                Create(nameof(BackgroundColorOption), System.Windows.Media.Colors.White);
                Create(nameof(LatticeGirdersFDBIIColorOption), System.Windows.Media.Colors.Green);
                Create(nameof(RendererType), 0);
                Create(nameof(AskForDirect3DLevel9_3), true);
            }

            public IOption<System.Windows.Media.Color> SlabColorOption => Get<System.Windows.Media.Color>(nameof(SlabColorOption));
            public IOption<System.Windows.Media.Color> ColumnColorOption => Get<System.Windows.Media.Color>(nameof(ColumnColorOption));
            public IOption<System.Windows.Media.Color> StudRailBarColorOption => Get<System.Windows.Media.Color>(nameof(StudRailBarColorOption));
            public IOption<System.Windows.Media.Color> StudRailAnchorColorOption => Get<System.Windows.Media.Color>(nameof(StudRailAnchorColorOption));
            public IOption<System.Windows.Media.Color> SteelShearHeadColorOption => Get<System.Windows.Media.Color>(nameof(SteelShearHeadColorOption));
            public IOption<System.Windows.Media.Color> BackgroundColorOption => Get<System.Windows.Media.Color>(nameof(BackgroundColorOption));
            public IOption<System.Windows.Media.Color> LatticeGirdersFDBIIColorOption => Get<System.Windows.Media.Color>(nameof(LatticeGirdersFDBIIColorOption));
            public IOption<int> RendererType => Get<int>(nameof(RendererType));
            public IOption<bool> AskForDirect3DLevel9_3 => Get<bool>(nameof(AskForDirect3DLevel9_3));
        }

        private class OptionsUtilizationProgressBarGroup : OptionGroup, IOptionsUtilizationProgressBar
        {
            public OptionsUtilizationProgressBarGroup() : base("OptionsUtilizationProgressBar")
            {
                Create(nameof(WidthOption), 100f);
                Create(nameof(HeightOption), 16f);
                Create(nameof(Rotation90Option), false);
                Create(nameof(MarginOption), new Thickness(0));
            }

            public IOption<float> WidthOption => Get<float>(nameof(WidthOption));
            public IOption<float> HeightOption => Get<float>(nameof(HeightOption));
            public IOption<bool> Rotation90Option => Get<bool>(nameof(Rotation90Option));
            public IOption<Thickness> MarginOption => Get<Thickness>(nameof(MarginOption));
        }
    }
}
