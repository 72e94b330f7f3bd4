/*
 * Shows a column in a WPF 3D scene, placed relative to a slab, with a reinforcement grid as a
 * child visual. Setting the data context wraps the new position in a VirtualPosition, and
 * setGeometry then rebuilds the mesh, computes center and translation offsets, rotates, and
 * finally applies contour offsets. Later property changes named "Slab.*", "Column.*" or certain
 * common settings repeat that rebuild with AutoRefresh suspended. m_vGeometry must be set before
 * any rebuild, because Slab and Column read through it.
 */
using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.Windows;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;

namespace SOLRITO.Graphic3D
{
    internal class Column3D : AServiceContainerWrapper3D<HDBPosition>
    {
        /// <summary>
        /// The setter is private, so only this class replaces the grid; grid replacement is handled
        /// in the ReinforcementGridProperty branch of OnPropertyChanged.
        /// </summary>
        protected static readonly DependencyPropertyKey ReinforcementGridKey = SOLRITO.Contracts.AHDBObject.RegisterReadOnly<ReinforcementGrid3D, Column3D>("ReinforcementGrid", (ReinforcementGrid3D)null, new PropertyChangedCallback(AGraphic3DBase.OnPropertyChanged));
        public static readonly DependencyProperty ReinforcementGridProperty = ReinforcementGridKey.DependencyProperty;

        /// <summary>
        /// Stays null until a non-null data context arrives; reading Slab or Column before then
        /// throws.
        /// </summary>
        private IGeometry m_vGeometry;
        /// <summary>
        /// Kept between rebuilds and reused while the required mesh type stays the same; otherwise
        /// a new mesh replaces it.
        /// </summary>
        private IMesh m_mesh;
        /// <summary>
        /// Added to the children once in the constructor; rebuilds only swap its Geometry for the
        /// current mesh's geometry.
        /// </summary>
        private GeometryModel3D m_geometry = new GeometryModel3D();

        public Column3D()
        {
            ReinforcementGrid = new ReinforcementGrid3D();

            center(0, 0, 0);

            Add(m_geometry);
            // At this point m_mesh is still null, so the AutoRefresh branch only forwards the flag
            // to the grid.
            AutoRefresh = true;

        }

        public GeometryModel3D Geometry
        {
            get
            {
                return m_geometry;
            }
        }

        private IVirtualSlab Slab
        {
            get
            {
                return m_vGeometry.VirtualSlab;
            }
        }

        private IVirtualSupport Column
        {
            get
            {
                return m_vGeometry.VirtualSupport;
            }
        }

        public ReinforcementGrid3D ReinforcementGrid
        {
            [DebuggerStepThrough]
            get { return AGraphic3DBase.GetValue<ReinforcementGrid3D>(this, ReinforcementGridProperty); }
            [DebuggerStepThrough]
            private set { AGraphic3DBase.SetValue<ReinforcementGrid3D>(this, ReinforcementGridKey, value); }
        }

        protected override void Dispose()
        {
        }

        /// <summary>
        /// Queues setGeometry for the listed names and for any name starting with "Slab." or
        /// "Column.", and ignores others. For example, "Slab.X" triggers a rebuild, while "Other.X"
        /// does nothing.
        /// </summary>
        protected override void OnPropertyChanged(object sender, PropertyChangedEventArgs args)
        {
            List<Action> rgActions = new List<Action>();
            switch (args.PropertyName)
            {
                case "Common.DesignCode": case "Common.UnitCase":
                case "Pririra.DirectionOfLoad": case "Common.Product":
                    rgActions.Add(() => { setGeometry(); });
                    break;
                default:
                    if (args.PropertyName.StartsWith("Slab.") || args.PropertyName.StartsWith("Column."))
                        rgActions.Add(() => { setGeometry(); });
                    break;
            }

            if (rgActions.Count > 0)
            {
                // The rebuild runs with AutoRefresh off, and the earlier value is then restored.
                // Restoring it passes through the AutoRefreshProperty branch, which re-enables
                // mesh refresh only for valid sizes.
                Boolean requs_AutoRefresh = AutoRefresh;

                AutoRefresh = false;

                foreach (Action oAction in rgActions)
                    oAction();

                AutoRefresh = requs_AutoRefresh;
            }
        }

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs args)
        {
            if (args.Property == DataContextProperty)
            {
                Boolean requs_AutoRefresh = AutoRefresh;

                AutoRefresh = false;

                IPosition oNewValue = (IPosition)args.NewValue;

                changeDataContextEvent(args);

                // A null data context leaves the previous m_vGeometry and geometry in place.
                if (oNewValue != null)
                {
                    m_vGeometry = new VirtualPosition((HDBPosition)oNewValue, LinearUnit);

                    setGeometry();
                }

                AutoRefresh = requs_AutoRefresh;
            }
            else if (args.Property == AutoRefreshProperty)
            {
                // For edge-type columns, refresh is allowed only when all three sizes exceed
                // 0.0001. With X=0.3, Y=0 and Z=0.3 it stays off even if the flag is true.
                // Cylinders simply follow the flag.
                if (m_mesh != null)
                    m_mesh.AutoRefresh = (Boolean)args.NewValue && (!Column.isEdge() || (Column.X > 0.0001 && Column.Y > 0.0001 && Column.Z > 0.0001));

                if (ReinforcementGrid != null)
                    ReinforcementGrid.AutoRefresh = (Boolean)args.NewValue;
            }
            else if (args.Property == ServiceContainerProperty)
            {
                if (ReinforcementGrid != null)
                    ReinforcementGrid.ServiceContainer = (IApplicationService)args.NewValue;
            }
            else if (args.Property == ReinforcementGridProperty)
            {
                // Moves the grid between children and gives the new grid this object's service
                // container.
                if (args.OldValue != null)
                    this.Remove((ReinforcementGrid3D)args.OldValue);

                if (args.NewValue != null)
                {
                    ReinforcementGrid3D oGrid = (ReinforcementGrid3D)args.NewValue;
                    oGrid.ServiceContainer = ServiceContainer;
                    this.Add(oGrid);
                }
            }

        }

        private void setGeometry()
        {
            // Calls made without a WPF application, or from a thread other than the dispatcher
            // thread, return without any rebuild.
            if (System.Windows.Application.Current == null || System.Threading.Thread.CurrentThread != System.Windows.Application.Current.Dispatcher.Thread) return;

            refreshMesh();

            // Offsets are computed again after refreshMesh, and adjustCenterTransform may then
            // override X and Z.
            setTx();
            setTy();
            setTz();
            adjustCenterTransform();
        }

        protected void refreshMesh()
        {
            // Edge columns use an oval or box mesh depending on GeoType. All other columns use a
            // cylinder with radius X/2 and length Y; for example, X=0.4 gives radius 0.2.
            if (Column.isEdge())
            {
                if (Column.GeoType == GeoType.Oval)
                {
                    Mesh.OvalColumnMesh oMesh;
                    if (m_mesh is Mesh.OvalColumnMesh && m_mesh != null)
                    {
                        oMesh = m_mesh as Mesh.OvalColumnMesh;
                    }
                    else
                    {
                        oMesh = new Mesh.OvalColumnMesh();
                    }

                    // Refresh is paused while all three sizes are assigned, and re-enabled only
                    // when each exceeds 0.0001.
                    oMesh.AutoRefresh = false;

                    oMesh.Width = Column.X;
                    oMesh.Height = Column.Y;
                    oMesh.Depth = Column.Z;

                    m_mesh = oMesh;

                    if (m_geometry != null)
                        m_geometry.Geometry = oMesh.Geometry;

                    oMesh.AutoRefresh = oMesh.Width > 0.0001 && oMesh.Height > 0.0001 && oMesh.Depth > 0.0001;
                }
                else
                {
                    NetGen.PolyMeshNetGenBox oMesh;
                    if (m_mesh is NetGen.PolyMeshNetGenBox && m_mesh != null)
                    {
                        oMesh = m_mesh as NetGen.PolyMeshNetGenBox;
                    }
                    else
                    {
                        oMesh = new NetGen.PolyMeshNetGenBox();
                    }

                    oMesh.Width = Column.X;
                    oMesh.Height = Column.Y;
                    oMesh.Depth = Column.Z;

                    m_mesh = oMesh;

                    if (m_geometry != null)
                        m_geometry.Geometry = oMesh.Geometry;

                    ((NetGen.PolyMeshNetGenBox)m_mesh).GeoType = Column.GeoType;

                    oMesh.AutoRefresh = oMesh.Width > 0.0001 && oMesh.Height > 0.0001 && oMesh.Depth > 0.0001;
                }
            }
            else
            {
                CylinderMesh oMesh;
                if (!(m_mesh is CylinderMesh))
                {
                    oMesh = new CylinderMesh();
                }
                else
                {
                    oMesh = m_mesh as CylinderMesh;
                }

                // The cylinder branch sets no AutoRefresh itself; the AutoRefreshProperty branch
                // controls it.
                oMesh.Radius = Column.X / 2;
                oMesh.Length = Column.Y;

                m_mesh = oMesh;

                if (m_geometry != null)
                    m_geometry.Geometry = oMesh.Geometry;
            }

            setTx();
            setTy();
            setTz();
            // With Column.X=0.4, Slab.X=2.0 and Slab.Y=0.25, the center is x=-0.8, y=-0.125.
            center((Column.X - Slab.X) / 2, -Slab.Y / 2, (Column.Z - Slab.Z) / 2);
            transform(Column.TranslationX, Column.TranslationY, Column.TranslationZ);
        }

        private void setTx()
        {
            // Edge columns compare the larger column side with the larger slab side. A 0.3×0.5
            // column on a 2.0×3.0 slab gives (0.5−3.0)/2 = −1.25.
            if (Column.GeoType == GeoType.Edge)
            {
                Double maxSupportSlabX = Math.Max(Column.X, Column.Z);
                Center.OffsetX = (maxSupportSlabX - Math.Max(Slab.X, Slab.Z)) / 2;
                Transformation.OffsetX = Column.TranslationX;
            }
            else
            {
                // In case 9 with RotationY at 90, the column's Z size lies along X, so Z replaces
                // X in the offset.
                if (m_vGeometry.Case == 9 && Column.RotationY == 90)
                    Center.OffsetX = (Column.Z - Slab.X) / 2;
                else
                    Center.OffsetX = (Column.X - Slab.X) / 2;

                Transformation.OffsetX = Column.TranslationX;
            }
            rotate();
        }

        private void setTy()
        {
            Center.OffsetY = -Slab.Y / 2;
            Transformation.OffsetY = Column.TranslationY;
            rotate();
            // Cancels the column's total Y offset for the grid. Center −0.125 plus translation 0.1
            // gives a grid offset of 0.025.
            if (ReinforcementGrid != null)
                ReinforcementGrid.Center.OffsetY = -(Center.OffsetY + Transformation.OffsetY);
        }

        private void setTz()
        {
            if (Column.GeoType == GeoType.Edge)
            {
                Double maxSupportSlabZ = Math.Max(Column.X, Column.Z);
                Center.OffsetZ = (maxSupportSlabZ - Math.Max(Slab.X, Slab.Z)) / 2;
                Transformation.OffsetZ = Column.TranslationZ;
            }
            else
            {
                // Mirrors setTx, using the column's X size along Z when case 9 is rotated by 90.
                if (m_vGeometry.Case == 9 && Column.RotationY == 90)
                    Center.OffsetZ = (Column.X - Slab.Z) / 2;
                else
                    Center.OffsetZ = (Column.Z - Slab.Z) / 2;

                Transformation.OffsetZ = Column.TranslationZ;
            }
            rotate();

        }

        private void rotate()
        {
            // The pivot is the sum of the center and translation offsets, so each setT* call
            // rotates about the latest position.
            Point3D oTransformPoint3D = new Point3D(Center.OffsetX + Transformation.OffsetX, Center.OffsetY + Transformation.OffsetY, Center.OffsetZ + Transformation.OffsetZ);

            rotate(oTransformPoint3D, Column.RotationX, Column.RotationY, Column.RotationZ);
            // The grid is rotated by the negated angles about its own origin, which counteracts
            // the column rotation it inherits as a child.
            if (ReinforcementGrid != null)
                ReinforcementGrid.rotate(new Point3D(), -Column.RotationX, -Column.RotationY, -Column.RotationZ);
                
        }

        private void adjustCenterTransform()
        {
            SOLRITO.Project.Column oColumn = m_vGeometry.Position.Geometry.Column;

            // Slab and support sizes are converted from meters to millimeters, and c and e are
            // read directly in millimeters, so all contour inputs share one unit.
            Double dSlabX = Slab.X * 1000,
                dSlabZ = Slab.Z * 1000,
                dColumnC = oColumn.get_c(SellaVia.Measurement.Linear.mm),
                dColumnE = oColumn.get_e(SellaVia.Measurement.Linear.mm),
                dSupportX = Slab.Column.X * 1000,
                dSupportZ = Slab.Column.Z * 1000,
                dAngleE = Slab.AngleE,
                dAngleC = Slab.AngleC;

            SellaVia.Math.PointD oTransX, oTransZ;

            ContourHelper.CreateContour(
                dSlabX,
                dSlabZ,
                dColumnC,
                dColumnE,
                dSupportX,
                dSupportZ,
                dAngleE,
                dAngleC,
                Slab.LeftOpen == false,
                Slab.RightOpen == false,
                Slab.RearOpen == false,
                Slab.FrontOpen == false,
                out oTransX,
                out oTransZ
            );

            // When the helper returns a point, the X offset becomes its X in meters and the
            // translation is zeroed. A null result keeps the setTx value.
            if (oTransX != null)
            {
                Center.OffsetX = oTransX.X / 1000;
                Transformation.OffsetX = 0;
            }

            if (oTransZ != null)
            {
                // The Z offset comes from the point's Y coordinate; for example, 150 mm becomes
                // 0.15.
                Center.OffsetZ = oTransZ.Y / 1000;
                Transformation.OffsetZ = 0;
            }
            rotate();
        }
    }
}
