/*
 * Presents static-load input as a left and a right side, each handled by a side view model built
 * from Position.Loads.Left or Position.Loads.Right. The side view models are created in the
 * constructor when a Position exists and rebuilt on each "IModel" property change. Their setters
 * detach the outgoing instance and attach the incoming one. Support-type changes only re-announce
 * IsSplittedLoads_Value.
 */
using System.ComponentModel;
using SOLRITO.ViewModel.Ressource;
using SOLRITO.Contracts.HDBS;
using SOLRITO.Results;

namespace SOLRITO.ViewModel
{
    public class StaticLoadsSInputControlViewModel : ViewModelBaseSolritoS
    {
        public StaticLoadsSInputControlViewModel()
        {
            if (Position != null && Position is not null)
            {
                LeftSide_ViewModel = new StaticLoadsSSideInputControlViewModelLeft(Position.Loads.Left, true);
                RightSide_ViewModel = new StaticLoadsSSideInputControlViewModelRight(Position.Loads.Right, false);
            }
        }


        public string StaticLoad_Header => LoadRessource.StaticLoadsHeader;
        /// <summary>
        /// True only when the support type is IntermediatesSupports; any other support type gives
        /// false.
        /// </summary>
        public bool IsSplittedLoads_Value => Position.Common.SupportType == ESupportType.IntermediatesSupports;

        public string LeftSide_Header => HDB_SRessource.LoadOptionLeftSide;
        public string RightSide_Header => HDB_SRessource.LoadOptionRightSide;
        private StaticLoadsSSideInputControlViewModelLeft m_leftSideViewModel;
        public StaticLoadsSSideInputControlViewModelLeft LeftSide_ViewModel
        {
            get => m_leftSideViewModel;
            set
            {
                // Compares references, so assigning the same instance does nothing and raises no
                // notification. Detaching before the swap and attaching after leaves only the
                // current instance attached.
                if (value != LeftSide_ViewModel)
                {
                    LeftSide_ViewModel?.detach();
                    m_leftSideViewModel = value;
                    LeftSide_ViewModel?.attach();
                    firePropertyChanged(nameof(LeftSide_ViewModel));
                }                  
            }
        }

        private StaticLoadsSSideInputControlViewModelRight m_rightSideViewModel;
        public StaticLoadsSSideInputControlViewModelRight RightSide_ViewModel
        {
            get => m_rightSideViewModel;
            set
            {
                if (value != RightSide_ViewModel)
                {
                    RightSide_ViewModel?.detach();
                    m_rightSideViewModel = value;
                    RightSide_ViewModel?.attach();
                    firePropertyChanged(nameof(RightSide_ViewModel));
                }
                    
            }
        }






        protected override void OnPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Runs for every property name, including ones the switch below ignores.
            IsEnabled = true;

            switch (e.PropertyName)
            {
                case "IModel":
                    // Assigning through the properties detaches the previous side view models
                    // before the new ones are attached.
                    LeftSide_ViewModel = new StaticLoadsSSideInputControlViewModelLeft(Position.Loads.Left, true);
                    RightSide_ViewModel = new StaticLoadsSSideInputControlViewModelRight(Position.Loads.Right, false);                    
                    // A new model may carry a different support type, so the flag is re-announced
                    // here as well.
                    firePropertyChanged(nameof(IsSplittedLoads_Value));
                    break;

                case "Common.SupportType":
                    firePropertyChanged(nameof(IsSplittedLoads_Value));
                    break;
            };
        }
    }
}
