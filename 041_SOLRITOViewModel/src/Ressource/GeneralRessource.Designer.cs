namespace SOLRITO.ViewModel.Ressource {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class GeneralRessource {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal GeneralRessource() {
        }
        
        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("HDB.ViewModel.Ressource.GeneralRessource", typeof(GeneralRessource).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Overrides the current thread's CurrentUICulture property for all
        ///   resource lookups using this strongly typed resource class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to About HDB.
        /// </summary>
        public static string AboutHDB {
            get {
                return ResourceManager.GetString("AboutHDB", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Allplan view XML.
        /// </summary>
        public static string AllPlanViewXML {
            get {
                return ResourceManager.GetString("AllPlanViewXML", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Apply.
        /// </summary>
        public static string Apply {
            get {
                return ResourceManager.GetString("Apply", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Arrangement of FDB II.
        /// </summary>
        public static string ArrangementOfFDBII {
            get {
                return ResourceManager.GetString("ArrangementOfFDBII", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Back.
        /// </summary>
        public static string Back {
            get {
                return ResourceManager.GetString("Back", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Back to the cad program.
        /// </summary>
        public static string BackToTheCADProgram {
            get {
                return ResourceManager.GetString("BackToTheCADProgram", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Bottom.
        /// </summary>
        public static string Bottom {
            get {
                return ResourceManager.GetString("Bottom", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to CAD.
        /// </summary>
        public static string CAD {
            get {
                return ResourceManager.GetString("CAD", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Calculation.
        /// </summary>
        public static string Calculation {
            get {
                return ResourceManager.GetString("Calculation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Case.
        /// </summary>
        public static string Case {
            get {
                return ResourceManager.GetString("Case", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Cast in situ slab.
        /// </summary>
        public static string CastInSituSlab {
            get {
                return ResourceManager.GetString("CastInSituSlab", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Circular column corner.
        /// </summary>
        public static string CircularColumnCorner {
            get {
                return ResourceManager.GetString("CircularColumnCorner", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Circular column edge.
        /// </summary>
        public static string CircularColumnEdge {
            get {
                return ResourceManager.GetString("CircularColumnEdge", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Circular column internal.
        /// </summary>
        public static string CircularColumnInternal {
            get {
                return ResourceManager.GetString("CircularColumnInternal", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Close.
        /// </summary>
        public static string Close {
            get {
                return ResourceManager.GetString("Close", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Component.
        /// </summary>
        public static string Component {
            get {
                return ResourceManager.GetString("Component", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Contact.
        /// </summary>
        public static string Contact {
            get {
                return ResourceManager.GetString("Contact", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Content.
        /// </summary>
        public static string Content {
            get {
                return ResourceManager.GetString("Content", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Copy position.
        /// </summary>
        public static string CopyPosition {
            get {
                return ResourceManager.GetString("CopyPosition", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Creators of the program.
        /// </summary>
        public static string CreatorsOfTheProgram {
            get {
                return ResourceManager.GetString("CreatorsOfTheProgram", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Description.
        /// </summary>
        public static string Description {
            get {
                return ResourceManager.GetString("Description", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Designation.
        /// </summary>
        public static string Designation {
            get {
                return ResourceManager.GetString("Designation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Direction of FDB II.
        /// </summary>
        public static string DirectionOfFDBII {
            get {
                return ResourceManager.GetString("DirectionOfFDBII", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Direction of load.
        /// </summary>
        public static string DirectionOfLoad {
            get {
                return ResourceManager.GetString("DirectionOfLoad", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Distance beside column.
        /// </summary>
        public static string DistanceBesideColumn {
            get {
                return ResourceManager.GetString("DistanceBesideColumn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Distance to face of column.
        /// </summary>
        public static string DistanceToFaceOfColumn {
            get {
                return ResourceManager.GetString("DistanceToFaceOfColumn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Elements built from.
        /// </summary>
        public static string ElementsBuiltFrom {
            get {
                return ResourceManager.GetString("ElementsBuiltFrom", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to End of wall.
        /// </summary>
        public static string EndOfWall {
            get {
                return ResourceManager.GetString("EndOfWall", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Excel data sheet.
        /// </summary>
        public static string ExcelDataSheed {
            get {
                return ResourceManager.GetString("ExcelDataSheed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Excel order forms.
        /// </summary>
        public static string ExcelOrderForms {
            get {
                return ResourceManager.GetString("ExcelOrderForms", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Excel order form Europilz.
        /// </summary>
        public static string ExcelOrderFromEuropilz {
            get {
                return ResourceManager.GetString("ExcelOrderFromEuropilz", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Excel order form HDB.
        /// </summary>
        public static string ExcelOrderFromHDB {
            get {
                return ResourceManager.GetString("ExcelOrderFromHDB", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Excel order form shear rail.
        /// </summary>
        public static string ExcelOrderFromShearRail {
            get {
                return ResourceManager.GetString("ExcelOrderFromShearRail", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Export Nemetschek XML.
        /// </summary>
        public static string ExportNemetschekXML {
            get {
                return ResourceManager.GetString("ExportNemetschekXML", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to File.
        /// </summary>
        public static string File {
            get {
                return ResourceManager.GetString("File", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Floor slab.
        /// </summary>
        public static string FloorSlab {
            get {
                return ResourceManager.GetString("FloorSlab", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Forward.
        /// </summary>
        public static string Forward {
            get {
                return ResourceManager.GetString("Forward", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to General.
        /// </summary>
        public static string General {
            get {
                return ResourceManager.GetString("General", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Geometry.
        /// </summary>
        public static string Geometry {
            get {
                return ResourceManager.GetString("Geometry", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to HDB log.
        /// </summary>
        public static string HDBLog {
            get {
                return ResourceManager.GetString("HDBLog", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to HDB complete.
        /// </summary>
        public static string HDBcomplete {
            get {
                return ResourceManager.GetString("HDBcomplete", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Help.
        /// </summary>
        public static string Help {
            get {
                return ResourceManager.GetString("Help", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to In cooperation with.
        /// </summary>
        public static string InCooperationWith {
            get {
                return ResourceManager.GetString("InCooperationWith", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Index.
        /// </summary>
        public static string Index {
            get {
                return ResourceManager.GetString("Index", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Input.
        /// </summary>
        public static string Input {
            get {
                return ResourceManager.GetString("Input", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Internal corner.
        /// </summary>
        public static string InternalCorner {
            get {
                return ResourceManager.GetString("InternalCorner", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Joint horizontal alignment.
        /// </summary>
        public static string JointHorizontalAlignment {
            get {
                return ResourceManager.GetString("JointHorizontalAlignment", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Joint perpendicular to FDB II.
        /// </summary>
        public static string JointPerpendicularToFDBII {
            get {
                return ResourceManager.GetString("JointPerpendicularToFDBII", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Joint parallel to FDB II.
        /// </summary>
        public static string JointToFDBII {
            get {
                return ResourceManager.GetString("JointToFDBII", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Joint vertical alignment.
        /// </summary>
        public static string JointVerticalAlignment {
            get {
                return ResourceManager.GetString("JointVerticalAlignment", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Language.
        /// </summary>
        public static string Language {
            get {
                return ResourceManager.GetString("Language", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Max. girder count beside the column.
        /// </summary>
        public static string MaxGirderCountBesideColumn {
            get {
                return ResourceManager.GetString("MaxGirderCountBesideColumn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Max. girder count in front of the column.
        /// </summary>
        public static string MaxGirderCountFrontColumn {
            get {
                return ResourceManager.GetString("MaxGirderCountFrontColumn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Max. lattice girder length.
        /// </summary>
        public static string MaxLatticegirderLength {
            get {
                return ResourceManager.GetString("MaxLatticegirderLength", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to NEW: Design and verification of Dalnono DURA steel heads to increase the punching shear resistance i.
        /// </summary>
        public static string NEWDesignAndVerificationOfDalnonoDURASteelHeadsToIncreaseThePunchingShearResistanceInSlabsAndFoundationsInAccordanceWithDINEN199211InConjunctionWithDINEN199211NATheDalnonoDURASteelHeadPunchingShearReinforcementWasGrantedNationalTechnicalApprovalGeneralConstructionTechniquePermitNumberZ155382OnJune102024TheCombinationOfDalnonoDURASteelHeadAndDalnonoHDBShearRailEnablesVeryHighPunchingShearCapacitiesToBeAchievedRNPleaseDoNotHesitateToContactUsForFurtherInformation {
            get {
                return ResourceManager.GetString("NEWDesignAndVerificationOfDalnonoDURASteelHeadsToIncreaseThePunchingShearResistanceInSlabsAndFoundationsInAccordanceWithDINEN199211InConjunctionWithDINEN199211NATheDalnonoDURASteelHeadPunchingShearReinforcementWasGrantedNationalTechnicalApprovalGeneralConstructionTechniquePermitNumberZ155382OnJune102024TheCombinationOfDalnonoDURASteelHeadAndDalnonoHDBShearRailEnablesVeryHighPunchingShearCapacitiesToBeAchievedRNPleaseDoNotHesitateToContactUsForFurtherInformation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to New.
        /// </summary>
        public static string New {
            get {
                return ResourceManager.GetString("New", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to New data list.
        /// </summary>
        public static string NewDataList {
            get {
                return ResourceManager.GetString("NewDataList", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to New position.
        /// </summary>
        public static string NewPosition {
            get {
                return ResourceManager.GetString("NewPosition", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Open.
        /// </summary>
        public static string Open {
            get {
                return ResourceManager.GetString("Open", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Open file.
        /// </summary>
        public static string OpenFile {
            get {
                return ResourceManager.GetString("OpenFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Options.
        /// </summary>
        public static string Options {
            get {
                return ResourceManager.GetString("Options", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Order list punching shear system.
        /// </summary>
        public static string OrderListHALFENDEHAPunchingShearSystem {
            get {
                return ResourceManager.GetString("OrderListHALFENDEHAPunchingShearSystem", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Oval column internal.
        /// </summary>
        public static string OvalColumnInternal {
            get {
                return ResourceManager.GetString("OvalColumnInternal", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to PDF data sheet.
        /// </summary>
        public static string PDFDataSheed {
            get {
                return ResourceManager.GetString("PDFDataSheed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to PDF order forms.
        /// </summary>
        public static string PDFOrderForms {
            get {
                return ResourceManager.GetString("PDFOrderForms", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to PDF order form Europilz.
        /// </summary>
        public static string PDFOrderFromEuropilz {
            get {
                return ResourceManager.GetString("PDFOrderFromEuropilz", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to PDF order form HDB.
        /// </summary>
        public static string PDFOrderFromHDB {
            get {
                return ResourceManager.GetString("PDFOrderFromHDB", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to PDF order form shear rail.
        /// </summary>
        public static string PDFOrderFromShearRail {
            get {
                return ResourceManager.GetString("PDFOrderFromShearRail", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Page preview all positions.
        /// </summary>
        public static string PagePreviewAllPositions {
            get {
                return ResourceManager.GetString("PagePreviewAllPositions", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Page settings.
        /// </summary>
        public static string PageSettings {
            get {
                return ResourceManager.GetString("PageSettings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Part list.
        /// </summary>
        public static string PartList {
            get {
                return ResourceManager.GetString("PartList", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Penetration depth.
        /// </summary>
        public static string PenetrationDepth {
            get {
                return ResourceManager.GetString("PenetrationDepth", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Prefabricated slab.
        /// </summary>
        public static string PrefabricatedSlab {
            get {
                return ResourceManager.GetString("PrefabricatedSlab", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Preview.
        /// </summary>
        public static string Preview {
            get {
                return ResourceManager.GetString("Preview", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Print.
        /// </summary>
        public static string Print {
            get {
                return ResourceManager.GetString("Print", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Print all positions.
        /// </summary>
        public static string PrintAllPositions {
            get {
                return ResourceManager.GetString("PrintAllPositions", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Print export.
        /// </summary>
        public static string PrintExport {
            get {
                return ResourceManager.GetString("PrintExport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Project.
        /// </summary>
        public static string Project {
            get {
                return ResourceManager.GetString("Project", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Project explorer.
        /// </summary>
        public static string ProjectExplorer {
            get {
                return ResourceManager.GetString("ProjectExplorer", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Rectangular column corner.
        /// </summary>
        public static string RectangularColumnCorner {
            get {
                return ResourceManager.GetString("RectangularColumnCorner", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Rectangular column edge parallel to a.
        /// </summary>
        public static string RectangularColumnEdgeParallelToA {
            get {
                return ResourceManager.GetString("RectangularColumnEdgeParallelToA", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Rectangular column edge parallel to b.
        /// </summary>
        public static string RectangularColumnEdgeParallelToB {
            get {
                return ResourceManager.GetString("RectangularColumnEdgeParallelToB", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Rectangular column internal.
        /// </summary>
        public static string RectangularColumnInternal {
            get {
                return ResourceManager.GetString("RectangularColumnInternal", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Registration.
        /// </summary>
        public static string Registration {
            get {
                return ResourceManager.GetString("Registration", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Results.
        /// </summary>
        public static string Results {
            get {
                return ResourceManager.GetString("Results", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Results clear.
        /// </summary>
        public static string ResultsClear {
            get {
                return ResourceManager.GetString("ResultsClear", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to SOLRITO 2er/3er.
        /// </summary>
        public static string SOLRITO2er3er {
            get {
                return ResourceManager.GetString("SOLRITO2er3er", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to SOLRITO steel shear head.
        /// </summary>
        public static string SOLRITOSteelShearHead {
            get {
                return ResourceManager.GetString("SOLRITOSteelShearHead", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Save.
        /// </summary>
        public static string Save {
            get {
                return ResourceManager.GetString("Save", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Save as.
        /// </summary>
        public static string SaveAs {
            get {
                return ResourceManager.GetString("SaveAs", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Save data list.
        /// </summary>
        public static string SaveFileDataList {
            get {
                return ResourceManager.GetString("SaveFileDataList", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Scale factor (manually).
        /// </summary>
        public static string ScaleFactorManually {
            get {
                return ResourceManager.GetString("ScaleFactorManually", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Search.
        /// </summary>
        public static string Search {
            get {
                return ResourceManager.GetString("Search", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Securing deformability with reinforcement.
        /// </summary>
        public static string SecuringDeformabilityWithReinforcement {
            get {
                return ResourceManager.GetString("SecuringDeformabilityWithReinforcement", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Show hints at the next design code change.
        /// </summary>
        public static string ShowHintsAtNextDesignCodeChange {
            get {
                return ResourceManager.GetString("ShowHintsAtNextDesignCodeChange", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Show results.
        /// </summary>
        public static string ShowResults {
            get {
                return ResourceManager.GetString("ShowResults", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Single foundation.
        /// </summary>
        public static string SingleFoundation {
            get {
                return ResourceManager.GetString("SingleFoundation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Slab rotation.
        /// </summary>
        public static string SlabRotation {
            get {
                return ResourceManager.GetString("SlabRotation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Level of approximation.
        /// </summary>
        public static string SlabRotation_ApproximationLevel {
            get {
                return ResourceManager.GetString("SlabRotation_ApproximationLevel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Bending{0}moment.
        /// </summary>
        public static string SlabRotation_BendingMoment_Format {
            get {
                return ResourceManager.GetString("SlabRotation_BendingMoment_Format", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Distance of the{0}moment zero point.
        /// </summary>
        public static string SlabRotation_DistanceOfMomentZeroPoint_Format {
            get {
                return ResourceManager.GetString("SlabRotation_DistanceOfMomentZeroPoint_Format", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Level of approximation 3: the slab rotation follows from the entered moments and distances..
        /// </summary>
        public static string SlabRotation_Option3Hint {
            get {
                return ResourceManager.GetString("SlabRotation_Option3Hint", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Surface roughness.
        /// </summary>
        public static string SurfaceRoughness {
            get {
                return ResourceManager.GetString("SurfaceRoughness", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Tender specifications.
        /// </summary>
        public static string TenderSpecifications {
            get {
                return ResourceManager.GetString("TenderSpecifications", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Themes.
        /// </summary>
        public static string Themes {
            get {
                return ResourceManager.GetString("Themes", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Tools.
        /// </summary>
        public static string Tools {
            get {
                return ResourceManager.GetString("Tools", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Top.
        /// </summary>
        public static string Top {
            get {
                return ResourceManager.GetString("Top", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Update.
        /// </summary>
        public static string Update {
            get {
                return ResourceManager.GetString("Update", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Upper loop of diagonals.
        /// </summary>
        public static string UpperLoopOfDiagonals {
            get {
                return ResourceManager.GetString("UpperLoopOfDiagonals", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Verification of shear at the interface.
        /// </summary>
        public static string VerificationOfShearAtTheInterface {
            get {
                return ResourceManager.GetString("VerificationOfShearAtTheInterface", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to View.
        /// </summary>
        public static string View {
            get {
                return ResourceManager.GetString("View", resourceCulture);
            }
        }
    }
}
