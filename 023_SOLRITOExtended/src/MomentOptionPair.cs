/*
 * Holds an X/Y number pair that raises PropertyChanged with the property's name whenever X or Y is
 * set to a different value, so an owning option can relay the change. Clone builds a fresh pair
 * with the same numbers, and the interface members read through the public properties.
 */
using System;
using System.Linq.Expressions;

using System.ComponentModel;

using SOLRITO.Contracts;

namespace SOLRITO.Extended
{
    [TypeConverter(typeof(MomentOptionPairConverter))]
    internal class MomentOptionPair : IMomentOptionPair, INotifyPropertyChanged, ICloneable<IMomentOptionPair>, ICloneable
    {
        double m_x = 0;
        double m_y = 0;

        public MomentOptionPair(double x, double y)
        {
            this.X = x;
            this.Y = y;
        }

        #region INotifyPropertyChanged members
        public event PropertyChangedEventHandler PropertyChanged;
        #endregion

        #region IMomentOptionPair members
        /// <summary>
        /// The contract exposes the pair as read-only; writing goes through the public X and Y
        /// setters.
        /// </summary>
        double IMomentOptionPair.X { get => X; }
        double IMomentOptionPair.Y { get => Y; }

        public double X
        {
            get => m_x;
            set
            {
                // Setting the current value raises nothing; setting X from 2.5 to 2.5 is silent,
                // while setting it to 3 fires "X".
                if (value != this.X) {
                    m_x = value;
                    firePropertyChangedEvent(nameof(X));
                }
            }
        }
        public double Y
        {
            get => m_y;
            set
            {
                if (value != Y) {
                    m_y = value;
                    firePropertyChangedEvent(nameof(Y));
                }
            }
        }

        public override string ToString()
        {
            return string.Format(string.Format("{0};{1}", X, Y));
        }
        #endregion

        #region ICloneable members
        object ICloneable.Clone()
        {
            return Clone();
        }

        /// <summary>
        /// Returns a new instance, so later edits to one pair do not reach the other.
        /// </summary>
        public IMomentOptionPair Clone()
        {
            return new MomentOptionPair(X, Y);
        }
        #endregion

        #region Function member
        private void firePropertyChangedEvent(string propertyName)
        {
            if (PropertyChanged != null) PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion
    }
}
