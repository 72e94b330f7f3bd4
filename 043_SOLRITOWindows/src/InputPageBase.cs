using System;
using System.Windows;
using System.Windows.Controls;
using SOLRITO.ViewModel;

namespace SOLRITO.Windows
{
    /// <summary>
    /// Base of the input pages: its view model is its DataContext. The page shows every value anew
    /// (DoUpdate) when the view model raises Update; the view model follows the services only while
    /// the page is loaded.
    /// </summary>
    public class InputPageBase : UserControl
    {
        private ViewModelBase m_viewModel;

        public InputPageBase()
        {
            Loaded += (sender, e) => m_viewModel?.attach();
            Unloaded += (sender, e) => m_viewModel?.detach();
        }

        public InputPageBase(ViewModelBase viewModel)
            : this()
        {
            Init(viewModel);
        }

        /// <summary>
        /// Makes the view model the page's own, also one that the XAML has set as DataContext.
        /// </summary>
        public void Init(ViewModelBase viewModel)
        {
            if (m_viewModel != null)
                m_viewModel.Update -= OnViewModelUpdate;
            m_viewModel = viewModel;
            if (DataContext != viewModel)
                DataContext = viewModel;
            if (m_viewModel != null)
                m_viewModel.Update += OnViewModelUpdate;
        }

        /// <summary>
        /// The page's view model as T; null before Init or for a view model of another type.
        /// </summary>
        public T ViewModel<T>() where T : ViewModelBase
        {
            return m_viewModel as T;
        }

        /// <summary>
        /// Setting the same DataContext again would change nothing, so it goes through null: every
        /// binding of the page reads its value anew.
        /// </summary>
        protected void DoUpdate()
        {
            object dataContext = DataContext;
            DataContext = null;
            DataContext = dataContext;
        }

        private void OnViewModelUpdate(object sender, EventArgs e)
        {
            DoUpdate();
        }
    }
}
