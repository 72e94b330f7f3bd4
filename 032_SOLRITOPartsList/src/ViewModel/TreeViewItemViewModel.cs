/*
 * Holds one tree node's check and selection state for binding. Setting IsChecked raises a change
 * notice, lets the item state manager pass the state to children and parents, and then keeps the
 * service's Positions list in step for nodes whose Element is a position. Each of those nested
 * IsChecked sets repeats this for its own node.
 */
using System.Collections.ObjectModel;
using System.ComponentModel;
using SOLRITO.Contracts;
using SOLRITO.PartsList.Interfaces;
using SOLRITO.PartsList.Services;
using SOLRITO.Project;

namespace SOLRITO.PartsList.ViewModel
{
    /// <summary>
    /// One node of the parts list's position tree. Ticking a position adds it to the parts list
    /// service's Positions, unticking (or partly ticking) removes it.
    /// </summary>
    internal class TreeViewItemViewModel : INotifyPropertyChanged
    {
        private readonly IItemStateManager itemStateManager;
        private readonly PartsListService listService;
        private bool? isChecked;
        private bool isSelected;

        public TreeViewItemViewModel(IItemStateManager itemStateManager, TreeViewItemViewModel parent, SellaVia.Data.DataElement element, string text, int imageIndex, int selectedImageIndex, bool isChecked = true)
        {
            // Looked up for each node, but every node writes to the same service's Positions.
            listService = ApplicationServices.GetInstance().GetService(typeof(IPartsListManager)) as PartsListService;
            this.itemStateManager = itemStateManager;
            Parent = parent;
            Element = element;
            Text = text;
            // The field starts as null, so the setter always runs here. With the default true, the
            // position is added and the manager is called before this node is in its parent's
            // Items.
            IsChecked = isChecked;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public SellaVia.Data.DataElement Element { get; }

        public string Text { get; }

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
                    OnPropertyChanged("IsChecked");
                    itemStateManager.RefreshItemStates(this);
                    // The sync happens after RefreshItemStates, so children changed by that call
                    // have already updated their own positions.
                    if (Element is IPosition position)
                    {
                        // Contains keeps a position in the shared list only once. A null (partly
                        // ticked) or false state takes the removal branch.
                        if (isChecked == true && !listService.Positions.Contains(position))
                            listService.Positions.Add(position);
                        else if (isChecked != true)
                            listService.Positions.Remove(position);
                    }
                }
            }
        }

        public bool IsSelected
        {
            get { return isSelected; }
            set
            {
                if (isSelected != value)
                {
                    isSelected = value;
                    OnPropertyChanged("IsSelected");
                }
            }
        }

        private void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
