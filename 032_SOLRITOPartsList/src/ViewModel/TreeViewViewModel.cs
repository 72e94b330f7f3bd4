/*
 * Builds a checkable tree from the structure data of IDataElementService and keeps its check
 * states consistent. A single top node holds the components and positions: components nest
 * recursively and positions are leaves. When an item's check state changes, RefreshItemStates
 * pushes that state down to all descendants and then works upward, setting each ancestor to
 * checked, unchecked or mixed (null). SelectAll and SelectNone act on the top node.
 */
using SOLRITO.PartsList.Interfaces;
using SOLRITO.PartsList.Ressources;
using SellaVia.Common;
using SellaVia.Data;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace SOLRITO.PartsList.ViewModel
{
    internal class TreeViewViewModel : IItemStateManager
    {
        /// <summary>
        /// Top node of the tree. It is set only when data is non-null, and SelectAll and SelectNone
        /// rely on it.
        /// </summary>
        TreeViewItemViewModel posNode;
        private ObservableCollection<TreeViewItemViewModel> items = new ObservableCollection<TreeViewItemViewModel>();
        /// <summary>
        /// Cleared while a refresh runs, so any call to RefreshItemStates that arrives during it
        /// returns without doing anything.
        /// </summary>
        private bool isUnLock = true;
        SellaVia.Data.StructureData data;
        List<SellaVia.Data.DataElement> checkedElements;
        public TreeViewViewModel(object parameter)
        {
            this.data = Project.ApplicationServices.getSingletonService<Contracts.IDataElementService>().Root;
            // A parameter that isn't a list of DataElement leaves this null, and then every
            // position starts checked.
            this.checkedElements = parameter as List<SellaVia.Data.DataElement>;
            CreateNewCollection();
        }

        public String SelectAll_Description
        {
            get { return TreeViewRessource.SelectAll; }
        }

        public String SelectNone_Description
        {
            get { return TreeViewRessource.SelectNone; }
        }
        public ObservableCollection<TreeViewItemViewModel> Items
        {
            get { return items; }
        }

        private void CreateNewCollection()
        {
            ObservableCollection<TreeViewItemViewModel> nodes = items;
            // Items returns null while the tree is rebuilt and the same collection again
            // afterwards.
            items = null;
            nodes.Clear();
            if (data != null)
            {
                posNode = new TreeViewItemViewModel(this, null, null, TreeViewRessource.Positions, 0, 0, true);
                nodes.Add(posNode);
                foreach (StructureElement element in data.RootComponent.List)
                {
                    AddDataTreeNode(posNode, element);

                }
            }

            items = nodes;
        }
        private TreeViewItemViewModel AddDataTreeNode(TreeViewItemViewModel parentNode, StructureElement newElement)
        {
            TreeViewItemViewModel newNode = null;
            if (newElement is StructureComponent)
            {
                newNode = new TreeViewItemViewModel(this, parentNode, newElement, newElement.Text, 1, 2, true);
                parentNode.Items.Add(newNode);
                // Highlights the node of the element currently selected in the data.
                newNode.IsSelected = data.SelectedElement != null && newElement == data.SelectedElement;
                foreach (StructureElement element in ((StructureComponent)newElement).List)
                {
                    AddDataTreeNode(newNode, element);
                }
            }
            else if (newElement is StructurePosition)
            {
                int imageIndex = 3;
                int selectedIndex = 4;
                
                // Positions start checked when no list was passed, when the list is empty, or when
                // it contains them; all other positions start unchecked. Components start checked.
                bool isChecked = (checkedElements == null || checkedElements.Count == 0 || checkedElements.Contains(newElement)) ? true : false;
                newNode = new TreeViewItemViewModel(this, parentNode, newElement,
                        newElement.Text, imageIndex, selectedIndex, isChecked);
                parentNode.Items.Add(newNode);
                newNode.IsSelected = data.SelectedElement != null && newElement == data.SelectedElement;
            }
            return newNode;
        }
        public void RefreshItemStates(TreeViewItemViewModel item)
        {
            if (this.isUnLock)
            {
                this.isUnLock = false;
                // Children are set before parents so that the upward pass sees their new states.
                this.SetChildItemsStates(item);
                this.SetParentItemsStates(item);
                this.isUnLock = true;
            }
        }

        private void SetParentItemsStates(TreeViewItemViewModel item)
        {
            if (item.Parent != null)
            {
                bool allChildrenAreUnavailable = false;
                // Any sibling that differs from the item makes the parent mixed. Example: three
                // children, two checked and one unchecked, give the parent null; all three checked
                // give the parent checked.
                for (int i = 0; i < item.Parent.Items.Count; i++)
                {
                    if (item.Parent.Items[i].IsChecked != item.IsChecked)
                    {
                        allChildrenAreUnavailable = true;
                        break;
                    }
                }

                if (allChildrenAreUnavailable)
                    item.Parent.IsChecked = null;
                else
                    item.Parent.IsChecked = item.IsChecked;

                // Climbs up to the top node, recomputing each ancestor from the level below it.
                this.SetParentItemsStates(item.Parent);
            }
        }

        private void SetChildItemsStates(TreeViewItemViewModel item)
        {
            foreach (TreeViewItemViewModel child in item.Items)
            {
                child.IsChecked = item.IsChecked;
                this.SetChildItemsStates(child);
            }
        }
        public void SelectAll()
        {
            posNode.IsChecked = true;
        }
        public void SelectNone()
        {
            posNode.IsChecked = false;
        }
    }
}
