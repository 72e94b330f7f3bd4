/*
 * Runs a two-step export dialog: the window shows the page the view model points at, and the view
 * model keeps the page index, the button captions and the button states. Each button click first
 * moves the index and then the window re-reads the current page into its border, because the view
 * model raises no change for the page itself. Stepping forward from the last page does not move
 * the index but raises Finished, which ends the dialog with a true result. Cancel ends it with
 * false.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.ComponentModel;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.PARTcommunity.Ressources;


namespace SOLRITO.PARTcommunity
{
    /// <summary>
    /// Interaction logic for ExportWizard.xaml
    /// </summary>
    public partial class ExportWizard : Window
    {
        private ExportWizardViewModel vm;

        public ExportWizard(Object parameter)
        {
            // The view model is made and set as the data context before the XAML is loaded, so the
            // button captions and states bind to it from the start.
            vm = new ExportWizardViewModel(parameter);
            this.DataContext = vm;
            InitializeComponent();
            vm.Finished += new EventHandler(vm_Finished);            
            SetContentElement();
        }

        private void vm_Finished(object sender, EventArgs e)
        {
            // Setting DialogResult works only when the window was opened with ShowDialog.
            DialogResult = true;
            this.Close();
        }

        private void SetContentElement()
        {
            mainBorder.Child = vm.ContentElement;
        }

        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
            this.Close();
        }

        private void BackButton_Click(object sender, RoutedEventArgs e)
        {
            vm.Back();
            // The page is re-read after every step; Back on the first page leaves the index at 0,
            // so the same page is put back.
            SetContentElement();
        }

        private void NextButton_Click(object sender, RoutedEventArgs e)
        {
                vm.Next();
                // After Next on the last page, the Finished handler has already closed the window,
                // and the page set here is still the last one.
                SetContentElement();
        }
    }


    internal class ExportWizardViewModel : INotifyPropertyChanged
    {
        #region properties

        public event PropertyChangedEventHandler PropertyChanged;
        public event EventHandler Finished;
        private int index;
        private List<UIElement> contentElements = new List<UIElement>();

        public ExportWizardViewModel(Object parameter)
        {
            // TreeViewPage gets the constructor parameter and the summary page takes none; their
            // order here is the order of the wizard's steps.
            contentElements.Add(new TreeViewPage(parameter));
            contentElements.Add(new SummaryPage());
        }

        public String Title
        {
            get { return "PARTcommunity Export"; }
        }

        public String Cancel_Description
        {
            get
            {
                return WizardRessource.Cancel;
            }
        }

        public String Next_Description
        {
            get
            {
                // With two pages, index 0 shows the Next caption and index 1 shows the Close
                // caption, because the next step from there finishes.
                if (index >= contentElements.Count - 1)
                    return WizardRessource.Close;
                else
                    return WizardRessource.Next;
            }
        }

        public Boolean Next_IsEnabled
        {
            get
            {
                return index < contentElements.Count;
            }
        }

        public String Back_Description
        {
            get
            {
                return WizardRessource.Back;
            }
        }

        public bool Back_IsEnabled
        {
            get
            {
                return index > 0;
            }
        }

        

        public UIElement ContentElement
        {
            get { return contentElements[index]; }
        }

        #endregion
        #region helper methods

        private int Index
        {
            get
            {
                return index;
            }
            set
            {
                // Only values from 0 to Count-1 move the index. Count itself (Next on index 1 of 2
                // gives 2) raises Finished and keeps the index. -1 (Back on the first page) is
                // dropped, so ContentElement never indexes out of range.
                if (value > -1 && value < contentElements.Count)
                {
                    index = value;
                    firePropertyChangedEvent("Next_Description");
                    firePropertyChangedEvent("Back_IsEnabled");
                }
                else if (value == contentElements.Count)
                {
                        fireFinished();
                }
                
            }
        }

        public void Next()
        {
            Index++;
        }

        public void Back()
        {
            Index--;
        }
        #endregion
        #region events

        protected void firePropertyChangedEvent(String propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        protected void fireFinished()
        {
            if (Finished != null)
                Finished(this, EventArgs.Empty);
        }

        #endregion  

    }
}
