namespace SOLRITO.ViewModel.Ressource {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class GeometryRessource {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal GeometryRessource() {
        }
        
        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("HDB.ViewModel.Ressource.GeometryRessource", typeof(GeometryRessource).Assembly);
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
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Add.
        /// </summary>
        internal static string Add {
            get {
                return ResourceManager.GetString("Add", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Clear.
        /// </summary>
        internal static string Clear {
            get {
                return ResourceManager.GetString("Clear", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Column.
        /// </summary>
        internal static string Column {
            get {
                return ResourceManager.GetString("Column", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Column diameter.
        /// </summary>
        internal static string ColumnDiameter {
            get {
                return ResourceManager.GetString("ColumnDiameter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Column thickness.
        /// </summary>
        internal static string ColumnThickness {
            get {
                return ResourceManager.GetString("ColumnThickness", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Column width.
        /// </summary>
        internal static string ColumnWidth {
            get {
                return ResourceManager.GetString("ColumnWidth", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Concrete cover.
        /// </summary>
        internal static string ConcreteCover {
            get {
                return ResourceManager.GetString("ConcreteCover", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Diameter or size in x direction.
        /// </summary>
        internal static string DiameterOrSizeInXDirection {
            get {
                return ResourceManager.GetString("DiameterOrSizeInXDirection", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Distance from edge.
        /// </summary>
        internal static string DistanceFromEdge {
            get {
                return ResourceManager.GetString("DistanceFromEdge", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Do you want to delete all marked openings?.
        /// </summary>
        internal static string DoYouWantToDeleteAllMarkedOpenings {
            get {
                return ResourceManager.GetString("DoYouWantToDeleteAllMarkedOpenings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Down.
        /// </summary>
        internal static string Down {
            get {
                return ResourceManager.GetString("Down", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Geometry.
        /// </summary>
        internal static string Geometry {
            get {
                return ResourceManager.GetString("Geometry", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Insert.
        /// </summary>
        internal static string Insert {
            get {
                return ResourceManager.GetString("Insert", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Left.
        /// </summary>
        internal static string Left {
            get {
                return ResourceManager.GetString("Left", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Margin of support.
        /// </summary>
        internal static string MarginOfSupport {
            get {
                return ResourceManager.GetString("MarginOfSupport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Do you want to remove the marked openings?.
        /// </summary>
        internal static string MessageBoxRemovingOpeningsText {
            get {
                return ResourceManager.GetString("MessageBoxRemovingOpeningsText", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Openings.
        /// </summary>
        internal static string Openings {
            get {
                return ResourceManager.GetString("Openings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Position in x direction.
        /// </summary>
        internal static string PositionInXDirection {
            get {
                return ResourceManager.GetString("PositionInXDirection", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Position in y direction.
        /// </summary>
        internal static string PositionInYDirection {
            get {
                return ResourceManager.GetString("PositionInYDirection", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Remove.
        /// </summary>
        internal static string Remove {
            get {
                return ResourceManager.GetString("Remove", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Right.
        /// </summary>
        internal static string Right {
            get {
                return ResourceManager.GetString("Right", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Size in y direction.
        /// </summary>
        internal static string SizeInYDirection {
            get {
                return ResourceManager.GetString("SizeInYDirection", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Slab.
        /// </summary>
        internal static string Slab {
            get {
                return ResourceManager.GetString("Slab", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Slab thickness.
        /// </summary>
        internal static string SlabThickness {
            get {
                return ResourceManager.GetString("SlabThickness", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Spread of influence.
        /// </summary>
        internal static string SpreadOfInfluence {
            get {
                return ResourceManager.GetString("SpreadOfInfluence", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The edge is.
        /// </summary>
        internal static string TheEdgeIs {
            get {
                return ResourceManager.GetString("TheEdgeIs", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Up.
        /// </summary>
        internal static string Up {
            get {
                return ResourceManager.GetString("Up", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Wall thickness.
        /// </summary>
        internal static string WallThickness {
            get {
                return ResourceManager.GetString("WallThickness", resourceCulture);
            }
        }
    }
}
