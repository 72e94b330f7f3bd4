using System.Collections.Generic;
using System.ComponentModel;
using SOLRITO.Contracts;

namespace SOLRITO.Windows.Host.ViewModels
{
    /// <summary>
    /// One entry of the ribbon's design code choice: a group of codes (the ETA codes, or one code
    /// alone), labelled by DesignCodesGroupID, with the code chosen in it.
    /// </summary>
    internal class DesignCodesGroupViewModel : INotifyPropertyChanged
    {
        private IHDBDesignCode m_selectedDesignCode;

        public event PropertyChangedEventHandler PropertyChanged;

        public IEnumerable<IHDBDesignCode> DesignCodes { get; set; }

        public IHDBDesignCode DesignCodesGroupID { get; set; }

        /// <summary>
        /// A change is announced, so the menu applies the code chosen within the group.
        /// </summary>
        public IHDBDesignCode SelectedDesignCode
        {
            get { return m_selectedDesignCode; }
            set
            {
                if (m_selectedDesignCode != value)
                {
                    m_selectedDesignCode = value;
                    PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("SelectedDesignCode"));
                }
            }
        }
    }
}
