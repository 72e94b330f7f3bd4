/*
 * Shows a structure data object as a fully expanded tree: the project at the top, then the
 * elements of the root component, nested by component. The tree is rebuilt from the data whenever
 * its selection, its whole state or the language changes. A click in the tree writes the selection
 * back to the data. A refused selection is undone by another rebuild. Tool bar buttons add, delete
 * or import elements, and check boxes on the positions feed CheckedDataElements.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Microsoft.Win32;
using SellaVia.WPF.Controlls;

namespace SellaVia.Data.WPF
{
    /// <summary>
    /// Shows the project and its tree of components and positions, selects in the data, and has a
    /// tool bar ("TopToolBar") to add, delete and import elements. Positions can be checked.
    /// </summary>
    public class ProjectExplorer : UserControl
    {
        private readonly StructureData m_data;
        private readonly TreeView m_tree = new TreeView();
        private readonly Button m_import;
        /// <summary>
        /// Positions count as checked unless they are in this set, so a new or imported position
        /// starts checked and its state outlives every rebuild.
        /// </summary>
        private readonly HashSet<DataElement> m_unchecked = new HashSet<DataElement>();
        /// <summary>
        /// True while Fill builds items with IsSelected set, so the selection events this raises
        /// are not written back to the data.
        /// </summary>
        private bool m_filling;
        private ILanguageChangeCommand m_languageChangeCommand;

        public ProjectExplorer(StructureData data)
        {
            m_data = data ?? throw new ArgumentNullException(nameof(data));
            // RegisterName needs a name scope on this control, so "TopToolBar" can be found by
            // name.
            NameScope.SetNameScope(this, new NameScope());
            var toolBar = new ToolBar();
            RegisterName("TopToolBar", toolBar);
            toolBar.Items.Add(CreateButton("New position", (s, e) => ExecuteNewPosition()));
            toolBar.Items.Add(CreateButton("New component", (s, e) => m_data.AddElement(new StructureComponent { Text = "Component" })));
            toolBar.Items.Add(CreateButton("Delete", (s, e) => Delete()));
            m_import = CreateButton("Import", (s, e) => Import());
            m_import.Visibility = Visibility.Collapsed;
            toolBar.Items.Add(m_import);

            var panel = new DockPanel();
            DockPanel.SetDock(toolBar, Dock.Top);
            panel.Children.Add(toolBar);
            panel.Children.Add(m_tree);
            Content = panel;

            // The default NewPosition command is routed, so ExecuteNewPosition reaches this
            // binding through this control.
            CommandBindings.Add(new CommandBinding(ToolBarCommands.AddNewPosition, (s, e) => m_data.AddNewPosition()));
            m_tree.SelectedItemChanged += OnTreeSelectionChanged;
            // Deferred, so the rebuild does not clear the tree inside its own selection event.
            m_data.SelectedElementChanged += (s, e) => Dispatcher.BeginInvoke(new Action(Fill));
            // Only a null or empty property name, which means every property changed, rebuilds the
            // tree.
            m_data.PropertyChanged += (s, e) => { if (string.IsNullOrEmpty(e.PropertyName)) Fill(); };
            Fill();
        }

        /// <summary>Shows the button that imports the elements of another file.</summary>
        public bool IsImportAllowed
        {
            // Only Visible counts, so a Hidden button reads as false.
            get { return m_import.Visibility == Visibility.Visible; }
            set { m_import.Visibility = value ? Visibility.Visible : Visibility.Collapsed; }
        }

        public string FilterForFileDialog { get; set; }

        /// <summary>The program's language change; after a change the tree is built anew.</summary>
        public ILanguageChangeCommand LanguageChangeCommand
        {
            get { return m_languageChangeCommand; }
            set
            {
                // Unhooking the old command first keeps at most one subscription, so one change
                // rebuilds the tree once.
                if (m_languageChangeCommand == value)
                    return;
                if (m_languageChangeCommand != null)
                    m_languageChangeCommand.Executed -= OnLanguageChanged;
                m_languageChangeCommand = value;
                if (m_languageChangeCommand != null)
                    m_languageChangeCommand.Executed += OnLanguageChanged;
            }
        }

        /// <summary>The positions whose box is checked.</summary>
        public List<DataElement> CheckedDataElements
        {
            // Walks every position depth-first in list order and keeps those not unchecked. For
            // example, with positions A, B and C and B unchecked, this gives A and C.
            get { return Positions(m_data.RootComponent).Where(p => !m_unchecked.Contains(p)).Cast<DataElement>().ToList(); }
        }

        public void SetSelectedNode_Project()
        {
            m_data.SelectedElement = m_data.Project;
        }

        /// <summary>Selects the first position of the current component, or of the whole tree.</summary>
        public void SetSelectedNode_Position()
        {
            // Falls back to the first position anywhere under the root when the current component
            // holds none directly. With no positions at all, null is assigned.
            if (!(m_data.SelectedElement is StructurePosition))
                m_data.SelectedElement = m_data.CurrentComponent.List.OfType<StructurePosition>().FirstOrDefault() ?? Positions(m_data.RootComponent).FirstOrDefault();
        }

        private void OnLanguageChanged(object sender, System.Globalization.CultureInfo newCulture, System.Globalization.CultureInfo oldCulture)
        {
            Fill();
        }

        private static Button CreateButton(string text, RoutedEventHandler click)
        {
            var button = new Button { Content = text };
            button.Click += click;
            return button;
        }

        private void ExecuteNewPosition()
        {
            ICommand command = ToolBarCommands.NewPosition;
            // A routed command is executed with this control as target so it can bubble to the
            // binding in the constructor. A replaced, non-routed command is simply run.
            if (command is RoutedCommand routed)
                routed.Execute(null, this);
            else
                command?.Execute(null);
        }

        private void Delete()
        {
            // Elements without a parent are left alone.
            if (m_data.SelectedElement is StructureElement element && element.Parent != null)
            {
                element.Parent.List.Remove(element);
                m_data.Update();
            }
        }

        /// <summary>
        /// Reads another file into a second data object and adds its elements to the current component.
        /// </summary>
        private void Import()
        {
            var dialog = new OpenFileDialog { Filter = FilterForFileDialog };
            if (dialog.ShowDialog() != true)
                return;
            // A second object of the same runtime type reads the file in the same format. Passing
            // true also allows a non-public parameterless constructor.
            var other = (StructureData)Activator.CreateInstance(m_data.GetType(), true);
            other.Load(dialog.FileName);
            // The list is copied first, so the loop is not disturbed if AddElement changes the
            // other object's list. The data is updated once, after all elements are added.
            foreach (StructureElement element in other.RootComponent.List.ToList())
                m_data.AddElement(element, false);
            m_data.Update();
        }

        private static IEnumerable<StructurePosition> Positions(StructureComponent component)
        {
            foreach (StructureElement element in component.List)
            {
                // Components are not yielded themselves; only the positions inside them are.
                if (element is StructurePosition position)
                    yield return position;
                else if (element is StructureComponent child)
                    foreach (StructurePosition inner in Positions(child))
                        yield return inner;
            }
        }

        /// <summary>
        /// Builds the tree again: the project with the elements of the root component under it.
        /// </summary>
        private void Fill()
        {
            // Must stay set until the whole tree exists, because CreateItem selects the item of
            // the selected element as it is built.
            m_filling = true;
            m_tree.Items.Clear();
            TreeViewItem project = CreateItem(m_data.Project);
            project.IsExpanded = true;
            m_tree.Items.Add(project);
            AddChildren(project, m_data.RootComponent);
            m_filling = false;
        }

        private void AddChildren(TreeViewItem item, StructureComponent component)
        {
            foreach (StructureElement element in component.List)
            {
                TreeViewItem child = CreateItem(element);
                item.Items.Add(child);
                if (element is StructureComponent inner)
                {
                    child.IsExpanded = true;
                    AddChildren(child, inner);
                }
            }
        }

        private TreeViewItem CreateItem(DataElement element)
        {
            // The tag links the item back to its element for OnTreeSelectionChanged.
            var item = new TreeViewItem { Tag = element, Header = element.Text, IsSelected = element == m_data.SelectedElement };
            if (element is StructurePosition)
            {
                // The box takes its state from m_unchecked and writes back to it, so the checked
                // state is kept in the set, not in the tree.
                var box = new CheckBox { Content = element.Text, IsChecked = !m_unchecked.Contains(element) };
                box.Checked += (s, e) => m_unchecked.Remove(element);
                box.Unchecked += (s, e) => m_unchecked.Add(element);
                item.Header = box;
            }
            return item;
        }

        /// <summary>
        /// A selection the data refuses (SelectedElementChanging handled) is shown again as it was.
        /// </summary>
        private void OnTreeSelectionChanged(object sender, RoutedPropertyChangedEventArgs<object> e)
        {
            if (m_filling || !(e.NewValue is TreeViewItem item))
                return;
            m_data.SelectedElement = (DataElement)item.Tag;
            // When the data keeps its old selection, the deferred rebuild shows that selection
            // again.
            if (m_data.SelectedElement != item.Tag)
                Dispatcher.BeginInvoke(new Action(Fill));
        }
    }
}
