/*
 * Hosts the position input area, switching between a tabbed input view model and an overview input
 * view model and driving the Back/Next buttons that step through the tabs. The constructor
 * subscribes to the options service and the tab view model, chooses the active area from the
 * persisted "InputArea" setting, and sets the height, scroll bar and resize image to match.
 * SwitchInputAreaCommand flips these values and writes the setting back. The "CreatePositions"
 * option decides whether the toolbar's NewPosition command is replaced by the copy command and
 * which buttons are visible, and the validation result enables the calculation button.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

using SOLRITO.ViewModel;
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;
using SellaVia.Data.WPF;
using ASFrame.WPF.Controls;
using SOLRITO.ViewModel.Ressource;
using SOLRITO.Project;


namespace SOLRITO.ViewModel
{
	public class InputViewModel : ViewModelBase, IValidationServiceMessageListener, IServiceListener
	{
		private IOptionsService optionsService;
		private ScrollBarVisibility horizontalScrollBarVisibility;
		private bool calculationEnabled = true;
		private string resizingButtonImageSource = "/HDB.Windows;component/Images/Max.png";
		private ViewModelBase activeInputViewModel;
		private TabInputViewModel tabInputViewModel;
		private OverviewInputViewModel overviewInputViewModel;
		private double? maxHeight = 640;
		/// <summary>
		/// Holds the toolbar's NewPosition command as it was at construction, so it can be restored
		/// when CreatePositions stops being NEW.
		/// </summary>
		private ICommand oldToolBarCommandsNewPosition;

		public InputViewModel()
		{
			optionsService = ApplicationServices.GetInstance().GetService<IOptionsService>();
			if (optionsService != null)
			{
				optionsService.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(optionsService_PropertyChanged);
			}

			ValidationService.Attach(this);
			tabInputViewModel = new TabInputViewModel();
			overviewInputViewModel = new OverviewInputViewModel();
			tabInputViewModel.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(tabInputViewModel_PropertyChanged);

			NextCommand = new Extended.ActionCommand(NextCommand_Execute);
			NextCommand.DisplayText = "Next >";
			NextCommand.Enabled = true;

			BackCommand = new Extended.ActionCommand(BackCommand_Execute);
			BackCommand.DisplayText = "< Back";
			BackCommand.Enabled = false;

			SwitchInputAreaCommand = new Extended.ActionCommand(SwitchInputAreaCommand_Execute);
			SwitchInputAreaCommand.DisplayText = "Switch";

			// This must be captured before the conditional replacement below; otherwise the
			// original command would be lost.
			oldToolBarCommandsNewPosition = ToolBarCommands.NewPosition;


			CopyPositionCommand = new DelegateCommand(CopyPositionCommand_Execute);

			if (optionsService != null &&
				optionsService.CreatePositions.Value == ECreatePositionsWith.NEW)
			{
				ToolBarCommands.NewPosition = CopyPositionCommand;
			}

			// Any stored value other than "Overview", including the "TabPages" default, selects
			// the tabbed input.
			if (SellaVia.Setting.GetValue<string>("Options", "InputArea", "TabPages") == "Overview")
				activeInputViewModel = overviewInputViewModel;
			else
				activeInputViewModel = tabInputViewModel;
			
			if(activeInputViewModel == overviewInputViewModel)
			{
				maxHeight = int.MaxValue;
				horizontalScrollBarVisibility = ScrollBarVisibility.Auto;
				resizingButtonImageSource = "/HDB.Windows;component/Images/Min.png";
			}
			else
			{
				maxHeight = 680;
				horizontalScrollBarVisibility = ScrollBarVisibility.Disabled;
				resizingButtonImageSource = "/HDB.Windows;component/Images/Max.png";
			}
			// Runs after the active area is chosen, because Back and Next are enabled only while
			// the tabbed input is active.
			SetCommandButtonDisplayState();
		}

		#region Properties
		#region HorizontalScrollBarVisibility

		public ScrollBarVisibility HorizontalScrollBarVisibility
		{
			get { return horizontalScrollBarVisibility; }
			set
			{
				if (horizontalScrollBarVisibility != value)
				{
					horizontalScrollBarVisibility = value;
					OnPropertyChanged("HorizontalScrollBarVisibility");
				}
			}
		}
		#endregion

		#region MaxHeight
		public double? MaxHeight
		{
			get { return maxHeight; }
			set
			{
				maxHeight = value;
				OnPropertyChanged("MaxHeight");
			}
		}
		#endregion

		#region ActiveInputViewModel
		public ViewModelBase ActiveInputViewModel
		{
			get { return activeInputViewModel; }
			set
			{
				if (activeInputViewModel != value)
				{
					activeInputViewModel = value;
					OnPropertyChanged("ActiveInputViewModel");
				}
			}
		}
		#endregion

		/// <summary>
		/// Apply is enabled only when neither IsMBControled nor IsAllPlanControled is set.
		/// </summary>
		public bool IsApplyEnabled
		{
			get { return !IsMBControled && !IsAllPlanControled; }
		}

		public override void ModelPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
		{
		}



		#endregion

		#region Commands
		public Extended.ActionCommand NextCommand { get; set; }
		public Extended.ActionCommand BackCommand { get; set; }
		public Extended.ActionCommand SwitchInputAreaCommand { get; set; }
		public DelegateCommand CopyPositionCommand { get; set; }

		/// <summary>
		/// The bool returned by hasNextTab is ignored; the index it reports through out is always
		/// written to TabControlSelectedIndex.
		/// </summary>
		private void NextCommand_Execute(object parameter)
		{
			int tabControlSelectedIndex = 0;
			tabInputViewModel.hasNextTab(out tabControlSelectedIndex);
			tabInputViewModel.TabControlSelectedIndex = tabControlSelectedIndex;
		}

		private void BackCommand_Execute(object parameter)
		{
			int tabControlSelectedIndex = 0;
			tabInputViewModel.hasPreviouseTab(out tabControlSelectedIndex);
			tabInputViewModel.TabControlSelectedIndex = tabControlSelectedIndex;
		}

		/// <summary>
		/// Any change that can alter the current tab or the set of visible tabs recomputes whether
		/// Back and Next are enabled.
		/// </summary>
		private void tabInputViewModel_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
		{
			switch (e.PropertyName)
			{
				case "TabControlSelectedIndex":
				case "DynamicTabItemVisibility":
				case "BondProofTabItemVisibility":
					SetCommandButtonDisplayState();
					break;
			}
		}
		#region Button Command Helper

		/// <summary>
		/// getCurrentTabIncides is called before the two queries. In the overview both buttons are
		/// disabled, and the tab index out values are discarded.
		/// </summary>
		private void SetCommandButtonDisplayState()
		{
			tabInputViewModel.getCurrentTabIncides();

			int tabIndex = 0;
			bool isTabInputModelActive = activeInputViewModel == tabInputViewModel;
			BackCommand.Enabled = isTabInputModelActive ? tabInputViewModel.hasPreviouseTab(out tabIndex) : false;
			NextCommand.Enabled = isTabInputModelActive ? tabInputViewModel.hasNextTab(out tabIndex) : false;
		}

		/// <summary>
		/// Persisting the choice makes the next constructor start in the same area. ZoomAll runs
		/// last, after the layout values have changed.
		/// </summary>
		private void SwitchInputAreaCommand_Execute(object parameter)
		{
			if (activeInputViewModel == tabInputViewModel)
			{
				MaxHeight = int.MaxValue;
				ActiveInputViewModel = overviewInputViewModel;
				HorizontalScrollBarVisibility = ScrollBarVisibility.Auto;
				ResizingButtonImageSource = "/HDB.Windows;component/Images/Min.png";

				SellaVia.Setting.SetValue("Options", "InputArea", "Overview");
			}
			else
			{
				MaxHeight = 640;
				ActiveInputViewModel = tabInputViewModel;
				HorizontalScrollBarVisibility = ScrollBarVisibility.Disabled;
				ResizingButtonImageSource = "/HDB.Windows;component/Images/Max.png";

				SellaVia.Setting.SetValue("Options", "InputArea", "TabPages");
			}

			SetCommandButtonDisplayState();

			IGraphicService graphicService = ApplicationServices.getSingletonService<IGraphicService>();
			if (graphicService != null)
			{
				graphicService.ZoomAll();
			}
		}
		#endregion

		/// <summary>
		/// Changing the option also raises the button visibility and column span properties,
		/// because these are derived from it.
		/// </summary>
		private void optionsService_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
		{
			if (e.PropertyName == "CreatePositions")
			{
				if (optionsService != null && optionsService.CreatePositions.Value == ECreatePositionsWith.NEW)
				{
					ToolBarCommands.NewPosition = CopyPositionCommand;
				}
				else
				{
					ToolBarCommands.NewPosition = oldToolBarCommandsNewPosition;
				}
				OnPropertyChanged("SeperateButton_Visibility");
				OnPropertyChanged("NonSeperateButton_Visibility");
				OnPropertyChanged("Calculation_ColumnSpan");

				// In NEW mode, an empty data element root gets the current model added as a
				// structure element.
				if (optionsService.CreatePositions.Value == ECreatePositionsWith.NEW)
				{
					IDataElementService dataElementService = ApplicationServices.GetInstance().GetService<IDataElementService>();
					if (dataElementService.Root.RootComponent.List.Count == 0)
					{
						dataElementService.Add(ViewController.Model as SellaVia.Data.StructureElement);
					}
				}

			}
		}

		private void CopyPositionCommand_Execute(object parameter)
		{
			ApplicationServices.GetInstance().GetService<IDataElementService>().CopyDataElement();
		}
		#endregion

		#region IValidationServiceMessageListener Members

		/// <summary>
		/// Mirrors the validation service's IsSuccess, so calculation is enabled only after
		/// successful validation.
		/// </summary>
		public void OnMessageChanged(object sender, EventArgs args)
		{
			Calculation_Enabled = ValidationService.IsSuccess;
		}

		#endregion

		#region Presentation
		#region ButtonContent
		public string ResizingButtonImageSource
		{
			get { return resizingButtonImageSource; }
			private set
			{
				if (resizingButtonImageSource != value)
				{
					resizingButtonImageSource = value;
					OnPropertyChanged("ResizingButtonImageSource");
				}
			}
		}

		/// <summary>
		/// Builds a new array on each read in a fixed order: Back, Calculation, Apply, Forward,
		/// CopyPosition, NewPosition.
		/// </summary>
		public string[] ButtonContent
		{
			get { return new string[] { GeneralRessource.Back, GeneralRessource.Calculation, 
            GeneralRessource.Apply , GeneralRessource.Forward, GeneralRessource.CopyPosition, GeneralRessource.NewPosition}; }
		}
		#endregion

		public bool Calculation_Enabled
		{
			get { return calculationEnabled; }
			private set
			{
				if (value != calculationEnabled)
				{
					calculationEnabled = value;
					OnPropertyChanged("Calculation_Enabled");
				}
			}

		}

		/// <summary>
		/// Visible only when an options service exists and CreatePositions is NEW;
		/// NonSeperateButton_Visibility is always the opposite.
		/// </summary>
		public Visibility SeperateButton_Visibility
		{
			get
			{
				if (optionsService != null)
				{
					if (optionsService.CreatePositions.Value != ECreatePositionsWith.NEW)
					{
						return Visibility.Collapsed;
					}
					return Visibility.Visible;
				}
				return Visibility.Collapsed;
			}
		}

		public Visibility NonSeperateButton_Visibility
		{
			get
			{
				if (optionsService != null)
				{
					if (optionsService.CreatePositions.Value != ECreatePositionsWith.NEW)
						return Visibility.Visible;
					return Visibility.Collapsed;
				}
				return Visibility.Visible;
			}
		}

		/// <summary>
		/// Derived from NonSeperateButton_Visibility: the span is 1 when that button is visible and
		/// 3 otherwise.
		/// </summary>
		public int Calculation_ColumnSpan
		{
			get
			{
				if (NonSeperateButton_Visibility == Visibility.Visible)
					return 1;
				return 3;
			}
		}
		#endregion
	}
}
