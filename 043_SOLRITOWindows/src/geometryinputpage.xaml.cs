/*
 * Keeps keyboard focus and row selection in step for the openings list view of a page built on an
 * OpeningListViewModel. Tab or Enter in a row's ys box steps to the next row. That selection
 * change then moves focus into the new row's dxTextBox, found by a depth-first search of the
 * visual tree. Up and Down step the selection while the list view has the key. Selection is
 * cleared when focus leaves the rows for anything but the insert and remove buttons, and when
 * focus leaves the last row's ys box.
 */
using SOLRITO.ViewModel;
using System;
using System.Collections.Generic;
using System.Windows.Controls;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;

namespace SOLRITO.Windows
{
    /// <summary>
    /// GeometryInputPage.xaml 的交互逻辑
    /// </summary>
    public partial class GeometryInputPage : InputPageBase
    {
        /// <summary>
        /// Passes a new OpeningListViewModel to the base page, then builds the XAML controls before
        /// calling DoUpdate.
        /// </summary>
        public GeometryInputPage()
            : base(new OpeningListViewModel())
        {
            InitializeComponent();
            DoUpdate();
        }

        private void OnLoadPreviewKeyDown(object sender, KeyEventArgs e)
        {
            TextBox tb = sender as TextBox;
            if (tb != null)
            {
                switch (e.Key)
                {
                    case Key.Tab:
                        // Only the ys box moves to another row. With 3 rows at index 1, the
                        // selection becomes 2 and the Tab is swallowed. At index 2 the selection
                        // is cleared and the Tab goes on as usual.
                        if (tb.GetBindingExpression(TextBox.TextProperty).ParentBinding.Path.Path == "ys")
                        {
                            //如果不是最后行向下选择
                            if (listvOpenings.SelectedIndex < listvOpenings.Items.Count - 1)
                            {
                                listvOpenings.SelectedIndex++;
                                e.Handled = true;
                                return;
                            }
                            else
                            {
                                listvOpenings.SelectedItem = null;
                            }
                        }
                        // Handled is left unset here, so the Tab keeps routing and WPF moves focus
                        // in the normal way.
                        break;
                    case Key.Return:
                        if (tb.GetBindingExpression(TextBox.TextProperty).ParentBinding.Path.Path == "ys")
                        {
                            //如果不是最后行向下选择
                            if (listvOpenings.SelectedIndex < listvOpenings.Items.Count - 1)
                            {
                                listvOpenings.SelectedIndex++;
                                e.Handled = true;
                                return;
                            }
                            else
                            {
                                listvOpenings.SelectedItem = null;
                            }
                        }
                        // Enter is replayed as a synthetic Tab key-down through the input manager,
                        // so it moves focus the way Tab does, and the original Enter is marked
                        // handled. This also runs after the last row's selection has been cleared.
                        KeyEventArgs eArg = new KeyEventArgs(Keyboard.PrimaryDevice, Keyboard.PrimaryDevice.ActiveSource, 0, Key.Tab);
                        eArg.RoutedEvent = Keyboard.KeyDownEvent;
                        InputManager.Current.ProcessInput(eArg);
                        e.Handled = true;
                        break;
                    default:
                        break;
                }
            }
        }

        private void OnPreviewKeyDown(object sender, KeyEventArgs e)
        {
            // Up and Down keep the index within 0 to Items.Count - 1. Handled is not set, so the
            // event keeps routing.
            if (sender is ListView)
            {
                Key key = e.Key;
                switch (key)
                {
                    case Key.Up:
                        if (listvOpenings.SelectedIndex > 0)
                        {
                            listvOpenings.SelectedIndex--;
                        }
                        break;
                    case Key.Down:
                        if (listvOpenings.SelectedIndex < listvOpenings.Items.Count - 1)
                        {
                            listvOpenings.SelectedIndex++;
                        }
                        break;
                    default:
                        break;
                }
            }
        }

        private void OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (listvOpenings.SelectedItems.Count > 0)
            {
                object o = listvOpenings.SelectedItem;
                // The container can be null if it has not been generated yet. FindByName then
                // returns null and no focus is set.
                ListViewItem item = (ListViewItem)listvOpenings.ItemContainerGenerator.ContainerFromItem(o);
                TextBox txb = FindByName("dxTextBox", item) as TextBox;
                if (txb != null)
                {
                    // Focus is queued on the dispatcher, so it runs after the current selection
                    // change has finished rather than inside it.
                    txb.Dispatcher.BeginInvoke(new Func<bool>(txb.Focus));
                }
            }
        }

        private FrameworkElement FindByName(string name, FrameworkElement root)
        {
            if (root == null) return null;
            // Depth-first search with an explicit stack. Children are pushed in order, so the last
            // child is searched first. The first element whose Name matches is returned, or null
            // if none does.
            Stack<FrameworkElement> tree = new Stack<FrameworkElement>();
            tree.Push(root);

            while (tree.Count > 0)
            {
                FrameworkElement current = tree.Pop();
                if (current.Name == name)
                    return current;

                int count = System.Windows.Media.VisualTreeHelper.GetChildrenCount(current);
                for (int i = 0; i < count; ++i)
                {
                    DependencyObject child = System.Windows.Media.VisualTreeHelper.GetChild(current, i);
                    if (child is FrameworkElement)
                        tree.Push((FrameworkElement)child);
                }
            }
            return null;
        }

        private void listvOpenings_PreviewLostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            // Moving focus to the insert or remove button keeps the current selection.
            if (e.NewFocus == btnRemoveOpening || e.NewFocus == btnInsertOpening)
            {
                return;
            }
            // FindVisualParent starts at the parent, so the new focus is first checked as a
            // ListViewItem itself. A null or non-visual target leaves lv null, which clears the
            // selection.
            ListViewItem lv = e.NewFocus as ListViewItem;
            if (lv == null && e.NewFocus is Visual)
            {
                lv = FindVisualParent<ListViewItem>(e.NewFocus as DependencyObject);
            }
            if (lv == null || lv.Content is OpeningViewModel == false)
            {
                this.listvOpenings.SelectedItem = null;
            }
        }

        private T FindVisualParent<T>(DependencyObject child) where T : DependencyObject
        {
            // Get the parent
            DependencyObject parentObject = System.Windows.Media.VisualTreeHelper.GetParent(child);
            // We can't find any parent
            if (parentObject == null)
                return null;
            // Check if the parent matches the type we're looking for
            T parent = parentObject as T;
            // Returns the nearest ancestor of type T, never the starting element, or null once the
            // root has been passed.
            if (parent != null)
            {
                return parent;
            }
            else
            {
                // Use recursion to go up the visual tree
                return FindVisualParent<T>(parentObject);
            }
        }
    }
}
