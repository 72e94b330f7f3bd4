/*
 * Backs the main menu view: it exposes localized captions and tooltips, visibility flags and
 * commands for the view to bind to, and keeps them in step with several application services
 * fetched through ApplicationServices. The constructor wires handlers to the calculation,
 * load/save, plus, reinforcement grid and data root services, then builds the language list and
 * the design code groups and reads the current unit case. State flows both ways: setters such as
 * IsCaseN, SelectedDesignCodeGroup and PLUSVERSION_IsChecked write into the position or a service,
 * while ModelPropertyChanged and the service handlers re-read that state and raise PropertyChanged
 * so the bindings refresh. The case flags and the Case10, Case101 and SIA form visibilities are
 * derived from the position's UnitCase and DesignCode by setCurrentCase and setDesignCode.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media.Imaging;
using ASFrame.IO;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using SOLRITO.ViewModel;
using ASFrame.WPF.Controls;
using SOLRITO.ViewModel.Ressource;
using SOLRITO.Windows.Host.Properties;
using SellaVia.Common;
using SellaVia.Data;
using SellaVia.Design;
using SellaVia.Globalization;
using SellaVia.WPF.Controlls;
using IDesignCodeService = SOLRITO.Contracts.IDesignCodeService;

namespace SOLRITO.Windows.Host.ViewModels
{
	// user class =====================================================================
	// user class
	// user class =====================================================================
	internal class MenuViewModel : ViewModelBase
	{
		/// <summary>
		/// The order of steps matters here. designCodeService, plusService and position are all
		/// assigned before CreateDesignCodeGroups, because DesignCodes and the
		/// SelectedDesignCodeGroup setter read them. setCurrentCase runs last so the case flags
		/// match the model at construction time.
		/// </summary>
		public MenuViewModel()
		{
			// loadSaveService is still null at this point, so the title gets only the prefix and
			// the assembly description. The file name is appended later, when loadSaveService
			// reports FileName or FileWasSavedAs.
			SetWindowText();

			Calculation = ApplicationServices.GetInstance().GetService(typeof (ICalculationService)) as ICalculationService;

			if (Calculation != null)
			{
				// isCleared gates whether CalculationSelectionbCommand can execute. Cleared sets
				// it and Calculated resets it, so the command is enabled only after a calculation
				// that has not been cleared since.
				Calculation.Cleared += delegate { isCleared = true; };
				Calculation.Calculated += delegate { isCleared = false; };
			}

			// Assigning through the property setter also subscribes OnLanguageChanged to the
			// command's Executed event.
			LanguageChangeCommand = SOLRITO.Windows.Commands.CommandProvider.cmdCultureChange;
			InitializeCountries();

			loadSaveService = Factory.GetLoadSaveService();
			// The handler updates the title and the selected ribbon index when file events arrive.
			loadSaveService.PropertyChanged += loadSaveService_PropertyChanged;
			viewController = ApplicationServices.getSingletonService<SOLRITO.Contracts.IViewController>();
			designCodeService = ApplicationServices.GetInstance().GetService(typeof (IDesignCodeService)) as IDesignCodeService;

			// The view controller's current model is cached here. ModelPropertyChanged replaces it
			// when "IModel" changes.
			position = viewController.Model as SOLRITO.Contracts.IPosition;
			// hdbdata drives the visibilities that depend on ProgramMode. Its PropertyChanged is
			// reached through the StructureData cast.
			hdbdata = ApplicationServices.getSingletonService<SOLRITO.Contracts.IDataElementService>().Root as HdbData;
			if (hdbdata != null)
				((StructureData) hdbdata).PropertyChanged += hdbdata_PropertyChanged;

			plusService = ApplicationServices.GetInstance().GetService(typeof (IPlusService)) as IPlusService;
			if (plusService != null)
				plusService.PropertyChanged += plusService_PropertyChanged;

			allPlanService = ApplicationServices.GetInstance().GetService(typeof (IAllPlanService)) as IAllPlanService;
			optionsService = ApplicationServices.GetInstance().GetService(typeof (IOptionsService)) as IOptionsService;

			reinforcementGridService = ApplicationServices.getSingletonService<IReinforcementGridService>();
			if (reinforcementGridService != null)
			{
				ReinforcementGridCommand = new DelegateCommand(o => reinforcementGridService.ShowReinforcementGridOptionsDialog());
				// Maps the service's property names, spelled "Visble", onto this view model's
				// checkbox properties. A change made anywhere else then refreshes the bound
				// checkboxes.
				reinforcementGridService.PropertyChanged += delegate(object s, PropertyChangedEventArgs e)
					{
						switch (e.PropertyName)
						{
							case "Reinforcement2DVisble":
								OnPropertyChanged("ReinforcementGrid_2D_IsChecked");
								break;
							case "Reinforcement3DVisble":
								OnPropertyChanged("ReinforcementGrid_3D_IsChecked");
								break;
						}
					};
			}

			// A throwaway WinForms control supplies a Graphics object for reading the screen's
			// horizontal DPI. For example, 120 DPI sets _isHighDPI, while exactly 96 stays under
			// the 96.1 threshold and leaves it false. The using blocks dispose both objects.
			using (System.Windows.Forms.Control c = new System.Windows.Forms.Control())
			using (Graphics g = c.CreateGraphics())
				_isHighDPI = g.DpiX > 96.1;

			// The export service is resolved on each execution, not at construction. If none is
			// registered, the ?. makes the command do nothing.
			RARTcommunityCommand = new DelegateCommand(o =>
			{
				var s = ApplicationServices.getSingletonService<IPARTcommunityExportService>();
				s?.Show(null);
			});

			// Finds the registered plug-in named "CalculationSelector" and activates it with the
			// application services. A missing service, list or plug-in turns execution into a
			// no-op. The can-execute lambda needs a calculation service that is not cleared and
			// whose Status.OK is true.
			CalculationSelectionbCommand = new DelegateCommand(o =>
				{
					var s = ApplicationServices.GetInstance().GetService(typeof (IPlugInService)) as IPlugInService;
					if (s == null || s.List == null)
						return;

					var p = s.List.Where(n => n.Name == "CalculationSelector").FirstOrDefault();
					p?.PlugIn.Activate(ApplicationServices.GetInstance());
				}, e => (!isCleared && Calculation != null && Calculation.Status.OK));


			// Builds the groups from DesignCodes and selects the one holding
			// designCodeService.Code. Through the SelectedDesignCodeGroup setter, this also writes
			// that code's ID into position.Common.DesignCode.
			CreateDesignCodeGroups();

			setCurrentCase();
		}

		// properties
		// properties
		// properties

		public IList<Country> CountryList
		{
			get { return m_countries; }
		}

		/// <summary>
		/// The setter moves the OnLanguageChanged subscription from the old command to the new one,
		/// so only the current command triggers refreshes. Assigning the same instance again does
		/// nothing.
		/// </summary>
		public ILanguageChangeCommand LanguageChangeCommand
		{
			get { return m_languageChangeCommand; }
			protected set
			{
				if (value == m_languageChangeCommand) return;

				if (m_languageChangeCommand != null)
				{
					m_languageChangeCommand.Executed -= OnLanguageChanged;
				}

				m_languageChangeCommand = value;

				if (m_languageChangeCommand != null)
				{
					m_languageChangeCommand.Executed += OnLanguageChanged;
				}
			}
		}
		/// <summary>
		/// Read from the UI culture, whereas TenderSpecification_Visibility checks CurrentCulture.
		/// </summary>
		public String CurrentCulture
		{
			get { return Thread.CurrentThread.CurrentUICulture.Name; }
		}

		/// <summary>
		/// These description getters read the resource on every call. Raising PropertyChanged after
		/// a culture switch, as OnLanguageChanged does, is enough for the view to show the new
		/// language.
		/// </summary>
		public String File_Description
		{
			get { return Text.File; }
		}

		public String Open_Description
		{
			get { return Text.Open; }
		}

		public String Save_Description
		{
			get { return Text.Save; }
		}

		public String SaveAs_Description
		{
			get { return Text.SaveAs; }
		}

		public String Print_Description
		{
			get { return Text.Print; }
		}

		public String PrintExport_Description
		{
			get { return Text.PrintExport; }
		}

		public String Preview_Description
		{
			get { return Text.Preview; }
		}

		public String Recent_Description
		{
			get { return Text.Recent; }
		}
		public String New_Description
		{
			get { return Text.New; }
		}

		public String Help_Description
		{
			get { return Text.Help; }
		}

		public String Exit_Description
		{
			get { return Text.Exit; }
		}

		public String Project_Description
		{
			get { return Text.Project; }
		}

		public String Output_Description
		{
			get { return Text.Output; }
		}
		public String MergePrint_Description
		{
			get { return Text.MergePrint; }
		}

		public String MergePreview_Description
		{
			get { return Text.MergePreview; }
		}

		public String PageSettings_Description
		{
			get { return Text.PageSettings; }
		}

		public String PartsList_Description
		{
			get { return Text.PartsList; }
		}

		public String OrderList_Description
		{
			get { return Text.OrderList; }
		}

		public String TenderSpecification_Description
		{
			get { return Text.TenderSpecification; }
		}

		public String Input_Description
		{
			get { return Text.Input; }
		}

		public String Position_Description
		{
			get { return Text.Position; }
		}

		public String Design_Description
		{
			get { return Text.Design; }
		}

		public String Language_Description
		{
			get { return Text.Language; }
		}

		public String Themes_Description
		{
			get { return Text.Themes; }
		}

		public String View_Description
		{
			get { return Text.View; }
		}

		public String Layout_Description
		{
			get { return Text.Layout; }
		}
		public String Tools_Description
		{
			get { return Text.Tools; }
		}

		/// <summary>
		/// Returns the same Text.Tools string as Tools_Description.
		/// </summary>
		public String ToolsTab_Description
		{
			get { return Text.Tools; }
		}

		public String Registration_Description
		{
			get { return Text.Registration; }
		}

		public String Options_Description
		{
			get { return Text.Options; }
		}

		public String PlugIns_Description
		{
			get { return Text.PlugIns; }
		}

		public String Search_Description
		{
			get { return Text.Search; }
		}

		public String Index_Description
		{
			get { return Text.Index; }
		}

		public String Content_Description
		{
			get { return Text.Content; }
		}

		public String Contact_Description
		{
			get { return Text.Contact; }
		}

		public String Update_Description
		{
			get { return Text.Update; }
		}

		public String Info_Description
		{
			get { return Text.Info; }
		}
		public String Application1Log_Description
		{
			// Text.Application1Log is used as a format string, with "HDB" as its only argument.
			get { return string.Format(Text.Application1Log, "HDB"); }
		}

		public String Plus_Description
		{
			get { return Text.Plus; }
		}
		public String PlusVersion_Description
		{
			get { return Text.PlusVersion; }
		}
		public String Edit_Description
		{
			get { return Text.Edit; }
		}
		public String CalculationBase_Description
		{
			get { return Text.CalculationBase; }
		}

		public String DesignCode_NA_Description
		{
			get { return "NA"; }
		}
		public String Calculation_Description
		{
			get { return Text.Calculation; }
		}
		public String System_Description
		{
			get { return Text.System; }
		}
		public String NewCalculation_Description
		{
			get { return Text.NewCalculation; }
		}
		public String DeleteResults_Description
		{
			get { return Text.DeleteResults; }
		}
		public String ApplyPosition_Description
		{
			get { return Text.ApplyPosition; }
		}
		public String CADExport_Description
		{
			get { return "2D-DXF Export"; }
		}
		public String DefaultLayout_Description
		{
			get { return Text.DefaultLayout; }
		}

		public String OldLayout_Description
		{
			get { return Text.OldLayout; }
		}

		public String LoadLayout_Description
		{
			get { return Text.LoadLayout; }
		}

		public String SaveLayout_Description
		{
			get { return Text.SaveLayout; }
		}
		public String FormsAndDatasheets
		{
			get { return Text.DataSheets; }
		}
		public String PDFOrderFromHDB_Description
		{
			get { return GeneralRessource.PDFOrderFromHDB; }
		}
		public String PDFOrderFromShearRail_Description
		{
			get { return GeneralRessource.PDFOrderFromShearRail; }
		}
		public String PDFOrderFromEuropilz_Description
		{
			get { return GeneralRessource.PDFOrderFromEuropilz; }
		}
		public String PDFDataSheed_Description
		{
			get { return GeneralRessource.PDFDataSheed; }
		}
		public String PDFOrderForms_Description
		{
			get { return GeneralRessource.PDFOrderForms; }
		}
		public String ExcelOrderFromHDB_Description
		{
			get { return GeneralRessource.ExcelOrderFromHDB; }
		}
		public String ExcelOrderFromShearRail_Description
		{
			get { return GeneralRessource.ExcelOrderFromShearRail; }
		}
		public String ExcelOrderFromEuropilz_Description
		{
			get { return GeneralRessource.ExcelOrderFromEuropilz; }
		}
		public String ExcelDataSheed_Description
		{
			get { return GeneralRessource.ExcelDataSheed; }
		}
		public String ExcelOrderForms_Description
		{
			get { return GeneralRessource.ExcelOrderForms; }
		}
		public String ReinforcementGrid_Description
		{
			get { return Resources.ReinforcementGrid; }
		}

		public String ReinforcementGrid_2D_Description
		{
			get { return Resources.ViewIn2D; }
		}

		public String ReinforcementGrid_3D_Description
		{
			get { return Resources.ViewIn3D; }
		}
		public String ReinforcementGrid_Edit_Description
		{
			get { return Resources.EditOptions; }
		}

		public String PARTcommunityExport_Description
		{
			get { return Text.PARTcommunityExport; }
		}
		public String CalculationSelection_Description
		{
			get { return Resources.CalculationSelection; }
		}

		/// <summary>
		/// Collapsed when position.IsHDBS is true. Otherwise the position is cast to HDBPosition,
		/// and the entry shows only for Arrangement.Art three, four or five; for example, four
		/// gives Visible and any other value gives Collapsed. ModelPropertyChanged refreshes it on
		/// "Arrangement.Art" and "IsHDBS".
		/// </summary>
		public Visibility CalculationSelection_Visibility
		{
			get
			{
				if (position.IsHDBS)
					return Visibility.Collapsed;
				var hdbPos = (HDBPosition) position;

				switch (hdbPos.Arrangement.Art)
				{
					case HDBArt.three:
					case HDBArt.four:
					case HDBArt.five:
						return Visibility.Visible;
					default:
						return Visibility.Collapsed;
				}
			}
		}

		/// <summary>
		/// Despite its name this is a bool, and it returns false when no plus service is
		/// registered.
		/// </summary>
		public Boolean PLUSVERSION_Visibility
		{
			get
			{
				if (plusService == null) return false;
				return plusService.IsUnlock;
			}
		}

		/// <summary>
		/// The getter falls back to false without a plus service. The setter raises PropertyChanged
		/// with an empty name, which WPF treats as "all properties changed", because the plus state
		/// feeds others such as PrintExport_Visibility and DesignCodes.
		/// </summary>
		public Boolean PLUSVERSION_IsChecked
		{
			get
			{
				if (plusService == null) return false;
				return plusService.Enabled;
			}
			set
			{
				if (plusService != null)
				{
					plusService.Enabled = value;
					OnPropertyChanged(string.Empty);
				}
			}
		}

		/// <summary>
		/// The setter raises the notification even when the same instance is assigned again.
		/// </summary>
		public IEnumerable<DesignCodesGroupViewModel> DesignCodeGroups
		{
			get { return designCodeGroups; }
			set
			{
				designCodeGroups = value;
				OnPropertyChanged("DesignCodeGroups");
			}
		}

		/// <summary>
		/// Moves the PropertyChanged subscription from the old group to the new one, so only
		/// choices made inside the current group reach the service. A non-null group pushes its
		/// SelectedDesignCode.ID to both designCodeService and position.Common.DesignCode. Null
		/// only detaches the handler.
		/// </summary>
		public DesignCodesGroupViewModel SelectedDesignCodeGroup
		{
			get { return selectedDesignCodeGroup; }
			set
			{
				if (selectedDesignCodeGroup != value)
				{
					if (selectedDesignCodeGroup != null)
						selectedDesignCodeGroup.PropertyChanged -= selectedDesignCodeGroup_PropertyChanged;

					selectedDesignCodeGroup = value;

					if (selectedDesignCodeGroup != null)
						selectedDesignCodeGroup.PropertyChanged += selectedDesignCodeGroup_PropertyChanged;

					if (selectedDesignCodeGroup != null)
					{
						this.designCodeService.SetCodeAsString(selectedDesignCodeGroup.SelectedDesignCode.ID);
						position.Common.DesignCode = selectedDesignCodeGroup.SelectedDesignCode.ID;
					}

					OnPropertyChanged("SelectedDesignCodeGroup");
				}
			}
		}

		/// <summary>
		/// Any property change on the selected group, not just its selection, re-applies the
		/// group's selected code to the service and the position.
		/// </summary>
		void selectedDesignCodeGroup_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			designCodeService.SetCodeAsString(selectedDesignCodeGroup.SelectedDesignCode.ID);
			position.Common.DesignCode = selectedDesignCodeGroup.SelectedDesignCode.ID;
		}

		/// <summary>
		/// Returns every available code when plus is present, enabled and set to all available
		/// design codes; otherwise only codes whose Enabled is true. For example, with plus off a
		/// disabled code is left out, so no group will contain it.
		/// </summary>
		public IEnumerable<IHDBDesignCode> DesignCodes
		{
			get
			{
				var designCodes = designCodeService.AvailableCodes.Cast<IHDBDesignCode>();

				if (plusService != null && plusService.Enabled && plusService.IsAllAvailableDesignCodes)
					return designCodes;
				else
					return designCodes.Where(n => n.Enabled);
			}
		}

		/// <summary>
		/// Write-only. It writes only when the ID differs from the position's current code, so
		/// selecting the same code again changes nothing.
		/// </summary>
		public IHDBDesignCode SelectedDesignCode
		{
			set
			{
				if (position.Common.DesignCode != value.ID)
				{
					designCodeService.SetCodeAsString(value.ID);
					position.Common.DesignCode = value.ID;
				}
			}
		}

		/// <summary>
		/// True only when a group is selected and holds more than one code. With the grouping in
		/// CreateDesignCodeGroups, that can only be the shared "ETA" group, so single-code groups
		/// show no second selector.
		/// </summary>
		public bool IsDesignCodesFromGroupVisible
		{
			get { return SelectedDesignCodeGroup != null && SelectedDesignCodeGroup.DesignCodes.Count() > 1; }
		}

		/// <summary>
		/// The setter writes the unit case into the position but leaves _isCase1 untouched. The
		/// flag follows once ModelPropertyChanged receives "Common.UnitCase" and runs
		/// setCurrentCase. Setting the current value again does nothing.
		/// </summary>
		public bool IsCase1
		{
			get { return _isCase1; }
			set
			{
				if (_isCase1 != value)
				{
					position.Common.UnitCase = 1;
					OnPropertyChanged("IsCase1");
				}
			}
		}

		public bool IsCase2
		{
			get { return _isCase2; }
			set
			{
				if (_isCase2 != value)
				{
					position.Common.UnitCase = 2;
					OnPropertyChanged("IsCase2");
				}
			}
		}

		public bool IsCase3
		{
			get { return _isCase3; }
			set
			{
				if (_isCase3 != value)
				{
					position.Common.UnitCase = 3;
					OnPropertyChanged("IsCase3");
				}
			}
		}

		public bool IsCase4
		{
			get { return _isCase4; }
			set
			{
				if (_isCase4 != value)
				{
					position.Common.UnitCase = 4;
					OnPropertyChanged("IsCase4");
				}
			}
		}

		public bool IsCase5
		{
			get { return _isCase5; }
			set
			{
				if (_isCase5 != value)
				{
					position.Common.UnitCase = 5;
					OnPropertyChanged("IsCase5");
				}
			}
		}

		public bool IsCase6
		{
			get { return _isCase6; }
			set
			{
				if (_isCase6 != value)
				{
					position.Common.UnitCase = 6;
					OnPropertyChanged("IsCase6");
				}
			}
		}

		public bool IsCase7
		{
			get { return _isCase7; }
			set
			{
				if (_isCase7 != value)
				{
					position.Common.UnitCase = 7;
					OnPropertyChanged("IsCase7");
				}
			}
		}

		public bool IsCase8
		{
			get { return _isCase8; }
			set
			{
				if (_isCase8 != value)
				{
					position.Common.UnitCase = 8;
					OnPropertyChanged("IsCase8");
				}
			}
		}

		public bool IsCase9
		{
			get { return _isCase9; }
			set
			{
				if (_isCase9 != value)
				{
					position.Common.UnitCase = 9;
					OnPropertyChanged("IsCase9");
				}
			}
		}

		public bool IsCase10
		{
			get { return _isCase10; }
			set
			{
				if (_isCase10 != value)
				{
					position.Common.UnitCase = 10;
					OnPropertyChanged("IsCase10");
				}
			}
		}

		/// <summary>
		/// Follows the same pattern as the other cases. setCurrentCase maps UnitCase 101 back to
		/// _isCase101.
		/// </summary>
		public bool IsCase101
		{
			get { return _isCase101; }
			set
			{
				if (_isCase101 != value)
				{
					position.Common.UnitCase = 101;
					OnPropertyChanged("IsCase101");
				}
			}
		}

		/// <summary>
		/// Each caption joins GeneralRessource.Case with a fixed number, giving for example the
		/// Case text followed by " 3".
		/// </summary>
		public String Case1_Description
		{
			get { return GeneralRessource.Case + " 1"; }
		}
		public String Case2_Description
		{
			get { return GeneralRessource.Case + " 2"; }
		}
		public String Case3_Description
		{
			get { return GeneralRessource.Case + " 3"; }
		}
		public String Case4_Description
		{
			get { return GeneralRessource.Case + " 4"; }
		}
		public String Case5_Description
		{
			get { return GeneralRessource.Case + " 5"; }
		}
		public String Case6_Description
		{
			get { return GeneralRessource.Case + " 6"; }
		}
		public String Case7_Description
		{
			get { return GeneralRessource.Case + " 7"; }
		}
		public String Case8_Description
		{
			get { return GeneralRessource.Case + " 8"; }
		}
		public String Case9_Description
		{
			get { return GeneralRessource.Case + " 9"; }
		}
		public String Case10_Description
		{
			get { return GeneralRessource.Case + " 10"; }
		}
		public String Case101_Description
		{
			get { return "HDB-S"; }
		}

		/// <summary>
		/// Computed by setDesignCode from the current design code. The setter raises a notification
		/// only on a real change.
		/// </summary>
		public bool Case10_Visibility
		{
			get { return _Case10_Visibility; }
			set
			{
				if (_Case10_Visibility != value)
				{
					_Case10_Visibility = value;
					OnPropertyChanged("Case10_Visibility");
				}
			}
		}

		public bool Case101_Visibility
		{
			get { return _Case101_Visibility; }
			set
			{
				if (_Case101_Visibility != value)
				{
					_Case101_Visibility = value;
					OnPropertyChanged("Case101_Visibility");
				}
			}
		}


		/// <summary>
		/// Visible only when the current culture name starts with "de". For example, "de-CH" and
		/// "de" give Visible, "fr-FR" gives Collapsed, and the empty invariant name gives Collapsed
		/// through the length check.
		/// </summary>
		public Visibility TenderSpecification_Visibility
		{
			get
			{
				if (Thread.CurrentThread.CurrentCulture.Name.Length > 0 &&
					 Thread.CurrentThread.CurrentCulture.Name.Substring(0, 2).Equals("de"))
					return Visibility.Visible;
				else
					return Visibility.Collapsed;
			}
		}

		/// <summary>
		/// setDesignCode sets this to true for the four "SIA 262" strings it lists, and to false
		/// for any other code.
		/// </summary>
		public bool SIAViewPDFExcelForms_Visibility
		{
			get { return _SIAViewPDFExcelForms_Visibility; }
			set
			{
				if (_SIAViewPDFExcelForms_Visibility != value)
				{
					_SIAViewPDFExcelForms_Visibility = value;
					OnPropertyChanged("SIAViewPDFExcelForms_Visibility");
				}
			}
		}

		/// <summary>
		/// Visible only when an IAllPlanService is registered.
		/// </summary>
		public Visibility AllPlan_Visibility
		{
			get { return allPlanService != null ? Visibility.Visible : Visibility.Collapsed; }
		}

		/// <summary>
		/// hdbdata_PropertyChanged refreshes this and AllplanSave_Visibility when ProgramMode
		/// changes.
		/// </summary>
		public Visibility BackToCAD_Visibility
		{
			get { return hdbdata.ProgramMode == ProgramMode.allplan ? Visibility.Visible : Visibility.Collapsed; }
		}

		public Visibility AllplanSave_Visibility
		{
			get { return hdbdata.ProgramMode == ProgramMode.Steel ? Visibility.Visible : Visibility.Collapsed; }
		}

		/// <summary>
		/// Enabled only when both the current mode and HdbData.StartProgramMode are Steel. A
		/// session started in another mode keeps it off even after switching to Steel.
		/// </summary>
		public bool RecentControlEnabled
		{
			get { return hdbdata != null && hdbdata.ProgramMode == ProgramMode.Steel && HdbData.StartProgramMode == ProgramMode.Steel; }
		}

		/// <summary>
		/// Hidden only when all three conditions hold: a high-DPI screen, plus not checked, and
		/// PrintexportAllowedWhenHighDPI false. For example, at 120 DPI with plus checked, the
		/// entry stays Visible.
		/// </summary>
		public Visibility PrintExport_Visibility
		{
			get
			{
				if (_isHighDPI && !PLUSVERSION_IsChecked && !optionsService.PrintexportAllowedWhenHighDPI.Value)
					return Visibility.Collapsed;
				else
					return Visibility.Visible;
			}
		}

		public String New_ToolTip
		{
			get { return GeneralRessource.NewDataList; }
		}

		public String Open_ToolTip
		{
			get { return GeneralRessource.OpenFile; }
		}
		public String Save_ToolTip
		{
			get { return GeneralRessource.SaveFileDataList; }
		}

		public String Print_ToolTip
		{
			get { return GeneralRessource.Print; }
		}

		public String Preview_ToolTip
		{
			get { return GeneralRessource.Preview; }
		}
		public String Partslist_ToolTip
		{
			get { return GeneralRessource.PartList; }
		}

		public String Orderlist_ToolTip
		{
			get { return GeneralRessource.OrderListHALFENDEHAPunchingShearSystem; }
		}

		public String TenderSpecification_ToolTip
		{
			get { return GeneralRessource.TenderSpecifications; }
		}

		public String MergePrint_ToolTip
		{
			get { return GeneralRessource.PrintAllPositions; }
		}

		public String MergePreview_ToolTip
		{
			get { return GeneralRessource.PagePreviewAllPositions; }
		}

		public String PrintExport_ToolTip
		{
			get { return GeneralRessource.PrintExport; }
		}
		public String Case1_ToolTip
		{
			get { return GeneralRessource.RectangularColumnInternal; }
		}

		public String Case2_ToolTip
		{
			get { return GeneralRessource.RectangularColumnEdgeParallelToA; }
		}

		public String Case3_ToolTip
		{
			get { return GeneralRessource.RectangularColumnEdgeParallelToB; }
		}

		public String Case4_ToolTip
		{
			get { return GeneralRessource.RectangularColumnCorner; }
		}


		public String Case5_ToolTip
		{
			get { return GeneralRessource.CircularColumnInternal; }
		}

		public String Case6_ToolTip
		{
			get { return GeneralRessource.CircularColumnEdge; }
		}

		public String Case7_ToolTip
		{
			get { return GeneralRessource.CircularColumnCorner; }
		}

		public String Case8_ToolTip
		{
			get { return GeneralRessource.InternalCorner; }
		}

		public String Case9_ToolTip
		{
			get { return GeneralRessource.EndOfWall; }
		}

		public String Case10_ToolTip
		{
			get { return GeneralRessource.OvalColumnInternal; }
		}

		public String Case101_ToolTip
		{
			get { return "HDB-S"; }
		}

		public String AllPlanSave_ToolTip
		{
			get { return GeneralRessource.ExportNemetschekXML; }
		}
		public String AllPlan3DView_ToolTip
		{
			get { return GeneralRessource.AllPlanViewXML; }
		}

		public String BackToCAD_ToolTip
		{
			get { return GeneralRessource.BackToTheCADProgram; }
		}

		/// <summary>
		/// Removes every space from the resource text.
		/// </summary>
		public String CAD
		{
			get { return GeneralRessource.CAD.Replace(" ", ""); }
		}

		public System.Windows.Input.ICommand AllPlanSave
		{
			get { return allPlanService.Save; }
		}

		public System.Windows.Input.ICommand AllPlanView3D
		{
			get { return allPlanService.View3D; }
		}

		/// <summary>
		/// Passes straight through to the service. The refresh for these checkboxes comes from the
		/// handler wired in the constructor.
		/// </summary>
		public bool ReinforcementGrid_2D_IsChecked
		{
			get { return reinforcementGridService.Reinforcement2DVisble; }
			set { reinforcementGridService.Reinforcement2DVisble = value; }
		}

		public bool ReinforcementGrid_3D_IsChecked
		{
			get { return reinforcementGridService.Reinforcement3DVisble; }
			set { reinforcementGridService.Reinforcement3DVisble = value; }
		}

		/// <summary>
		/// Visible when there is no model, or when the model's IsHDBS is false.
		/// </summary>
		public Visibility ReinforcementGridGroupVisibility
		{
			get { return (HDBPosition) viewController.Model == null || ((HDBPosition) viewController.Model).IsHDBS == false ? Visibility.Visible : Visibility.Collapsed; }
		}

		public DelegateCommand ReinforcementGridCommand { get; private set; }

		public DelegateCommand RARTcommunityCommand { get; private set; }
		public DelegateCommand CalculationSelectionbCommand { get; private set; }

		/// <summary>
		/// Starts at 1. loadSaveService_PropertyChanged sets it to 1 when a file loads, and
		/// hdbdata_PropertyChanged sets it to 2 when the mode becomes allplan.
		/// </summary>
		public int RadRibbonViewSelectedIndex
		{
			get { return radRibbonViewSelectedIndex; }
			set
			{
				if (radRibbonViewSelectedIndex != value)
				{
					radRibbonViewSelectedIndex = value;
					OnPropertyChanged("RadRibbonViewSelectedIndex");
				}
			}
		}

		public String Title
		{
			get { return title; }
			set
			{
				if (title != value)
				{
					title = value;
					OnPropertyChanged("Title");
				}
			}
		}


		// functions
		// functions
		// functions

		private void InitializeCountries()
		{
			// Only specific cultures, whose names contain "-" such as "de-DE", become Country
			// entries; neutral names such as "de" are skipped. A culture without a flag gets a
			// 16x16 white image, so every added entry carries an image.
			var clt = new LanguageCollector();

			int nLangLen;
			CultureInfoDisplayItem[] arrLanguages = clt.GetLanguages(LanguageCollector.LanguageNameDisplay.InOwnLanguage,
																	 out nLangLen);
			System.Windows.Media.ImageSource imageSource = null;
			for (int i = 0; i <= arrLanguages.Length - 1; i++)
			{
				if (arrLanguages[i].CultureInfo.Name.IndexOf("-") > -1)
				{
					imageSource = loadBitmap((Bitmap) clt.GetNationalFlag(arrLanguages[i].CultureInfo));
					if (imageSource == null)
					{
						// The placeholder is a GDI+ bitmap cleared to white and then converted.
						// The using block can dispose it afterwards because loadBitmap copies the
						// pixels into the BitmapSource.
						using (Bitmap b = new Bitmap(16, 16))
						{
							using (Graphics g = Graphics.FromImage(b))
								g.Clear(Color.White);
							imageSource = loadBitmap(b);
						}
					}
					m_countries.Add(new Country(arrLanguages[i].CultureInfo, arrLanguages[i].DisplayName, imageSource));
				}
			}
		}

		private static BitmapSource loadBitmap(Bitmap source)
		{
			// The GDI bitmap handle from GetHbitmap is deleted once the BitmapSource holds a copy.
			if (source != null)
			{
				IntPtr hBitmap = source.GetHbitmap();
				try
				{
					return System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(hBitmap, IntPtr.Zero, Int32Rect.Empty,
																					  BitmapSizeOptions.FromEmptyOptions());
				}
				finally
				{
					DeleteObject(hBitmap);
				}
			}
			else
				return null;
		}

		/// <summary>
		/// Imports DeleteObject from gdi32 to free the HBITMAP that GetHbitmap allocates. Without
		/// it, every converted flag would leave a GDI object allocated.
		/// </summary>
		[System.Runtime.InteropServices.DllImport("gdi32.dll")]
		private static extern bool DeleteObject(IntPtr hObject);

		/// <summary>
		/// The empty name refreshes all bindings. The four layout descriptions are also raised by
		/// name.
		/// </summary>
		private void OnLanguageChanged(object sender, CultureInfo newCulture, CultureInfo oldCulture)
		{
			OnPropertyChanged("");
			OnPropertyChanged("DefaultLayout_Description");
			OnPropertyChanged("OldLayout_Description");
			OnPropertyChanged("LoadLayout_Description");
			OnPropertyChanged("SaveLayout_Description");
		}

		/// <summary>
		/// Clears every flag, then sets exactly one. UnitCase values outside the listed cases, such
		/// as 0 or 11, fall back to case 1. It raises no notifications itself; ModelPropertyChanged
		/// follows it with OnPropertyChangedAll.
		/// </summary>
		private void setCurrentCase()
		{
			setAllCasesFalse();

			switch (Position.Common.UnitCase)
			{
				case 1:
					_isCase1 = true;
					break;
				case 2:
					_isCase2 = true;
					break;
				case 3:
					_isCase3 = true;
					break;
				case 4:
					_isCase4 = true;
					break;
				case 5:
					_isCase5 = true;
					break;
				case 6:
					_isCase6 = true;
					break;
				case 7:
					_isCase7 = true;
					break;
				case 8:
					_isCase8 = true;
					break;
				case 9:
					_isCase9 = true;
					break;
				case 10:
					_isCase10 = true;
					break;
				case 101:
					_isCase101 = true;
					break;
				default:
					_isCase1 = true;
					break;
			}
		}

		private void setAllCasesFalse()
		{
			_isCase1 = false;
			_isCase2 = false;
			_isCase3 = false;
			_isCase4 = false;
			_isCase5 = false;
			_isCase6 = false;
			_isCase7 = false;
			_isCase8 = false;
			_isCase9 = false;
			_isCase10 = false;
			_isCase101 = false;
		}

		/// <summary>
		/// Also refreshes ReinforcementGridGroupVisibility and CalculationSelection_Visibility,
		/// because both depend on the model, which "IModel" can replace.
		/// </summary>
		private void OnPropertyChangedAll()
		{
			OnPropertyChanged("IsCase1");
			OnPropertyChanged("IsCase2");
			OnPropertyChanged("IsCase3");
			OnPropertyChanged("IsCase4");
			OnPropertyChanged("IsCase5");
			OnPropertyChanged("IsCase6");
			OnPropertyChanged("IsCase7");
			OnPropertyChanged("IsCase8");
			OnPropertyChanged("IsCase9");
			OnPropertyChanged("IsCase10");
			OnPropertyChanged("IsCase101");
			OnPropertyChanged("ReinforcementGridGroupVisibility");

			OnPropertyChanged("CalculationSelection_Visibility");
		}

		/// <summary>
		/// The comparisons are exact and case-sensitive. The two lists differ: "SIA 262 03" and
		/// "SIA 262:2013 03" enable only case 10, while "EC2D" enables only case 101. For example,
		/// "ETAD" enables both cases and "EC2" enables neither. Each setter raises a notification
		/// only on a change.
		/// </summary>
		private void setDesignCode()
		{
			Case10_Visibility = Position.Common.DesignCode == "SIA 262" ||
									  Position.Common.DesignCode == "SIA 262 03" ||
									  Position.Common.DesignCode == "SIA 262:2013" ||
									  Position.Common.DesignCode == "SIA 262:2013 03" ||
									  Position.Common.DesignCode == "ETA" ||
									  Position.Common.DesignCode == "ETAD" ||
									  Position.Common.DesignCode == "ETANOR" ||
									  Position.Common.DesignCode == "ETAA" ||
									  Position.Common.DesignCode == "ETASWE" ||
									  Position.Common.DesignCode == "ETAFR" ||
									  Position.Common.DesignCode == "ETAIT" ||
									  Position.Common.DesignCode == "ETANL" ||
									  Position.Common.DesignCode == "ETAPL" ||
									  Position.Common.DesignCode == "ETAES";

			Case101_Visibility = Position.Common.DesignCode == "SIA 262" ||
										Position.Common.DesignCode == "EC2D" ||
										Position.Common.DesignCode == "ETA" ||
										Position.Common.DesignCode == "ETAD" ||
									  Position.Common.DesignCode == "ETANOR" ||
									  Position.Common.DesignCode == "ETAA" ||
									  Position.Common.DesignCode == "ETASWE" ||
									  Position.Common.DesignCode == "SIA 262:2013" ||
										Position.Common.DesignCode == "ETAFR" ||
										Position.Common.DesignCode == "ETAIT" ||
										Position.Common.DesignCode == "ETANL" ||
										Position.Common.DesignCode == "ETAPL" ||
										Position.Common.DesignCode == "ETAES";

			SIAViewPDFExcelForms_Visibility =    Position.Common.DesignCode == "SIA 262" ||
															 Position.Common.DesignCode == "SIA 262 03" ||
															 Position.Common.DesignCode == "SIA 262:2013" ||
															 Position.Common.DesignCode == "SIA 262:2013 03";
		}

		/// <summary>
		/// Builds the title as "HDB " plus the entry assembly's description. It adds ", " and the
		/// file name only when loadSaveService holds a non-empty name of a file that exists, giving
		/// for example "HDB &lt;description&gt;, plan.dat".
		/// </summary>
		private void SetWindowText()
		{
			String strTitle = ((AssemblyDescriptionAttribute)
									  Assembly.GetEntryAssembly().GetCustomAttributes(typeof (AssemblyDescriptionAttribute), false)[0])
					  .Description;


			Title = "HDB " + strTitle;

			if (loadSaveService != null && loadSaveService.FileName.Length > 0)
			{
				FileInfo fi = new FileInfo(loadSaveService.FileName);
				if (fi.Exists)
				{
					Title += ", " + fi.Name;
				}
			}
		}


		/// <summary>
		/// A file load switches to ribbon index 1. A name change or a "save as" rebuilds the title.
		/// </summary>
		private void loadSaveService_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			switch (e.PropertyName)
			{
				case "IsFileLoad":
					RadRibbonViewSelectedIndex = 1;
					break;
				case "FileName":
				case "FileWasSavedAs":
					SetWindowText();
					break;
			}
		}

		/// <summary>
		/// IsAllAvailableDesignCodes changes which codes DesignCodes returns, so the groups are
		/// rebuilt as well as the list being re-announced.
		/// </summary>
		private void plusService_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			switch (e.PropertyName)
			{
				case "IsUnlock":
					OnPropertyChanged("PLUSVERSION_Visibility");
					break;
				case "IsActive":
					OnPropertyChanged("PLUSVERSION_IsChecked");
					break;
				case "IsAllAvailableDesignCodes":
					OnPropertyChanged("DesignCodes");
					CreateDesignCodeGroups();
					break;
			}
		}

		/// <summary>
		/// Every code with "ETA" anywhere in its ID shares one group, whose DesignCodesGroupID is
		/// the code named exactly "ETA", or null if there is none. Every other code gets a one-item
		/// group. For example, ETA, ETAD, EC2D and SIA 262 give three groups: [ETA, ETAD], [EC2D]
		/// and [SIA 262]. Clearing the selection first detaches the handler from the old group.
		/// </summary>
		private void CreateDesignCodeGroups()
		{
			this.SelectedDesignCodeGroup = null;
			var designCodes = this.DesignCodes;
			List<DesignCodesGroupViewModel> newDesignCodeGroups = new List<DesignCodesGroupViewModel>();

			var group = new DesignCodesGroupViewModel();
			group.DesignCodes = designCodes.Where(n => n.ID.Contains("ETA"));

			// The shared group preselects the service's current code if that code is an ETA code;
			// otherwise it preselects the group's first member.
			if (((IHDBDesignCode)this.designCodeService.Code).ID.Contains("ETA"))
				group.SelectedDesignCode = (IHDBDesignCode)this.designCodeService.Code;
			else
				group.SelectedDesignCode = group.DesignCodes.First();
			group.DesignCodesGroupID = designCodes.Where(n => n.ID == "ETA").FirstOrDefault();
			newDesignCodeGroups.Add(group);

			designCodes.Where(n => !n.ID.Contains("ETA")).ToList().ForEach(m =>
				{
					group = new DesignCodesGroupViewModel();
					group.DesignCodes = new List<IHDBDesignCode> {m};
					group.SelectedDesignCode = m;
					group.DesignCodesGroupID = m;
					newDesignCodeGroups.Add(group);
				});

			// The group list is assigned before SetSelectedDesignCodeGroup runs, because that
			// method searches it.
			this.DesignCodeGroups = newDesignCodeGroups;
			this.SetSelectedDesignCodeGroup();
		}

		/// <summary>
		/// Takes the first group that contains the service's current code and makes that code the
		/// group's selection before assigning the group. The setter therefore writes the same code
		/// back. If no group holds the code, for example because it was filtered out as disabled,
		/// the selection becomes null.
		/// </summary>
		private void SetSelectedDesignCodeGroup()
		{
			var currentCode = (IHDBDesignCode)this.designCodeService.Code;
			var matchingGroup = this.DesignCodeGroups.Where(n => n.DesignCodes.Contains(currentCode)).FirstOrDefault();
			if (matchingGroup != null)
				matchingGroup.SelectedDesignCode = currentCode;
			this.SelectedDesignCodeGroup = matchingGroup;
			OnPropertyChanged("IsDesignCodesFromGroupVisible");
		}

		/// <summary>
		/// A ProgramMode change refreshes the three mode-dependent properties. Switching to allplan
		/// also selects ribbon index 2.
		/// </summary>
		private void hdbdata_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName == "ProgramMode")
			{
				OnPropertyChanged("BackToCAD_Visibility");
				OnPropertyChanged("AllplanSave_Visibility");
				OnPropertyChanged("RecentControlEnabled");

				if (hdbdata.ProgramMode == ProgramMode.allplan)
					RadRibbonViewSelectedIndex = 2;
			}
		}

		/// <summary>
		/// On "IModel", the new model is taken with an "as HDBPosition" cast, so a model of another
		/// type leaves position null. Then the case flags, the design code flags and the group
		/// selection are recomputed, and every dependent property is raised.
		/// </summary>
		public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			switch (e.PropertyName)
			{
				case "IModel":
					position = viewController.Model as HDBPosition;
					setCurrentCase();
					setDesignCode();
					OnPropertyChanged("DesignCodeGroups");
					this.SetSelectedDesignCodeGroup();
					OnPropertyChangedAll();
					break;

				// The group list is not rebuilt here. Only the selection and the flags derived
				// from the code are brought in line with the new code.
				case "Common.DesignCode":
					setDesignCode();
					OnPropertyChanged("DesignCodeGroups");
					this.SetSelectedDesignCodeGroup();
					break;

				// This is the path by which values written by the IsCaseN setters come back into
				// the case flags.
				case "Common.UnitCase":
					setCurrentCase();
					OnPropertyChangedAll();
					break;

				case "Arrangement.Art":
					OnPropertyChanged("CalculationSelection_Visibility");
					break;

				case "IsHDBS":
					OnPropertyChanged("ReinforcementGridGroupVisibility");
					OnPropertyChanged("CalculationSelection_Visibility");
					break;
			}
		}

		// fields
		// fields
		// fields
		private ILanguageChangeCommand m_languageChangeCommand;
		IList<Country> m_countries = new List<Country>();

		private ILoadSaveService loadSaveService;
		/// <summary>
		/// Starts at 1, the same index used after a file load.
		/// </summary>
		private int radRibbonViewSelectedIndex = 1;
		private String title;
		private IPlusService plusService;
		private IOptionsService optionsService;
		private IDesignCodeService designCodeService;
		private IViewController viewController;
		/// <summary>
		/// Shared by the case setters, the design code setters and the visibility getters. It is
		/// replaced whenever the model changes.
		/// </summary>
		private IPosition position;

		private Boolean _SIAViewPDFExcelForms_Visibility;

		private IAllPlanService allPlanService;
		private HdbData hdbdata;

		private Boolean _isCase1;
		private Boolean _isCase2;
		private Boolean _isCase3;
		private Boolean _isCase4;
		private Boolean _isCase5;
		private Boolean _isCase6;
		private Boolean _isCase7;
		private Boolean _isCase8;
		private Boolean _isCase9;
		private Boolean _isCase10;
		private Boolean _isCase101;

		private Boolean _Case10_Visibility;
		private Boolean _Case101_Visibility;

		private IReinforcementGridService reinforcementGridService;
		private IEnumerable<DesignCodesGroupViewModel> designCodeGroups;
		private DesignCodesGroupViewModel selectedDesignCodeGroup;

		/// <summary>
		/// Set once in the constructor and read by PrintExport_Visibility.
		/// </summary>
		private bool _isHighDPI;

		private ICalculationService Calculation;
		/// <summary>
		/// Starts true, so CalculationSelectionbCommand stays disabled until the first Calculated
		/// event.
		/// </summary>
		private bool isCleared = true;
	}
}
