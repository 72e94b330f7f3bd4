/*
 * Exposes manual overrides for the slab scale factor and the pre-factor, plus several flags that
 * switch off limit checks, as bindable label/value pairs. Each _Value property reads and writes
 * the model on Position directly, so the model remains the only store of these settings. The
 * _Description properties only return resource text. When the whole model is replaced, one
 * notification with an empty name makes the bindings re-read every property.
 */
namespace SOLRITO.ViewModel
{
    using System.ComponentModel;
    using SOLRITO.ViewModel.Ressource;
    using Pririra.Contracts;
    using SellaVia.Measurement;

    public class AdditionalParametersViewModel : ViewModelBase, SellaVia.Common.IView
    {
        public AdditionalParametersViewModel()
        {
        }
        public string IsScaleFactorManually_Description => GeneralRessource.ScaleFactorManually + " (SIA)";

        public bool IsScaleFactorManually_Value
        {
            get { return this.Position.Geometry.Slab.IsScaleFactorManually; }
            set { this.Position.Geometry.Slab.IsScaleFactorManually = value; }
        }

        public string ScaleFactorManually_Value
        {
            // Format 0.00# shows two or three decimals; for example, 1.2 becomes "1.20" and 0.875
            // stays "0.875".
            get { return this.Position.Geometry.Slab.ScaleFactorManually.ToString("0.00#"); }
            set
            {
                double d;
                // Text that does not parse under the current culture is dropped and the model
                // keeps its old value. A value equal to the stored one is not written again, so
                // the model sees no change.
                if (double.TryParse(value, out d))
                {
                    if (this.Position.Geometry.Slab.ScaleFactorManually != d)
                        this.Position.Geometry.Slab.ScaleFactorManually = d;
                }
            }
        }

        public string IsPreFactorManually_Description => SteelShearHeadRessource.PreFactorManuelly;

        public bool IsPreFactorManually_Value
        {
            get { return this.Position.StealShearHead.IsPreFactorManually; }
            set { this.Position.StealShearHead.IsPreFactorManually = value; }
        }

        public string PreFactorManually_Value
        {
            // Format 0.0## shows one to three decimals; for example, 1.5 gives "1.5" and 1.25
            // gives "1.25".
            get { return this.Position.StealShearHead.PreFactorManually.ToString("0.0##"); }
            set
            {
                double d;
                if (double.TryParse(value, out d))
                {
                    if (this.Position.StealShearHead.PreFactorManually != d)
                        this.Position.StealShearHead.PreFactorManually = d;
                }
            }
        }

        public string IsLimitcPilzIgnored_Description => SteelShearHeadRessource.IgnoreTheLimitCPilz02Dm;

        public bool IsLimitcPilzIgnored_Value
        {
            get { return this.Position.StealShearHead.IsLimitcPilzIgnored; }
            set { this.Position.StealShearHead.IsLimitcPilzIgnored = value; }
        }

        public string IsMaxHIgnored_Description => SteelShearHeadRessource.IgnoreTheLimitMaxHHC80;

        public bool IsMaxHIgnored_Value
        {
            get { return this.Position.StealShearHead.IsMaxHIgnored; }
            set { this.Position.StealShearHead.IsMaxHIgnored = value; }
        }

        public string IsLimitExtentIgnored_Description => SteelShearHeadRessource.IgnoreTheLimitUPilz12Dm;

        public bool IsLimitExtentIgnored_Value
        {
            get { return this.Position.StealShearHead.IsLimitExtentIgnored; }
            set { this.Position.StealShearHead.IsLimitExtentIgnored = value; }
        }

        public string IsMinColumSizeIgnored_Description => SteelShearHeadRessource.IgnoreTheLimitMinColumSize;

        public bool IsMinColumSizeIgnored_Value
        {
            get { return this.Position.StealShearHead.IsMinColumSizeIgnored; }
            set { this.Position.StealShearHead.IsMinColumSizeIgnored = value; }
        }

        public string IsSharedCriticalSectionAllowed_Description => SteelShearHeadRessource.IsSharedCriticalSectionAllowed;

        public bool IsSharedCriticalSectionAllowed_Value
        {
            get { return this.Position.StealShearHead.IsSharedCriticalSectionAllowed; }
            set { this.Position.StealShearHead.IsSharedCriticalSectionAllowed = value; }
        }

        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only a full model swap is handled here, so changes to single flags are not forwarded
            // to the view by this method. An empty property name tells WPF bindings that every
            // property may have changed.
            if (e.PropertyName == "IModel")
            {
                this.OnPropertyChanged(string.Empty);
            }
        }
    }
}
