namespace SOLRITO.ViewModel
{
    using System.ComponentModel;
    using System.Windows.Media;
    using SOLRITO.Contracts.HDBS;
    using SOLRITO.Project;

    /// <summary>
    /// Base of the view models of the HDB-S panels: they see the position as an HDB-S position,
    /// hear its changes in OnPropertyChanged(sender, e), and raise no change while disabled.
    /// </summary>
    public abstract class ViewModelBaseSolritoS : ViewModelBase
    {
        private bool m_isEnabled = true;

        /// <summary>The HDB-S parts of the position.</summary>
        public new IPositionHDBS Position
        {
            get { return base.Position; }
        }

        /// <summary>While false, firePropertyChanged raises nothing.</summary>
        public bool IsEnabled
        {
            get { return m_isEnabled; }
            set
            {
                if (m_isEnabled != value)
                {
                    m_isEnabled = value;
                    OnPropertyChanged(nameof(IsEnabled));
                }
            }
        }

        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged(sender, e);
        }

        /// <summary>A change of the position, as ModelPropertyChanged.</summary>
        protected virtual void OnPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
        }

        protected void firePropertyChanged(string propertyName)
        {
            if (IsEnabled)
                OnPropertyChanged(propertyName);
        }

        /// <summary>Yellow for a value that the loaded file lacked, else white.</summary>
        protected Brush getBrush(object part, string propertyName)
        {
            var missing = part as AMissingPropertyBase;
            return missing != null && missing.MissingProperties.Contains(propertyName) ? Brushes.Yellow : Brushes.White;
        }
    }
}
