/*
 * Shows a view model's validation messages in a list view and passes double-clicked messages back
 * to the view model. The list is rebuilt from the view model's items each time the view model
 * reports an "Items_Value" change.
 */
using SOLRITO.Contracts;
using SOLRITO.ViewModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace SOLRITO.Windows
{
    /// <summary>
    /// Interaction logic for ValidationListView.xaml
    /// </summary>
    public partial class ValidationListView : InputPageBase
    {
        #region Constructors
        public ValidationListView() : base(new ValidationListViewModel())
        {
            InitializeComponent();

            ViewModel<ValidationListViewModel>().PropertyChanged += OnViewModelPropertyChanged;

            DoUpdate();
        }
        #endregion

        #region ViewModel Property Changed Event Handling
        void OnViewModelPropertyChanged(object sender,System.ComponentModel.PropertyChangedEventArgs e)
        {
            // The name is compared as a plain string, so renaming the view model property without
            // changing it here stops the list from refreshing.
            if(e.PropertyName == "Items_Value")
            {
                fillListView();
            }
        }
        #endregion

        #region Private Methods
        private void fillListView()
        {

            var items = ViewModel<ValidationListViewModel>().Items_Value;
            // Clearing first keeps repeated changes from adding duplicate rows. Each message is
            // wrapped in its own ListViewItem, whose Content the double-click handler reads back.
            m_listView.Items.Clear();
            for (int i = 0; i < items.Count; i++)
            {
                IValidationDisplayMessage msg = items[i];
                ListViewItem item = new ListViewItem();
                item.Content = msg;
                m_listView.Items.Add(item);
            }
        }
        #endregion

        #region Event Hanlder
        private void m_listView_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            // Only a selected item that is a ListViewItem holding an IValidationDisplayMessage is
            // forwarded; anything else, including no selection, is ignored.
            ListViewItem item = m_listView.SelectedItem as ListViewItem;
            if(item!=null )
            {
                IValidationDisplayMessage msg = item.Content as IValidationDisplayMessage;
                if ( msg != null)
                {
                    ViewModel<ValidationListViewModel>().OnMessageDoubleClicked(sender, msg);
                }
            }
            
        }
        #endregion
    }
}
