using System.Collections.ObjectModel;
using System.ComponentModel;

namespace SOLRITO.OrderList.ViewModel
{
    /// <summary>
    /// One node of the order list's position tree: checked, unchecked or partly checked (null);
    /// a change of the check state is passed to the item state manager.
    /// </summary>
    class TreeViewItemViewModel : INotifyPropertyChanged
    {
        private readonly IItemStateManager itemStateManager;
        private bool? isChecked;

        public TreeViewItemViewModel(IItemStateManager itemStateManager, TreeViewItemViewModel parent, SellaVia.Data.DataElement element, bool isChecked = true)
        {
            this.itemStateManager = itemStateManager;
            Parent = parent;
            Element = element;
            IsChecked = isChecked;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public SellaVia.Data.DataElement Element { get; }

        public TreeViewItemViewModel Parent { get; }

        public ObservableCollection<TreeViewItemViewModel> Items { get; } = new ObservableCollection<TreeViewItemViewModel>();

        public bool? IsChecked
        {
            get { return isChecked; }
            set
            {
                if (isChecked != value)
                {
                    isChecked = value;
                    PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("IsChecked"));
                    itemStateManager.RefreshItemStates(this);
                }
            }
        }
    }
}
