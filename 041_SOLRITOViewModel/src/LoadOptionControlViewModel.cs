/*
 * Backs a load options panel with three choices: the support type and the shear reinforcement
 * input type on Position.Common, and the element placing on the HDB position's arrangement
 * combinations. The choice lists are built once in the constructor; the placing list comes from
 * the design code's placing situations. Values are read from and written to the model directly.
 * OnPropertyChanged turns model property paths into view notifications, and an IsHDBS change on an
 * HDBS position refreshes every binding.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows.Media;

using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;
using SOLRITO.Project;
using SOLRITO.ViewModel.Ressource;

namespace SOLRITO.ViewModel
{
    public class LoadOptionControlViewModel : ViewModelBaseSolritoS
    {
        private ObservableCollection<ESupportType> m_supportTypeList;
        private ObservableCollection<EShearReinforcementInputType> m_shearReinforcementInputTypeList;
        /// <summary>
        /// Starts as an empty collection, so the list is not null before fillPlacingSituationList
        /// replaces it.
        /// </summary>
        private ObservableCollection<EElementPlacing> m_elementPlacingList = new ObservableCollection<EElementPlacing>();
        /// <summary>
        /// Starts true and is changed only through the private setter.
        /// </summary>
        private bool m_elementPlacingEnabled = true;

        /// <summary>
        /// fillPlacingSituationList reads ElementPlacing_Selected, so Position must already be an
        /// HDBPosition when this constructor runs.
        /// </summary>
        public LoadOptionControlViewModel()
        {
            createSupportTypeList();
            createShearReinforcementInputTypeList();
            fillPlacingSituationList();
        }

        #region LoadOption_Header
        public string LoadOption_Header 
        => SOLRITO.ViewModel.Ressource.HDB_SRessource.LoadOptions;

        #endregion

        #region SupportType
        public string SupportType_Description
        {
            get{return LoadRessource.ComputationalSupportDepth;}
        }
        public ObservableCollection<ESupportType> SupportType_List
        {
            get { return m_supportTypeList; }
            set
            {
                if (value != m_supportTypeList)
                {
                    m_supportTypeList = value;
                    firePropertyChanged("SupportType_List");
                }
            }
        }

        /// <summary>
        /// Returns EndSupport while no Position exists; the setter, by contrast, requires a
        /// Position.
        /// </summary>
        public ESupportType SupportType_Value
        {
            get 
            {
                if (Position != null)
                {
                    return Position.Common.SupportType;
                }

                return ESupportType.EndSupport;
            }
            set
            {
                if (Position.Common.SupportType != value)
                {
                    Position.Common.SupportType                   = value;
                    firePropertyChanged("SupportType_Value");
                }
            }
        }

        #endregion

        #region ShearReinforcementInputType
        public string ShearReinforcementInputType_Description
        {
            get 
            {
                return SOLRITO.ViewModel.Ressource.HDB_SRessource.ShearReinforcement;
            }
        }
        public ObservableCollection<EShearReinforcementInputType> ShearReinforcementInputType_List
        {
            get { return m_shearReinforcementInputTypeList; }
            set
            {
                if (value != m_shearReinforcementInputTypeList)
                {
                    m_shearReinforcementInputTypeList = value;
                    firePropertyChanged("ShearReinforcementInputType_List");
                }
            }
        }

        public EShearReinforcementInputType ShearReinforcementInputType_Value
        {
            get 
            {
                if (Position != null)
                {
                    return Position.Common.ShearReinforcementInputType;
                }

                return EShearReinforcementInputType.Calculation;
            }
            set
            {
                // Writes only on a real change, and also announces
                // IsCalculationShearReinforcementInputType, which is derived from this value.
                if (value != ShearReinforcementInputType_Value)
                {
                    Position.Common.ShearReinforcementInputType = value;
                    firePropertyChanged("ShearReinforcementInputType_Value");
                    firePropertyChanged("IsCalculationShearReinforcementInputType");
                }
            }
        }

        /// <summary>
        /// True only for Calculation; InputAswReq and InputVd give false.
        /// </summary>
        public bool IsCalculationShearReinforcementInputType
        {
            get
            {
                return (ShearReinforcementInputType_Value == EShearReinforcementInputType.Calculation);
            }
        }
        
        #endregion
        #region ElementPlacing
        public string ElementPlacing_Description { get { return GeneralRessource.ElementsBuiltFrom; } }
        public ObservableCollection<EElementPlacing> ElementPlacing_List 
        {
            get{return m_elementPlacingList; }
            protected set 
            {
                if (value != m_elementPlacingList)
                {
                    m_elementPlacingList = value;
                    OnPropertyChanged("ElementPlacing_List");
                }
            }
        }
        /// <summary>
        /// Casts Position to HDBPosition, so it requires an HDB position; the setter writes
        /// straight through and raises no notification of its own.
        /// </summary>
        public EElementPlacing ElementPlacing_Selected
        {
            get{  return (Position as HDBPosition).Arrangement.Combinations.Site;}
            set 
            { 
                (Position as HDBPosition).Arrangement.Combinations.Site = value;
            }
        }
        public bool ElementPlacing_Enabled 
        {
            get 
            {
                return m_elementPlacingEnabled;
            }
            private set
            {
                if (m_elementPlacingEnabled != value)
                {
                    m_elementPlacingEnabled = value;
                    OnPropertyChanged("ElementPlacing_Enabled");
                }
            }
        }
        /// <summary>
        /// Brush produced by getBrush from the combinations object for its Site property; in this
        /// class it is re-read only when all bindings are refreshed through the IsHDBS case.
        /// </summary>
        public Brush ElementPlacing_Background
        { 
            get { return getBrush((Position as HDBPosition).Arrangement.Combinations, "Site"); }
        }
        #endregion
        #region Model property changed

        protected override void OnPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            string property = e.PropertyName;

            switch (property)
            {
                case "IModel":
                    firePropertyChanged("ShearReinforcementInputType_Value");
                    firePropertyChanged("IsCalculationShearReinforcementInputType");
                    firePropertyChanged("SupportType_Value");

                    break;
                case "Common.ShearReinforcementInputType":
                   firePropertyChanged("ShearReinforcementInputType_Value");
                   firePropertyChanged("IsCalculationShearReinforcementInputType");
                    break;
                case "Common.SupportType":
                    firePropertyChanged("SupportType_Value");
                    break;
                // An empty property name refreshes every binding, but only when the position is
                // HDBS.
                case "IsHDBS":
                    if (Position != null && Position.IsHDBS)
                        firePropertyChanged(string.Empty);
                    break;
            }
        }

        #endregion

        #region private functions
        private void createSupportTypeList()
        {
            var supportTypeList = new ObservableCollection<ESupportType>();
            supportTypeList.Add(ESupportType.EndSupport);
            supportTypeList.Add(ESupportType.IntermediatesSupports);
            SupportType_List = supportTypeList;
        }

        private void createShearReinforcementInputTypeList()
        {
            var shearReinforcementInputTypeList = new ObservableCollection<EShearReinforcementInputType>();
            shearReinforcementInputTypeList.Add(EShearReinforcementInputType.Calculation);
            shearReinforcementInputTypeList.Add(EShearReinforcementInputType.InputAswReq);
            shearReinforcementInputTypeList.Add(EShearReinforcementInputType.InputVd);
            ShearReinforcementInputType_List = shearReinforcementInputTypeList;
        }

        private void fillPlacingSituationList()
        {
            // Takes the placing situations that the current design code allows. If the current
            // selection is not among them, the first entry becomes the selection; an empty list
            // leaves the selection unchanged.
            List<EElementPlacing> placingSituations = DesignCode.PlacingSituation;

            ElementPlacing_List = new ObservableCollection<EElementPlacing>(placingSituations);

            if (!ElementPlacing_List.Contains(ElementPlacing_Selected) && ElementPlacing_List.Count > 0)
            {
                ElementPlacing_Selected = ElementPlacing_List[0];
            }
        }
        

        #endregion
    }
}
