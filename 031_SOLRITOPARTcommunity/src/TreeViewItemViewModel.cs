/*
 * Represents one node of a check-box tree over SellaVia data elements and ties its check state to
 * the export service's shared Positions collection. Checking a node whose element is an IPosition
 * adds that element there, and unchecking it or setting it undecided removes it. Each change of
 * the check state is also handed to an IItemStateManager together with the changed node. Nodes
 * know their parent, keep child nodes in Items, and switch between two image sources from
 * ImageSourceProvider as they are selected and deselected.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Collections.ObjectModel;


using SOLRITO.Contracts;
using SOLRITO.Project;
using System.Windows;

namespace SOLRITO.PARTcommunity
{
    class TreeViewItemViewModel : INotifyPropertyChanged
    {
        #region Properties
        private TreeViewItemViewModel parent;
        private ObservableCollection<TreeViewItemViewModel> items = new ObservableCollection<TreeViewItemViewModel>();
        private Boolean isSelected;
        private Boolean isExpanded = true;
        private Boolean isEnabled = true;        
        private String imageSource;
        private String text = string.Empty;
        private SellaVia.Data.DataElement element;
        private int imageIndex;
        private int selectedImageIndex;
        /// <summary>
        /// Starts null, so the constructor's assignment of true or false always counts as a change
        /// and runs the full IsChecked setter.
        /// </summary>
        private bool? isChecked = null;
        private IItemStateManager itemStateManager;
        private PARTcommunityExportService m_listService;

        /// <summary>
        /// Occurs, when a property value changes.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
        

        #endregion
        #region Constructors

        public TreeViewItemViewModel(IItemStateManager itemStateManager, TreeViewItemViewModel parent, SellaVia.Data.DataElement element, String text, int imageIndex, int selectedImageIndex, bool isChecked = true)
        {
            // Resolved before IsChecked is set below, because the setter writes to this service's
            // Positions.
            m_listService = ApplicationServices.GetInstance().GetService(typeof(IPARTcommunityExportService)) as PARTcommunityExportService;
           
            // The state manager must be set before IsChecked is assigned, since the setter calls
            // it; parent and element are also set first so the setter and the manager can see
            // them.
            this.itemStateManager = itemStateManager;
            
            this.parent = parent;
            this.element = element;
            // Assigned through the property, so with the default of true a new node whose element
            // is an IPosition is added to Positions as soon as it is built. Text and the image
            // indices are not yet set at this point.
            this.IsChecked = isChecked;
            // Written to the field rather than to the Text property, so the element's own Text is
            // left as it is.
            this.text = text;
            this.imageIndex = imageIndex;
            this.selectedImageIndex = selectedImageIndex;

            imageSource = new ImageSourceProvider().TreeViewImageSources[imageIndex];

            if(parent != null)
            {
                // Links the data model to match the tree: a StructureElement under a
                // StructureComponent node gets that component as its Parent.
                if( parent.element is SellaVia.Data.StructureComponent)
                {
                    if ((parent.element is SellaVia.Data.StructureComponent) && (element is SellaVia.Data.StructureElement)){
                        ((SellaVia.Data.StructureElement)element).Parent = (SellaVia.Data.StructureComponent)parent.element;
                    }
                }
            }
        }

        public SellaVia.Data.DataElement Element
        {
            get { return element; }
            internal set { element = value; }
        }

        public string ImageSource
        {
            get { return imageSource; }
            set
            {
                if (imageSource != value)
                {                    
                    imageSource = value;

                    firePropertyChangedEvent("ImageSource");
                }
            }
        }

        public bool? IsChecked
        {
            get { return isChecked; }
            set 
            {
                if(isChecked != value)
                {
                    isChecked = value;                    
                    firePropertyChangedEvent("IsChecked");                    
                    // The manager is called after the value is stored and announced, and before
                    // Positions is updated.
                    itemStateManager.RefreshItemStates(this);

                    // Reads the property again, so the add or remove follows the value as it
                    // stands after the manager has run.
                    if (IsChecked == true)
                    {
                        // The Contains check keeps a position from being listed twice, for example
                        // when two checked nodes hold the same element.
                        if(element is IPosition && !m_listService.Positions.Contains((IPosition)element))
                            m_listService.Positions.Add((IPosition)element);
                    }
                    else
                    {
                        // Runs for both false and null, so an undecided node drops its position
                        // just as an unchecked one does.
                        if (element is IPosition)
                            m_listService.Positions.Remove((IPosition)element);
                    }

                }
                
            }
        }

        public string Text
        {
            get { return text; }
            set
            {
                if (text != value)
                {
                    text = value;
                    // Edits made through this property are written back to the data element when
                    // there is one.
                    if(element != null)
                        element.Text = text;
                    firePropertyChangedEvent("Text");
                }
            }
        }

        /// <summary>
        /// Returns a read-only collection of child items.
        /// </summary>
        public ObservableCollection<TreeViewItemViewModel> Items
        {
            get { return items; }
        }

        /// <summary>
        /// Defines whether the item is enabled.
        /// </summary>
        public bool IsEnabled
        {
            get { return isEnabled; }
            set
            {
                if (isEnabled != value)
                {
                    isEnabled = value;
                    firePropertyChangedEvent("IsEnabled");
                }
            }
        }

        /// <summary>
        /// Returns the parent item.
        /// </summary>
        public TreeViewItemViewModel Parent
        {
            get { return parent; }
            set
            {
                if (parent != value)
                {
                    parent = value;
                    firePropertyChangedEvent("Parent");
                }
            }
        }
        /// <summary>
        /// Defines whether the item is expanded.
        /// </summary>
        public bool IsExpanded
        {
            get { return isExpanded; }
            set
            {
                if (isExpanded != value)
                {
                    isExpanded = value;
                    firePropertyChangedEvent("IsExpanded");
                }
            }
        }

        /// <summary>
        /// Defines whether the item is selected.
        /// </summary>
        public bool IsSelected
        {
            get { return isSelected; }
            set
            {
                if (isSelected != value)
                {
                    isSelected = value;
                    firePropertyChangedEvent("IsSelected");

                    // Each switch goes through ImageSource, which raises its change only when the
                    // new source string differs.
                    if (isSelected)
                        ImageSource = new ImageSourceProvider().TreeViewImageSources[selectedImageIndex];
                    else
                        ImageSource = new ImageSourceProvider().TreeViewImageSources[imageIndex];

                }
            }
        }

        #endregion

        #region Private Helper Methods

        /// <summary>
        /// Raises the PropertyChanged event with a property name parameter.
        /// </summary>
        protected void firePropertyChangedEvent(String propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        #endregion // Private Helpers
    
    }
}
