/*
 * Feeds the main menu and toolbar: which unit case is selected, which case buttons and SIA form
 * items are visible, the language list with flags, themes, the plus-version switch and the Allplan
 * and CAD controls. Case selection is mirrored both ways: setCurrentCase copies
 * Position.Common.UnitCase into eleven flags, and each IsCaseN setter writes its number back to
 * the model. Visibilities come from the design code in setDesignCode, and both steps rerun from
 * ModelPropertyChanged. The constructor resolves the plus, Allplan, theme and data services,
 * subscribes to change events, sets the flags and builds the country list; the plus-service and
 * data-root events are turned into property notifications for the view.
 */
namespace SOLRITO.ViewModel
{
    using System;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Threading;
    using System.Windows;
    using System.Windows.Input;
    using SOLRITO.Contracts;
    using SOLRITO.Project;
    using SellaVia;
    using SellaVia.Globalization;

    /// <summary>
    /// ViewModel class, all Commands of "Menu"-Registry point
    /// </summary>
    public class UnitCasesViewModel : ViewModelBase
    {
        #region member-fields

        /// <summary>
        /// After setCurrentCase exactly one of the eleven flags is true; the IsCaseN getters read
        /// them, but their setters never write them.
        /// </summary>
        private bool _isCase1;
        private bool _isCase2;
        private bool _isCase3;
        private bool _isCase4;
        private bool _isCase5;
        private bool _isCase6;
        private bool _isCase7;
        private bool _isCase8;
        private bool _isCase9;
        private bool _isCase10;
        private bool _isCase101;

        /// <summary>
        /// Changed only through the Case10_Visibility and Case101_Visibility setters from
        /// setDesignCode; false until the first design-code or model notification.
        /// </summary>
        private bool _Case10_Visibility;
        private bool _Case101_Visibility;

        /// <summary>
        /// Changed only through its setter from setDesignCode; false until then.
        /// </summary>
        private bool _SIAViewPDFExcelForms_Visibility;

        /// <summary>
        /// Filled once in the constructor by InitializeCountries and never cleared here.
        /// </summary>
        private ObservableCollection<Country> m_countries = new ObservableCollection<Country>();
        /// <summary>
        /// Replaced, not filled, whenever Themes is set.
        /// </summary>
        private ObservableCollection<string> m_themes = new ObservableCollection<string>();
        /// <summary>
        /// Null when the service is not registered; each use below checks for null first.
        /// </summary>
        private IPlusService plusService;
        /// <summary>
        /// Null when the service is not registered; AllPlan_Visibility then reports Collapsed.
        /// </summary>
        private IAllPlanService allPlanService;
        #endregion

        #region ctor

        /// <summary>
        /// ViewModel constructor
        /// </summary>
        public UnitCasesViewModel()
        {
            // The as cast yields null instead of throwing when the service is missing or of
            // another type, and only a found service gets the handler attached.
            this.plusService = Project.ApplicationServices.GetInstance().GetService(typeof(IPlusService)) as IPlusService;
            if (plusService != null)
            {
                this.plusService.PropertyChanged += this.plusService_PropertyChanged;
            }

            this.allPlanService = Project.ApplicationServices.GetInstance().GetService(typeof(IAllPlanService)) as IAllPlanService;

            // The theme list goes through the Themes setter, so it is copied into a new collection
            // and announced.
            var themeService = this.getService<IThemesService>();
            if (themeService != null)
            {
                this.Themes = themeService.Themes;
            }

            // The data root is cast to HdbData; a root of another type leaves hdbdata null and
            // nothing is subscribed.
            this.hdbdata = ApplicationServices.getSingletonService<IDataElementService>().Root as Project.HdbData;
            if (this.hdbdata != null)
            {
                this.hdbdata.PropertyChanged += this.hdbdata_PropertyChanged;
            }

            // Flags are set before the view binds. setDesignCode is not called here, so the three
            // visibility flags stay false until ModelPropertyChanged receives "IModel" or
            // "Common.DesignCode".
            this.setCurrentCase();

            this.InitializeCountries();
        }

        /// <summary>
        /// Data root watched for ProgramMode changes and read by BackToCAD_Visibility and
        /// AllplanSave_Visibility.
        /// </summary>
        private Project.HdbData hdbdata;

        private void hdbdata_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Both visibilities depend only on ProgramMode, so only that property re-raises them.
            if(e.PropertyName == "ProgramMode")
            {
                this.OnPropertyChanged("BackToCAD_Visibility");
                this.OnPropertyChanged("AllplanSave_Visibility");
            }
        }

        #endregion ctor

        #region private
        /// <summary>
        /// Buildup Country collection
        /// </summary>
        private void InitializeCountries()
        {
            // Builds one Country per specific culture that also appears in
            // ProgramProperties.UI_Languages, each with its native display name and a flag image.
            LanguageCollector languageCollector = new LanguageCollector();
            int count;
            CultureInfoDisplayItem[] languageList = languageCollector.GetLanguages(LanguageCollector.LanguageNameDisplay.Native, out count);

            System.Windows.Media.ImageSource imageSource = null;

            for (int i = 0; i <= languageList.Length - 1; i++)
            {
                // Only names with a region part, such as "de-DE", pass; neutral names such as "de"
                // are skipped.
                if (languageList[i].CultureInfo.Name.IndexOf("-") > -1)
                {
                    // The flag is converted to a WPF image; a null flag gives a null image and the
                    // placeholder below.
                    imageSource = loadBitmap((System.Drawing.Bitmap)languageCollector.GetNationalFlag(languageList[i].CultureInfo));

                    if (imageSource == null)
                    {
                        // A 16 x 16 white bitmap keeps every entry supplied with an image; it is
                        // converted inside its using block, before it is disposed.
                        using (System.Drawing.Bitmap EmptyIcon = new System.Drawing.Bitmap(16, 16))
                        {
                            using (System.Drawing.Graphics emptyGraphics = System.Drawing.Graphics.FromImage(EmptyIcon))
                            {
                                emptyGraphics.Clear(System.Drawing.Color.White);
                            }
                            imageSource = loadBitmap(EmptyIcon);
                        }
                    }

                    // The image is made for every specific culture, but an entry is added only
                    // when the culture name is listed in UI_Languages; entries keep the order of
                    // languageList.
                    if (ProgramProperties.UI_Languages.Contains(languageList[i].CultureInfo.Name))
                    {
                        m_countries.Add(new Country(languageList[i].CultureInfo, languageList[i].DisplayName, imageSource));
                    }
                } // end if
            } // end for (languages)
        }
        /// <summary>
        /// creates a BitmapSource out the source
        /// </summary>
        /// <param name="source"></param>
        /// <returns>BitmapSource</returns>
        private static System.Windows.Media.Imaging.BitmapSource loadBitmap(System.Drawing.Bitmap source)
        {
            // A null source returns null, which InitializeCountries takes as the signal to use the
            // placeholder.
            if (source != null)
            {
                // GetHbitmap creates a GDI bitmap handle that the garbage collector does not free;
                // the finally block releases it through DeleteObject even if the conversion
                // throws.
                IntPtr hBitmap = source.GetHbitmap();
                try
                {
                    return System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(hBitmap, IntPtr.Zero, Int32Rect.Empty, System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions());
                }
                finally
                {
                    DeleteObject(hBitmap);
                }
            }
            return null;
        }

        /// <summary>
        /// Native GDI call that releases the handle made by GetHbitmap.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("gdi32.dll")]
        private static extern bool DeleteObject(IntPtr hObject);

        /// <summary>
        /// set the bool flags by the current case value
        /// </summary>
        private void setCurrentCase()
        {
            // Clearing all flags first ensures only the one chosen below remains true.
            this.setAllCasesFalse();

            // Example: UnitCase 7 sets only _isCase7. An unknown number such as 0 or 11 falls to
            // default and marks case 1 without changing the model.
            switch (Position.Common.UnitCase)
            {
                case 1:
                    this._isCase1 = true;
                    break;
                case 2:
                    this._isCase2 = true;
                    break;
                case 3:
                    this._isCase3 = true;
                    break;
                case 4:
                    this._isCase4 = true;
                    break;
                case 5:
                    this._isCase5 = true;
                    break;
                case 6:
                    this._isCase6 = true;
                    break;
                case 7:
                    this._isCase7 = true;
                    break;
                case 8:
                    this._isCase8 = true;
                    break;
                case 9:
                    this._isCase9 = true;
                    break;
                case 10:
                    this._isCase10 = true;
                    break;
                case 101:
                    this._isCase101 = true;
                    break;
                default:
                    this._isCase1 = true;
                    break;
            }
        }

        /// <summary>
        /// sets all bool flags for case to false
        /// </summary>
        private void setAllCasesFalse()
        {
            this._isCase1 = false;
            this._isCase2 = false;
            this._isCase3 = false;
            this._isCase4 = false;
            this._isCase5 = false;
            this._isCase6 = false;
            this._isCase7 = false;
            this._isCase8 = false;
            this._isCase9 = false;
            this._isCase10 = false;
            this._isCase101 = false;
        }

        /// <summary>
        /// Set model property changed
        /// </summary>
        /// <param name="sender">sender</param>
        /// <param name="e">event arguments</param>
        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // A new model refreshes both the case flags and the visibility flags; a design-code
            // change needs only the visibility properties, which raise their own notifications; a
            // unit-case change resets the flags and announces them. Other names are ignored.
            switch (e.PropertyName)
            {
                case "IModel":
                    this.setCurrentCase();
                    this.setDesignCode();
                    this.OnPropertyChangedAll();
                    break;
                case "Common.DesignCode":
                    this.setDesignCode();
                    break;
                case "Common.UnitCase":
                    this.setCurrentCase();
                    this.OnPropertyChangedAll();
                    break;
                default:
                    break;
            }
        }
        /// <summary>
        /// set all property changed from the bool properties
        /// </summary>
        private void OnPropertyChangedAll()
        {
            // setCurrentCase writes the fields directly, bypassing the setters, so all eleven
            // names are raised; both the newly set flag and the cleared one have changed.
            this.OnPropertyChanged("IsCase1");
            this.OnPropertyChanged("IsCase2");
            this.OnPropertyChanged("IsCase3");
            this.OnPropertyChanged("IsCase4");
            this.OnPropertyChanged("IsCase5");
            this.OnPropertyChanged("IsCase6");
            this.OnPropertyChanged("IsCase7");
            this.OnPropertyChanged("IsCase8");
            this.OnPropertyChanged("IsCase9");
            this.OnPropertyChanged("IsCase10");
            this.OnPropertyChanged("IsCase101");
        }

        private void setDesignCode()
        {
            // Exact, case-sensitive comparisons. Example: "SIA 262:2013 03" makes Case10 true,
            // Case101 false and the SIA forms true, while "EC2D" turns on only Case101. Assigning
            // through the setters raises notifications only for values that changed.
            this.Case10_Visibility = (Position.Common.DesignCode == "SIA 262" ||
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
                        Position.Common.DesignCode == "ETAES");

            // Differs from the case 10 list: it includes "EC2D" and leaves out "SIA 262 03" and
            // "SIA 262:2013 03".
            this.Case101_Visibility = (Position.Common.DesignCode == "SIA 262" ||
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
                        Position.Common.DesignCode == "ETAES");

            // True for any of the four SIA 262 code names.
            this.SIAViewPDFExcelForms_Visibility = (Position.Common.DesignCode == "SIA 262" ||
                                    Position.Common.DesignCode == "SIA 262 03" ||
                                    Position.Common.DesignCode == "SIA 262:2013" ||
                                    Position.Common.DesignCode == "SIA 262:2013 03");
        }

        #endregion private

        #region main event handlers

        /// <summary>
        /// Turns plus-service property names into the view properties that depend on them; any
        /// other name is ignored.
        /// </summary>
        void plusService_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "IsUnlock")
            {
                this.OnPropertyChanged("PLUSVERSION_Visibility");
            }
            else if (e.PropertyName == "IsActive")
            {
                this.OnPropertyChanged("PLUSVERSION_IsChecked");
            }
        }

        #endregion

        #region UI Enabled-States

        /// <summary>
        /// Gets the visibility of TenderSpecification
        /// </summary>
        public Visibility TenderSpecification_Visibility
        { 
            get 
            {
                // An empty culture name, as for the invariant culture, hides the item.
                if (Thread.CurrentThread.CurrentCulture.Name.Length <= 0)
                {
                    return Visibility.Collapsed;
                }
                else
                {
                    // Only the first two letters are compared: "de-AT" and "de-CH" show the item,
                    // "en-GB" hides it.
                    return Thread.CurrentThread.CurrentCulture.Name.Substring(0, 2).Equals("de") ? Visibility.Visible : Visibility.Collapsed;
                }
            }
        }
        /// <summary>
        /// Gets or sets the visibility of PDFExcelForms for SIA-Connections
        /// </summary>
        public bool SIAViewPDFExcelForms_Visibility
        {
            get { return this._SIAViewPDFExcelForms_Visibility; }
            set
            {
                // The equality check keeps repeated setDesignCode runs from raising notifications
                // for an unchanged value.
                if (this._SIAViewPDFExcelForms_Visibility != value)
                {
                    this._SIAViewPDFExcelForms_Visibility = value;
                    this.OnPropertyChanged("SIAViewPDFExcelForms_Visibility");
                }
            }
        }
        /// <summary>
        /// On/Off the Save button
        /// </summary>
        public bool IsSaveEnabled
        {
            get
            {
                // Disabled when IsMBControled or IsAllPlanControled is true.
                return !IsMBControled && !IsAllPlanControled;
            }
        }

        /// <summary>
        /// Gets the New ToolTip
        /// </summary>
        public string New_ToolTip
        {
            get { return Ressource.GeneralRessource.NewDataList; }
        }

        /// <summary>
        /// Gets the Open ToolTip
        /// </summary>
        public string Open_ToolTip
        { 
            get { return Ressource.GeneralRessource.OpenFile; }
        }
      
        /// <summary>
        /// Gets the Save ToolTip
        /// </summary>
        public string Save_ToolTip
        { 
            get { return Ressource.GeneralRessource.SaveFileDataList; }
        }
      
        /// <summary>
        /// Gets the Print ToolTip
        /// </summary>
        public string Print_ToolTip
        { 
            get { return Ressource.GeneralRessource.Print; }
        }
      
        /// <summary>
        /// Gets the Preview ToolTip
        /// </summary>
        public string Preview_ToolTip
        { 
            get { return Ressource.GeneralRessource.Preview; }
        }

        /// <summary>
        /// Gets the Partslist ToolTip
        /// </summary>
        public string Partslist_ToolTip
        { 
            get { return Ressource.GeneralRessource.PartList; }
        }

        /// <summary>
        /// Gets the Orderlist ToolTip
        /// </summary>
        public string Orderlist_ToolTip
        { 
            get { return Ressource.GeneralRessource.OrderListHALFENDEHAPunchingShearSystem; }
        }

        /// <summary>
        /// Gets the Tendering ToolTip
        /// </summary>
        public string TenderSpecification_ToolTip
        { 
            get { return Ressource.GeneralRessource.TenderSpecifications; }
        }

        /// <summary>
        /// Gets the MergePrint ToolTip
        /// </summary>
        public string MergePrint_ToolTip
        { 
            get { return Ressource.GeneralRessource.PrintAllPositions; }
        }

        /// <summary>
        /// Gets the MergePreview ToolTip
        /// </summary>
        public string MergePreview_ToolTip
        { 
            get { return Ressource.GeneralRessource.PagePreviewAllPositions; }
        }

        /// <summary>
        /// Gets the PrintExport ToolTip
        /// </summary>
        public string PrintExport_ToolTip
        { 
            get { return Ressource.GeneralRessource.PrintExport; }
        }

        /// <summary>
        /// Gets the Case1 ToolTip
        /// </summary>
        public string Case1_ToolTip
        { 
            get { return Ressource.GeneralRessource.RectangularColumnInternal; }
        }

        /// <summary>
        /// Gets the Case2 ToolTip
        /// </summary>
        public string Case2_ToolTip
        { 
            get { return Ressource.GeneralRessource.RectangularColumnEdgeParallelToA; }
        }

        /// <summary>
        /// Gets the Case3 ToolTip
        /// </summary>
        public string Case3_ToolTip
        { 
            get { return Ressource.GeneralRessource.RectangularColumnEdgeParallelToB; }
        }

        /// <summary>
        /// Gets the Case4 ToolTip
        /// </summary>
        public string Case4_ToolTip
        { 
            get { return Ressource.GeneralRessource.RectangularColumnCorner; }
        }

        /// <summary>
        /// Gets the Case5 ToolTip
        /// </summary>
        public string Case5_ToolTip
        { 
            get { return Ressource.GeneralRessource.CircularColumnInternal; }
        }

        /// <summary>
        /// Gets the Case6 ToolTip
        /// </summary>
        public string Case6_ToolTip
        { 
            get { return Ressource.GeneralRessource.CircularColumnEdge; }
        }

        /// <summary>
        /// Gets the Case7 ToolTip
        /// </summary>
        public string Case7_ToolTip
        { 
            get { return Ressource.GeneralRessource.CircularColumnCorner; }
        }

        /// <summary>
        /// Gets the Case8 ToolTip
        /// </summary>
        public string Case8_ToolTip
        { 
            get { return Ressource.GeneralRessource.InternalCorner; }
        }

        /// <summary>
        /// Gets the Case9 ToolTip
        /// </summary>
        public string Case9_ToolTip
        { 
            get { return Ressource.GeneralRessource.EndOfWall; }
        }

        /// <summary>
        /// Gets the Case10 ToolTip
        /// </summary>
        public string Case10_ToolTip
        { 
            get { return Ressource.GeneralRessource.OvalColumnInternal; }
        }

        /// <summary>
        /// Gets the Case101 ToolTip
        /// </summary>
        public string Case101_ToolTip
        { 
            // A fixed literal, not a localized resource like the other case tooltips.
            get { return "HDB-S"; }  
        }
        /// <summary>
        /// Gets the AllPlanSave ToolTip
        /// </summary>
        public string AllPlanSave_ToolTip
        {
            get { return Ressource.GeneralRessource.ExportNemetschekXML; }
        }
        /// <summary>
        /// Gets the AllPlanView3D ToolTip
        /// </summary>
        public string AllPlan3DView_ToolTip
        {
            get { return Ressource.GeneralRessource.AllPlanViewXML; }
        }

        /// <summary>
        /// Back to CAD ToolTip
        /// </summary>
        public string BackToCAD_ToolTip
        {
            get { return Ressource.GeneralRessource.BackToTheCADProgram; }
        }

        #endregion

        #region CaseIs

        /// <summary>
        /// Gets or sets if the case is selected
        /// </summary>
        public bool IsCase1
        {
            get { return _isCase1; }
            set
            {
                // Only the model is written; _isCase1 is not touched here and follows the model
                // once setCurrentCase runs.
                if (_isCase1 != value)
                {
                    Position.Common.UnitCase = 1;

                    OnPropertyChanged("IsCase1");
                }
            }
        }

        /// <summary>
        /// Gets or sets if the case is selected
        /// </summary>
        public bool IsCase2
        {
            get { return _isCase2; }
            set
            {
                if (_isCase2 != value)
                {
                    Position.Common.UnitCase = 2;

                    OnPropertyChanged("IsCase2");
                }
            }
        }

        /// <summary>
        /// Gets or sets if the case is selected
        /// </summary>
        public bool IsCase3
        {
            get { return _isCase3; }
            set
            {
                if (_isCase3 != value)
                {
                    Position.Common.UnitCase = 3;

                    OnPropertyChanged("IsCase3");
                }
            }
        }

        /// <summary>
        /// Gets or sets if the case is selected
        /// </summary>
        public bool IsCase4
        {
            get { return _isCase4; }
            set
            {
                if (_isCase4 != value)
                {
                    Position.Common.UnitCase = 4;

                    OnPropertyChanged("IsCase4");
                }
            }
        }

        /// <summary>
        /// Gets or sets if the case is selected
        /// </summary>
        public bool IsCase5
        {
            get { return _isCase5; }
            set
            {
                if (_isCase5 != value)
                {
                    Position.Common.UnitCase = 5;

                    OnPropertyChanged("IsCase5");
                }
            }
        }

        /// <summary>
        /// Gets or sets if the case is selected
        /// </summary>
        public bool IsCase6
        {
            get { return _isCase6; }
            set
            {
                if (_isCase6 != value)
                {
                    Position.Common.UnitCase = 6;

                    OnPropertyChanged("IsCase6");
                }
            }
        }

        /// <summary>
        /// Gets or sets if the case is selected
        /// </summary>
        public bool IsCase7
        {
            get { return _isCase7; }
            set
            {
                if (_isCase7 != value)
                {
                    Position.Common.UnitCase = 7;

                    OnPropertyChanged("IsCase7");
                }
            }
        }

        /// <summary>
        /// Gets or sets if the case is selected
        /// </summary>
        public bool IsCase8
        {
            get { return _isCase8; }
            set
            {
                if (_isCase8 != value)
                {
                    Position.Common.UnitCase = 8;

                    OnPropertyChanged("IsCase8");
                }
            }
        }

        /// <summary>
        /// Gets or sets if the case is selected
        /// </summary>
        public bool IsCase9
        {
            get { return _isCase9; }
            set
            {
                if (_isCase9 != value)
                {
                    Position.Common.UnitCase = 9;

                    OnPropertyChanged("IsCase9");
                }
            }
        }

        /// <summary>
        /// Gets or sets if the case is selected
        /// </summary>
        public bool IsCase10
        {
            get { return _isCase10; }
            set
            {
                if (_isCase10 != value)
                {
                    Position.Common.UnitCase = 10;

                    OnPropertyChanged("IsCase10");
                }
            }
        }
        /// <summary>
        /// Gets or sets if the case is selected
        /// </summary>
        public bool IsCase101
        {
            get { return _isCase101; }
            set
            {
                if (_isCase101 != value)
                {
                    // Writes 101, the same number setCurrentCase maps back to _isCase101.
                    Position.Common.UnitCase = 101;

                    OnPropertyChanged("IsCase101");
                }
            }
        }

        #endregion CaseIs

        #region MenuItem-Array

        /// <summary>
        /// Gets the fileMenu array
        /// </summary>
        public string[] FileMenu_Array
        {
            get
            {
                // A new array is built on each read. The first entry is the File resource,
                // followed by the item captions in order.
                return new string[] { 
                    Ressource.GeneralRessource.File,
                    Ressource.GeneralRessource.New,
                    Ressource.GeneralRessource.Open,
                    Ressource.GeneralRessource.Save,
                    Ressource.GeneralRessource.SaveAs,
                    Ressource.GeneralRessource.Preview,
                    Ressource.GeneralRessource.Print,
                    Ressource.GeneralRessource.Close,
                    Ressource.GeneralRessource.PageSettings   
                       };
            }
        }

        /// <summary>
        /// Gets the viewMenu array
        /// </summary>
        public string[] ViewMenu_Array
        {
            get 
            {
                // Rebuilt on each read, starting with the View resource.
                return new string[] { 
                    Ressource.GeneralRessource.View,
                    Ressource.GeneralRessource.ProjectExplorer,
                    Ressource.GeneralRessource.Project,
                    Ressource.GeneralRessource.PartList,
                    Ressource.GeneralRessource.Language,
                    Ressource.GeneralRessource.OrderListHALFENDEHAPunchingShearSystem,
                    Ressource.GeneralRessource.TenderSpecifications,
                    Ressource.GeneralRessource.PDFOrderFromHDB,
                    Ressource.GeneralRessource.PDFOrderFromShearRail,
                    Ressource.GeneralRessource.PDFOrderFromEuropilz,
                    Ressource.GeneralRessource.PDFDataSheed,
                    Ressource.GeneralRessource.ExcelOrderFromHDB,
                    Ressource.GeneralRessource.ExcelOrderFromShearRail,
                    Ressource.GeneralRessource.ExcelOrderFromEuropilz,
                    Ressource.GeneralRessource.ExcelDataSheed,
                    Ressource.GeneralRessource.PDFOrderForms,
                    Ressource.GeneralRessource.ExcelOrderForms};
            }
        }

        /// <summary>
        /// Gets the resultsMenu array
        /// </summary>
        public string[] ResultsMenu_Array
        {
            get 
            {
                return new string[] { 
                    Ressource.GeneralRessource.Results,
                    Ressource.GeneralRessource.ShowResults, 
                    Ressource.GeneralRessource.ResultsClear}; 
            }
        }
        /// <summary>
        /// Gets the themesMenu array
        /// </summary>
        public string[] ThemesMenu_Array
        {
            get
            {
                return new string[] {
                    Ressource.GeneralRessource.Themes
                    };
            }
        }
        /// <summary>
        /// Gets the toolsMenu array
        /// </summary>
        public string[] ToolsMenu_Array
        {
            get 
            {
                return new string[] { 
                    Ressource.GeneralRessource.Tools,
                    Ressource.GeneralRessource.Registration, 
                    Ressource.GeneralRessource.Options}; 
            }
        }

        /// <summary>
        /// Gets the helpMenu
        /// </summary>
        public string[] HelpMenu_Array
        {
            get 
            {
                return new string[] { 
                    Ressource.GeneralRessource.Help,
                    Ressource.GeneralRessource.Search,
                    Ressource.GeneralRessource.Index,
                    Ressource.GeneralRessource.Content,
                    Ressource.GeneralRessource.AboutHDB,
                    Ressource.GeneralRessource.Contact,
                    Ressource.GeneralRessource.HDBLog,
                    Ressource.GeneralRessource.Update}; 
            }
        }

        #endregion MenuItem-Array

        #region Themes
        /// <summary>
        /// Gets or sets the list of themes.
        /// </summary>
        public System.Collections.Generic.IEnumerable<string> Themes
        {
            get { return m_themes; }
            set 
            {
                // Compares references. The stored collection is always a fresh copy, so any
                // sequence other than the instance this getter returns counts as a change; later
                // additions to the source sequence do not appear here.
                if (Themes != value)
                {
                    m_themes = new ObservableCollection<string>(value);
                    OnPropertyChanged("Themes");
                }
            }
        }

        #endregion

        #region Country
        /// <summary>
        /// Gets the list of countries for the current user interface culture.
        /// </summary>
        public ObservableCollection<Country> CountryList
        {
            // The same instance for the lifetime of the view model, filled once in the
            // constructor.
            get { return m_countries; }
        }
        

        /// <summary>
        /// Sets the application culture information to the specified culture.
        /// </summary>
        /// <param name="country">The country to switch to.</param>
        public bool setLanguage(Country country)
        {
            // A null country returns false and leaves both cultures untouched.
            if (country != null)
            {
                // Both cultures are switched when either differs from the target; if both already
                // match, nothing changes and false is returned.
                if (!Thread.CurrentThread.CurrentCulture.Equals(country.CultureInfo) || !Thread.CurrentThread.CurrentUICulture.Equals(country.CultureInfo))
                {
                    Thread.CurrentThread.CurrentCulture = country.CultureInfo;
                    Thread.CurrentThread.CurrentUICulture = country.CultureInfo;
                    return true;
                }
            }
            return false;
        }

        #endregion

        #region Descriptions of the actual case

        /// <summary>
        /// Gets the Case1 description
        /// </summary>
        public string Case1_Description
        { 
            // The localized Case word, a space and the number.
            get { return Ressource.GeneralRessource.Case + " 1"; }
        }

        /// <summary>
        /// Gets the Case2 description
        /// </summary>
        public string Case2_Description
        { 
            get { return Ressource.GeneralRessource.Case + " 2"; }
        }

        /// <summary>
        /// Gets the Case3 description
        /// </summary>
        public string Case3_Description
        { 
            get { return Ressource.GeneralRessource.Case + " 3"; }
        }

        /// <summary>
        /// Gets the Case4 description
        /// </summary>
        public string Case4_Description
        { 
            get { return Ressource.GeneralRessource.Case + " 4"; }
        }

        /// <summary>
        /// Gets the Case5 description
        /// </summary>
        public string Case5_Description
        { 
            get { return Ressource.GeneralRessource.Case + " 5"; }
        }

        /// <summary>
        /// Gets the Case6 description
        /// </summary>
        public string Case6_Description
        { 
            get { return Ressource.GeneralRessource.Case + " 6"; }
        }

        /// <summary>
        /// Gets the Case7 description
        /// </summary>
        public string Case7_Description
        { 
            get { return Ressource.GeneralRessource.Case + " 7"; }
        }

        /// <summary>
        /// Gets the Case8 description
        /// </summary>
        public string Case8_Description
        { 
            get { return Ressource.GeneralRessource.Case + " 8"; }
        }

        /// <summary>
        /// Gets the Case9 description
        /// </summary>
        public string Case9_Description
        { 
            get { return Ressource.GeneralRessource.Case + " 9"; }
        }

        /// <summary>
        /// Gets the Case10 description
        /// </summary>
        public string Case10_Description
        { 
            get { return Ressource.GeneralRessource.Case + " 10"; }
        }

        /// <summary>
        /// Gets the Case101 description
        /// </summary>
        public string Case101_Description
        { 
            // A fixed literal, matching Case101_ToolTip.
            get { return "HDB-S"; }
        }


        /// <summary>
        /// Gets or sets the visibility of case 10
        /// </summary>
        public bool Case10_Visibility 
        { 
            get { return this._Case10_Visibility; }
            set 
            {
                // Notification only on a real change, since setDesignCode assigns this on every
                // design-code event.
                if (_Case10_Visibility != value)
                {
                    this._Case10_Visibility = value;
                    this.OnPropertyChanged("Case10_Visibility");
                }
            }
        }


        /// <summary>
        /// Gets or sets the visibility of case 101
        /// </summary>
        public bool Case101_Visibility 
        {
            get { return this._Case101_Visibility; }
            set 
            {
                if (_Case101_Visibility != value)
                {
                    this._Case101_Visibility = value;
                    this.OnPropertyChanged("Case101_Visibility");
                }
            }
        }

        #endregion Descriptions of the actual case

        #region Registration-Enabled
        /// <summary>
        /// Gets the  registration Enabled
        /// </summary>
        public bool Registration_Enabled
        {
            get 
            {
                // Always disabled under IsMBControled; otherwise enabled when the runtime
                // environment is "Local" or StartWithoutRemoteProtocol is set. Example: a
                // non-local environment with that flag set still enables it.
                return !IsMBControled && (Environments.GetTypeOfRuntimeEnvironment().Equals("Local") || ProgramProperties.StartWithoutRemoteProtocol); 
            }
        }
        #endregion Registration-Enabled

        #region PLUSVERSION
        /// <summary>
        /// Gets the PLUSVERSION visible
        /// </summary>
        public bool PLUSVERSION_Visibility
        {
            get
            {
                // Without a plus service the menu item stays hidden.
                if (this.plusService == null)
                {
                    return false;
                }
                else
                {
                    return this.plusService.IsUnlock;
                }
            }
        }

        /// <summary>
        /// Gets or sets the PLUSVERSION IsChecked
        /// </summary>
        public bool PLUSVERSION_IsChecked
        {
            get
            {
                if (this.plusService == null)
                {
                    return false;
                }
                else
                {
                    return this.plusService.Enabled;
                }
            }
            // Without a service the value is discarded. The view is told to re-read this property
            // only when the service raises IsActive.
            set
            {
                if (this.plusService != null)
                {
                    this.plusService.Enabled = value;
                }
            }
        }
        #endregion

        /// <summary>
        /// Gets the Back to CAD description
        /// </summary>
        public string BackToCAD_Description
        {
            get { return Ressource.GeneralRessource.CAD; }
        }

        #region Helper


        #region Themes handling

        public bool IsSelectedTheme(string theme)
        {
            // The static String.Equals treats two nulls as equal, so a null argument matches when
            // no theme is set.
            return String.Equals(this.getService<IThemesService>().Theme, theme);
        }

        /// <summary>
        /// Selects the theme.
        /// </summary>
        /// <param name="theme">The theme.</param>
        public void SelectTheme(string theme)
        {
            // Writes only to the service; no notification is raised from this class.
            this.getService<IThemesService>().Theme = theme;
        }
        #endregion

        #region Allplan

        public ICommand AllPlanSave
        {
            // Exposes the Allplan service's own command object; this class adds no command logic.
            get { return allPlanService.Save; }
        }

        public ICommand AllPlanView3D
        {
            get { return allPlanService.View3D; }
        }

        public Visibility AllPlan_Visibility
        {
            get
            {
                // Depends only on whether the service was found, which is fixed after the
                // constructor.
                if (allPlanService == null)
                {
                    return Visibility.Collapsed;
                }
                else
                {
                    return Visibility.Visible;
                }
            }
        }
        #endregion

        /// <summary>
        /// Gets the back to CAD visibility
        /// </summary>
        public Visibility BackToCAD_Visibility
        {
            get
            {
                // Shown only in allplan mode, where the tool was started from a CAD program and can
                // return to it.
                if (this.hdbdata.ProgramMode == SOLRITO.Contracts.EnumDictionary.ProgramMode.allplan)
                {
                    return Visibility.Visible;
                }
                else
                {
                    return Visibility.Collapsed;
                }
            }
        }

        /// <summary>
        /// Gets the Allplan Save visibility
        /// </summary>
        public Visibility AllplanSave_Visibility
        {
            get
            {
                // The Allplan save is offered only in the stand-alone mode (Steel), which is the opposite
                // condition to the back-to-CAD button.
                if (this.hdbdata.ProgramMode == SOLRITO.Contracts.EnumDictionary.ProgramMode.Steel)
                {
                    return Visibility.Visible;
                }
                else
                {
                    return Visibility.Collapsed;
                }
            }
        }
        #endregion
    }
}
