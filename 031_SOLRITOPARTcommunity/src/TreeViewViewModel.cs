using System.Collections.Generic;
using System.Collections.ObjectModel;
using SellaVia.Data;
using SOLRITO.Contracts;
using SOLRITO.PARTcommunity.Properties;
using SOLRITO.Project;

namespace SOLRITO.PARTcommunity
{
    /// <summary>
    /// The tree of the wizard's first page: a "Positions" node over the components and positions
    /// of the project. With no preselection every position starts ticked, otherwise only those
    /// given. A tick is passed down to all children and up as the state of the parents.
    /// </summary>
    internal class TreeViewViewModel : IItemStateManager
    {
        private readonly StructureData data;
        private readonly List<DataElement> checkedElements;
        /// <summary>Setting children and parents calls RefreshItemStates again; those calls return at once.</summary>
        private bool isUnLock = true;

        public TreeViewViewModel(object parameter)
        {
            data = ApplicationServices.getSingletonService<IDataElementService>().Root;
            checkedElements = parameter as List<DataElement>;
            if (data != null)
            {
                var positionsNode = new TreeViewItemViewModel(this, null, null, Resources.Positions, 0, 0);
                Items.Add(positionsNode);
                foreach (StructureElement element in data.RootComponent.List)
                    AddDataTreeNode(positionsNode, element);
            }
        }

        public ObservableCollection<TreeViewItemViewModel> Items { get; } = new ObservableCollection<TreeViewItemViewModel>();

        private void AddDataTreeNode(TreeViewItemViewModel parentNode, StructureElement element)
        {
            TreeViewItemViewModel node;
            if (element is StructureComponent component)
            {
                node = new TreeViewItemViewModel(this, parentNode, element, element.Text, 1, 2);
                parentNode.Items.Add(node);
                foreach (StructureElement child in component.List)
                    AddDataTreeNode(node, child);
            }
            else if (element is StructurePosition)
            {
                bool isChecked = checkedElements == null || checkedElements.Count == 0 || checkedElements.Contains(element);
                node = new TreeViewItemViewModel(this, parentNode, element, element.Text, 3, 4, isChecked);
                parentNode.Items.Add(node);
            }
            else
            {
                return;
            }
            node.IsSelected = data.SelectedElement != null && element == data.SelectedElement;
        }

        public void RefreshItemStates(TreeViewItemViewModel item)
        {
            if (isUnLock)
            {
                isUnLock = false;
                SetChildItemsStates(item);
                SetParentItemsStates(item);
                isUnLock = true;
            }
        }

        /// <summary>A parent whose children differ is partly ticked (null).</summary>
        private void SetParentItemsStates(TreeViewItemViewModel item)
        {
            if (item.Parent == null)
                return;
            bool differ = false;
            foreach (TreeViewItemViewModel sibling in item.Parent.Items)
                differ |= sibling.IsChecked != item.IsChecked;
            item.Parent.IsChecked = differ ? null : item.IsChecked;
            SetParentItemsStates(item.Parent);
        }

        private void SetChildItemsStates(TreeViewItemViewModel item)
        {
            foreach (TreeViewItemViewModel child in item.Items)
            {
                child.IsChecked = item.IsChecked;
                SetChildItemsStates(child);
            }
        }
    }
}
