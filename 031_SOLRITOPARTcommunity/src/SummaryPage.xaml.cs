/*
 * Shows the parts list built from the positions collected by the export service. Each time the
 * page loads, the view model builds a new PartsList from the service's positions and stores it
 * back on the service. It then raises change for both list properties so the bound tables reload.
 * The header and caption properties only pass resource strings through.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.ComponentModel;
using System.Xml.Serialization;

using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.PARTcommunity.Properties;

namespace SOLRITO.PARTcommunity
{
    internal class SummaryPageViewModel : INotifyPropertyChanged
    {
        #region properties

        /// <summary>
        /// Fetched from the application services registry at construction; the as cast leaves it
        /// null when the registered service is not a PARTcommunityExportService.
        /// </summary>
        private PARTcommunityExportService m_listService;

        public event PropertyChangedEventHandler PropertyChanged;

        public String Positions_Description
        {
            get { return Resources.Positions; }
        }

        public String Summary_Description
        {
            get { return Resources.Summary; }
        }

        public String Number_Header
        {
            get { return Resources.No; }
        }

        public String Pos_Header
        {
            get { return Resources.Position; }
        }

        public String Count_Header
        {
            get { return Resources.Count; }
        }

        
        public String CombinationsPerPosition_Header
        {
            get { return Resources.CombPerLocation; }
        }

        public String Marking_Header
        {
            get { return Resources.Marking; }
        }

        public String CombinationsPerPositionTotal_Header
        {
            get { return Resources.NoCombTotal; }
        }

        public String CombinationsSumTotal_Header
        {
            get { return Resources.NoCombTotal; }
        }


        public List<IPartsListSinglePositions> PartsListSinglePositionsList
        {
            get
            {
                // Null until the page has loaded once, or when no service was found, so a binding
                // shows an empty table instead of failing.
                if (m_listService != null && m_listService.PartsListy != null)
                    return m_listService.PartsListy.PartsListSinglePositionsList;
               
                return null;
            }
        }

        public List<IPartsListSumOfPositions> PartsListSumOfPositionsList
        {
            get
            {
                if (m_listService != null && m_listService.PartsListy != null)
                    return m_listService.PartsListy.PartsListSumOfPositionsList;

                return null;
            }
        }
        #endregion
        #region constructors
        public SummaryPageViewModel()
        {
            m_listService = ApplicationServices.GetInstance().GetService(typeof(IPARTcommunityExportService)) as PARTcommunityExportService;
            
        }

        #endregion
        #region methods
        public String Export_Header
        {
            get
            {
                return "Export";
            }
        }
        
        internal void OnLoaded(object sender, RoutedEventArgs e)
        {
            // The positions are those that TreeViewItemViewModel adds and removes as its check
            // state changes, so the list reflects the ticks made before Next was pressed.
            PartsList partsList = new PartsList(m_listService.Positions);
            m_listService.PartsListy = partsList;
                            
            // Both names must match the property names exactly; the bound tables re-read the lists
            // only when these events fire.
            firePropertyChangedEvent("PartsListSinglePositionsList");     
            firePropertyChangedEvent("PartsListSumOfPositionsList");
        }
        
        
        private void firePropertyChangedEvent(String propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        #endregion 
        

    }

    /// <summary>
    /// The wizard's second page: the parts list of the ticked positions, made each time the page
    /// is shown.
    /// </summary>
    internal partial class SummaryPage : UserControl
    {
        public SummaryPage()
        {
            var vm = new SummaryPageViewModel();
            DataContext = vm;
            // WPF raises Loaded every time the control re-enters the visual tree, which happens
            // whenever the wizard's border is given this page again after a Back step.
            Loaded += vm.OnLoaded;
            InitializeComponent();
        }
    }
}
