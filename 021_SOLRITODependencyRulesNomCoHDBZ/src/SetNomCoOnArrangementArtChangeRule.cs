/*
 * For the listed design codes, raises the slab cover to 35 mm when the arrangement type becomes
 * HDBZ and puts the earlier cover back when the type changes away. One field holds the overwritten
 * cover. CanExecute gates Execute, and Execute sets the imported message provider's visibility,
 * which CanExecute reads in turn.
 */
using SOLRITO.Contracts;
using SellaVia.Measurement;
using System.ComponentModel;
using System.ComponentModel.Composition;

namespace SOLRITO.DependencyRules.NomCoHDBZ {
    [DependencyRuleMeta(new[] { "Arrangement.Art", "Slab.co" })]
    internal class SetNomCoOnArrangementArtChangeRule : AbstractDependencyRule {
        // NaN means no overwritten cover is held; any other value is the cover in mm from before
        // it was raised to 35.
        private double m_orginalCo = double.NaN;

        public SetNomCoOnArrangementArtChangeRule() { }

        [Import]
        public SetNomCoOnArrangementArtChangeMessageProvider MessageProvider { get; protected set; }

        public override bool CanExecute(PropertyChangedEventArgs parameter) {
            //Do we have an IPosition or IModel to validate
            if(PositionProvider?.Position?.Common == null) { return false; }

            string designcode = PositionProvider.Position.Common.DesignCode;
            switch(designcode) {
                case "SIA 262:2013":
                case "SIA 262:2013 03":
                case "ETA":
                case "ETAD":
                case "ETAA":
                case "ETANOR":
                case "ETASWE":
                case "ETAFR":
                case "ETAIT":
                case "ETANL":
                case "ETAPL":
                case "ETAES":
                // Because && binds before ||, Arrangement.Art changes pass whenever the design
                // code matches, while Slab.co changes pass only while the message is visible.
                return MessageProvider.IsVisible && string.Equals(parameter.PropertyName, "Slab.co") || string.Equals(parameter.PropertyName, "Arrangement.Art");        
                //Not supported design code() then we dont allow to execute
                default: return false;
            }
        }


        public override void Execute(PropertyChangedEventArgs parameter) {

            switch(parameter.PropertyName) {
                case "Arrangement.Art" :
                    double co = PositionProvider.Position.Geometry.Slab.Co.get_Value(Linear.mm);
                    if(PositionProvider.Position.Arrangement.Art == SOLRITO.Contracts.EnumDictionary.HDBArt.HDBZ) {
                        if(co < 35)                    {
                            // Save before overwriting so a later switch away from HDB-Z can restore
                            // it. Example: 30 mm is saved, then the cover becomes 35 mm.
                            m_orginalCo = PositionProvider.Position.Geometry.Slab.Co.get_Value(Linear.mm);
                            PositionProvider.Position.Geometry.Slab.Co.set_Value(Linear.mm, 35);
                            MessageProvider.IsVisible = true;
                        }
                    } else if(MessageProvider.IsVisible) {
                        // Leaving HDBZ while the message shows restores the saved cover, for
                        // example putting 30 mm back in place of 35 mm.
                        PositionProvider.Position.Geometry.Slab.Co.set_Value(Linear.mm, m_orginalCo);
                        m_orginalCo = double.NaN;
                    }
                    break;
                case "Slab.co":   
                    if(MessageProvider.IsVisible) {
                        // A manual cover edit while the raised value is shown drops the saved
                        // value, so a later switch away from HDBZ keeps the user's cover.
                        m_orginalCo = double.NaN;
                    }
                    break;
            }
            // Visibility follows whether a saved cover remains; after a manual edit or a restore
            // it is NaN and the message hides.
            MessageProvider.IsVisible = !double.IsNaN(m_orginalCo);
        }
        protected override void OnPositionProviderChanged(object sender, PropertyChangedEventArgs e) {
            // The saved cover belongs to the previous position, so it is forgotten and the message
            // is hidden.
            m_orginalCo = double.NaN;
            MessageProvider.IsVisible = false;
        }
    }
}
