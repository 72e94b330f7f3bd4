using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;

namespace SOLRITO.ReinforcementGrid
{
    /// <summary>
    /// The reinforcement dialog's model: the clone of the grid options it edits, its elements split
    /// into the upper and the lower layers, each list in the order the layers are stacked from the
    /// cover.
    /// </summary>
    public class ReinforcementOptionsViewModel : INotifyPropertyChanged
    {
        private IReinforcementGridOptions _currentOptions;

        public event PropertyChangedEventHandler PropertyChanged;

        public IReinforcementGridOptions CurrentOptions
        {
            get { return _currentOptions; }
            set
            {
                _currentOptions = value;
                ModelPropertyChanged(this, new PropertyChangedEventArgs(string.Empty));
            }
        }

        public List<IReinforcementGridElementOptions> UpperElements
        {
            get { return Elements(ReinforcementElementPosition.Above); }
        }

        public List<IReinforcementGridElementOptions> LowerElements
        {
            get { return Elements(ReinforcementElementPosition.Below); }
        }

        /// <summary>
        /// The options were changed: an empty name tells the view to read every value and list
        /// anew.
        /// </summary>
        public void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(e.PropertyName));
        }

        public void Remove(IReinforcementGridElementOptions element)
        {
            _currentOptions.ElementOptions.Remove(element);
            ModelPropertyChanged(this, new PropertyChangedEventArgs(string.Empty));
        }

        /// <summary>
        /// Swaps the element with the one before (step -1) or after (step 1) it in its own layer;
        /// the first or the last one stays.
        /// </summary>
        public void Move(IReinforcementGridElementOptions element, int step)
        {
            List<IReinforcementGridElementOptions> list = _currentOptions.ElementOptions;
            List<IReinforcementGridElementOptions> layer = Elements(element.ReinforcementElementPosition);
            int index = layer.IndexOf(element) + step;
            if (index < 0 || index >= layer.Count)
                return;
            int other = list.IndexOf(layer[index]);
            list[list.IndexOf(element)] = layer[index];
            list[other] = element;
            ModelPropertyChanged(this, new PropertyChangedEventArgs(string.Empty));
        }

        private List<IReinforcementGridElementOptions> Elements(ReinforcementElementPosition position)
        {
            return _currentOptions == null ? new List<IReinforcementGridElementOptions>()
                : _currentOptions.ElementOptions.Where(n => n.ReinforcementElementPosition == position).ToList();
        }
    }
}
