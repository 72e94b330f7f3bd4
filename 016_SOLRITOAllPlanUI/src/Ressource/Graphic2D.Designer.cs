namespace SOLRITO.AllPlan.UI.Ressource {
    /// <summary>
    ///   A strongly-typed resource class for the texts in Graphic2D.resx.
    /// </summary>
    internal class Graphic2D {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        internal Graphic2D() {
        }

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if ((resourceMan == null)) {
                    resourceMan = new global::System.Resources.ResourceManager("SOLRITO.AllPlan.UI.Ressource.Graphic2D", typeof(Graphic2D).Assembly);
                }
                return resourceMan;
            }
        }

        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }

        internal static string View3DWindow {
            get {
                return ResourceManager.GetString("View3DWindow", resourceCulture);
            }
        }

        internal static string ZoomAll {
            get {
                return ResourceManager.GetString("ZoomAll", resourceCulture);
            }
        }

        internal static string ZoomPlus {
            get {
                return ResourceManager.GetString("ZoomPlus", resourceCulture);
            }
        }

        internal static string ZoomMinus {
            get {
                return ResourceManager.GetString("ZoomMinus", resourceCulture);
            }
        }

        internal static string ZoomWindow {
            get {
                return ResourceManager.GetString("ZoomWindow", resourceCulture);
            }
        }

        internal static string Measuring {
            get {
                return ResourceManager.GetString("Measuring", resourceCulture);
            }
        }

        internal static string Copy {
            get {
                return ResourceManager.GetString("Copy", resourceCulture);
            }
        }

        internal static string Preview {
            get {
                return ResourceManager.GetString("Preview", resourceCulture);
            }
        }

        internal static string Print {
            get {
                return ResourceManager.GetString("Print", resourceCulture);
            }
        }

        internal static string DXF {
            get {
                return ResourceManager.GetString("DXF", resourceCulture);
            }
        }

        internal static string Font {
            get {
                return ResourceManager.GetString("Font", resourceCulture);
            }
        }

        internal static string FontSizeUp {
            get {
                return ResourceManager.GetString("FontSizeUp", resourceCulture);
            }
        }

        internal static string FontSizeDefault {
            get {
                return ResourceManager.GetString("FontSizeDefault", resourceCulture);
            }
        }

        internal static string FontSizeDown {
            get {
                return ResourceManager.GetString("FontSizeDown", resourceCulture);
            }
        }

        internal static string DisplayOfGroundPlanOnOff {
            get {
                return ResourceManager.GetString("DisplayOfGroundPlanOnOff", resourceCulture);
            }
        }

        internal static string DisplayOfSectionOnOff {
            get {
                return ResourceManager.GetString("DisplayOfSectionOnOff", resourceCulture);
            }
        }
    }
}
