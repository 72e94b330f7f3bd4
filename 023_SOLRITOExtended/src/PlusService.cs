using System.Collections.Generic;
using System.ComponentModel;

using SOLRITO.Contracts;

namespace SOLRITO.Extended
{
    /// <summary>
    /// The PLUS extended options behind the password unlock. This program knows no PLUS password:
    /// every password is refused, PLUS stays locked, Enabled stays false and every option keeps
    /// its default, which is what the callers use without PLUS.
    /// </summary>
    [Service]
    public class PlusService : IPlusService
    {
        /// <summary>
        /// The divisors of the moments per SIA 262 case 1 to 10, as the kernel takes them without
        /// PLUS.
        /// </summary>
        private static readonly double[,] s_momentPairDefaults = { { 8, 8 }, { 4, 8 }, { 8, 4 }, { 2, 2 }, { 8, 8 }, { 4, 8 }, { 2, 2 }, { 6, 6 }, { 4, 8 }, { 8, 8 } };

        private readonly SIA262PlusOption m_sia262Option;
        private bool m_enabled;

        public event PropertyChangedEventHandler PropertyChanged;

        public PlusService()
        {
            var options = new Dictionary<string, IOptionReference>();
            for (int i = 0; i < s_momentPairDefaults.GetLength(0); i++) {
                string name = string.Format("SIA262PlusOption.MomentPairs[{0}]", i);
                options[name] = new OptionReference(name,
                    new MomentOptionPair(s_momentPairDefaults[i, 0], s_momentPairDefaults[i, 1]),
                    new MomentOptionPair(s_momentPairDefaults[i, 0], s_momentPairDefaults[i, 1]));
            }
            m_sia262Option = new SIA262PlusOption(new OptionFactory(), options);
            m_sia262Option.PropertyChanged += (sender, e) => firePropertyChanged("SIA262Option." + e.PropertyName);
        }

        /// <summary>
        /// Only an unlocked PLUS can be enabled; locked, setting true leaves it false.
        /// </summary>
        public bool Enabled
        {
            get => m_enabled;
            set
            {
                bool enabled = value && IsUnlock;
                if (enabled != m_enabled) {
                    m_enabled = enabled;
                    firePropertyChanged(nameof(Enabled));
                    firePropertyChanged(nameof(IsActive));
                }
            }
        }

        /// <summary>
        /// No password unlocks PLUS here, so it is always locked.
        /// </summary>
        public bool IsUnlock => false;

        public bool IsActive => IsUnlock && Enabled;

        public bool WillUnlock(string passwort)
        {
            return CheckPasswort(passwort);
        }

        /// <summary>
        /// Refuses every password: none is made, stored or derived in this program.
        /// </summary>
        public bool CheckPasswort(string passwort)
        {
            return false;
        }

        public void DoLock()
        {
            Enabled = false;
        }

        /// <summary>
        /// The PLUS options are shown only for an unlocked PLUS (the callers' command asks
        /// IsUnlock); locked, there is nothing to show.
        /// </summary>
        public void ShowOptionsDialogWindow()
        {
        }

        public bool IsErrorAsWarning => false;

        public bool IsAllAvailableDesignCodes => false;

        public bool IsMaxls_n_x_dmManual => false;

        /// <summary>
        /// The fixed limit the kernel uses without a manual one.
        /// </summary>
        public double Maxls_n_x_dmManual => 5.5;

        public bool Allow_FDBII => false;

        public bool UseBottomPlateWithBETA_red => false;

        public ISIA262PlusOption SIA262Option => m_sia262Option;

        public bool AnchordistanceForPrefabricatedSlabAccordingToApproval => false;

        public bool MinimumBarlengthAccordingToTechnicalArticle => false;

        public bool IgnoreOpeningsForHDBZ => false;

        public int IgnoreOpeningsForHDBZupToRow => 0;

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
        }

        public void Dispose()
        {
        }

        private void firePropertyChanged(string propertyName)
        {
            if (PropertyChanged != null) PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// A stored option: its value and its default.
        /// </summary>
        private class OptionReference : IOptionReference
        {
            public OptionReference(string name, object value, object defaultValue)
            {
                Name = name;
                Value = value;
                DefaultValue = defaultValue;
            }

            public string Name { get; }
            public object Value { get; }
            public object DefaultValue { get; }
        }
    }
}
