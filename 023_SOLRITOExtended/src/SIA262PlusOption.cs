/*
 * Groups the settings for one calculation option: ten moment pairs, three boolean flags and a
 * service reference, with each flag raising PropertyChanged only on a real change. The constructor
 * obtains ten pair options from the factory by indexed keys, rewraps them as options over the
 * interface type and stores them as a read-only list; storing the list subscribes this object to
 * every entry. Changes inside a pair bubble up as indexed paths such as "MomentPairs[3].Value.X".
 * SetDefault resets every option-valued property and then each pair.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;

using System.ComponentModel;

using SOLRITO.Contracts;
using System.Reflection;
using System.Collections;

namespace SOLRITO.Extended
{
    internal class SIA262PlusOption : ISIA262PlusOption
    {

        IList<IOption<IMomentOptionPair>> m_momentPairs;

        bool calculationOnHDB974 = false;
        private bool _SIA2622013Without30PPercentReduction = false;
        private bool _IsIntermediateResultTableVisible = false;

        #region INotifyPropertyChanged members
        public event PropertyChangedEventHandler PropertyChanged;
        #endregion

        public SIA262PlusOption(OptionFactory factory, Dictionary<string, IOptionReference> options)
        {
            // Keys run from index 0 to 9 in list order, so the index reported in change paths
            // matches the index in each entry's key.
            List<IOption<MomentOptionPair>> momentPairs = new List<IOption<MomentOptionPair>>();
            momentPairs.Add(factory.create<MomentOptionPair>(options, "SIA262PlusOption.MomentPairs[0]"));
            momentPairs.Add(factory.create<MomentOptionPair>(options, "SIA262PlusOption.MomentPairs[1]"));
            momentPairs.Add(factory.create<MomentOptionPair>(options, "SIA262PlusOption.MomentPairs[2]"));
            momentPairs.Add(factory.create<MomentOptionPair>(options, "SIA262PlusOption.MomentPairs[3]"));
            momentPairs.Add(factory.create<MomentOptionPair>(options, "SIA262PlusOption.MomentPairs[4]"));
            momentPairs.Add(factory.create<MomentOptionPair>(options, "SIA262PlusOption.MomentPairs[5]"));
            momentPairs.Add(factory.create<MomentOptionPair>(options, "SIA262PlusOption.MomentPairs[6]"));
            momentPairs.Add(factory.create<MomentOptionPair>(options, "SIA262PlusOption.MomentPairs[7]"));
            momentPairs.Add(factory.create<MomentOptionPair>(options, "SIA262PlusOption.MomentPairs[8]"));
            momentPairs.Add(factory.create<MomentOptionPair>(options, "SIA262PlusOption.MomentPairs[9]"));

            // Each converted entry is a new Option<IMomentOptionPair> holding the same pair object
            // and default as the factory's option; an entry that is not an
            // Option<MomentOptionPair> becomes null, and the loops below skip nulls.
            var convertedMomentPairs = momentPairs.ConvertAll<IOption<IMomentOptionPair>>(convertMomentOptionPair).AsReadOnly();
            this.MomentPairs = convertedMomentPairs;
        }

        /// <summary>
        /// A group of options has no single value, so reading it through the base contract throws.
        /// </summary>
        object IOption.Value { get => throw new NotSupportedException(); }

        public IList<IOption<IMomentOptionPair>> MomentPairs
        {
            get => m_momentPairs;
            private set
            {
                // The comparison is by reference, so assigning the same list again does nothing. A
                // different list first has the handlers removed from the old entries, which then
                // stop reporting here.
                if (value != this.MomentPairs) {
                    if (this.MomentPairs != null) detachMomentPairs();

                    m_momentPairs = value;

                    if (this.MomentPairs != null) attachMomentPairs();

                    firePropertyChangedEvent(nameof(MomentPairs));
                }
            }
        }

        public IApplicationService ServiceContainer { get ; set ; }
        public bool CalculationOnHDB974 {
            get => calculationOnHDB974;
            set {
                if (calculationOnHDB974 != value) {
                    calculationOnHDB974 = value;
                    firePropertyChangedEvent(nameof(CalculationOnHDB974));
                }
            }
        }
        public bool SIA2622013Without30PercentReduction {
            get => _SIA2622013Without30PPercentReduction;
            set {
                if (_SIA2622013Without30PPercentReduction != value) {
                    _SIA2622013Without30PPercentReduction = value;
                    firePropertyChangedEvent(nameof(SIA2622013Without30PercentReduction));
                }
            }
        }
        public bool IsIntermediateResultTableVisible
        {
            get => _IsIntermediateResultTableVisible;
            set {
                if (_IsIntermediateResultTableVisible != value) {
                    _IsIntermediateResultTableVisible = value;
                    firePropertyChangedEvent(nameof(IsIntermediateResultTableVisible));
                }
            }
        }

        public void SetDefault()
        {
            // Reflection visits each public instance property, and only values implementing
            // IOption are reset, so the boolean flags keep their values.
            foreach (var prop in this.GetType().GetProperties()) {
                var prv = prop.GetValue(this, null);
                if (prv is IOption) ((IOption)prv).SetDefault();
            }

            // The pairs are reset one by one here because the property holds a list, not an
            // option; each entry clones its default when that default is cloneable.
            if (MomentPairs != null) {
                foreach (var item in MomentPairs) {
                    if (item != null) ((IOption)item).SetDefault();
                }
            }
        }

        #region Function member
        private void firePropertyChangedEvent(string propertyName)
        {
            if (PropertyChanged != null) PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        private void detachMomentPairs()
        {
            foreach (var item in this.MomentPairs) {
                if (item != null) ((INotifyPropertyChanged)item).PropertyChanged -= OnMomentPairItemPropertyChanged;
            }
        }

        private void attachMomentPairs()
        {
            foreach (var item in this.MomentPairs) {
                if (item != null) ((INotifyPropertyChanged)item).PropertyChanged += OnMomentPairItemPropertyChanged;
            }
        }

        private void OnMomentPairItemPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            var item = sender as IOption<IMomentOptionPair>;
            // Events from an object no longer in the list are ignored. A pair at index 3 changing
            // X arrives here as "Value.X" and is raised as "MomentPairs[3].Value.X".
            if (item != null && MomentPairs != null && MomentPairs.Contains(item)) {
                firePropertyChangedEvent(string.Format("{0}[{1}].{2}", nameof(MomentPairs), MomentPairs.IndexOf(item), e.PropertyName));
            }
        }
        #endregion

        private IOption<IMomentOptionPair> convertMomentOptionPair(IOption<MomentOptionPair> value)
        {
            // Only the concrete option type exposes DefaultValue, so other implementations cannot
            // be copied and yield null.
            var obj = value as Option<MomentOptionPair>;
            if (obj != null) {
                // Assigning Value subscribes the new wrapper to the same pair object, so a change
                // to that pair is relayed through it.
                return new Option<IMomentOptionPair>() {
                    DefaultValue = obj.DefaultValue,
                    Value = obj.Value
                };
            }
            return null;
        }
    }
}
