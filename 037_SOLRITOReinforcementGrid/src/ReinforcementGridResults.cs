/*
 * Stores lower and upper reinforcement layers, each a list of bar lists, and raises
 * PropertyChanged with the property's name when either layer is replaced.
 */
using System.Collections.Generic;
using System.ComponentModel;
using SOLRITO.Contracts;

namespace SOLRITO.ReinforcementGrid
{
    internal class ReinforcementGridResults : IReinforcementGridResults, INotifyPropertyChanged
    {
        /// <summary>
        /// Both layers start empty, so a getter returns an empty list until its setter runs.
        /// </summary>
        private IList<IList<IReinforcementBar>> _lowerReinforcementLayer = new List<IList<IReinforcementBar>>();
        private IList<IList<IReinforcementBar>> _upperReinforcementLayer = new List<IList<IReinforcementBar>>();

        public IList<IList<IReinforcementBar>> LowerReinforcementLayer
        {
            get { return _lowerReinforcementLayer; }
            set
            {
                _lowerReinforcementLayer = value;
                // Only replacing the layer raises the event; this class raises none when bars are
                // added to the existing lists.
                FirePropertyChanged("LowerReinforcementLayer");
            }
        }

        public IList<IList<IReinforcementBar>> UpperReinforcementLayer
        {
            get { return _upperReinforcementLayer; }
            set
            {
                _upperReinforcementLayer = value;
                FirePropertyChanged("UpperReinforcementLayer");
            }
        }

        protected void FirePropertyChanged(string propertyName)
        {
            // The null-conditional call skips raising when nothing has subscribed.
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        public event PropertyChangedEventHandler PropertyChanged;
    }
}
