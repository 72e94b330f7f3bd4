/*
 * Places an IMesh in the 3D scene through one GeometryModel3D, putting its material on both faces
 * and passing AutoRefresh on to the mesh. The generic subclass only retypes Mesh.
 */
using System.Windows;
using System.Windows.Media.Media3D;
using SOLRITO.Contracts;
using SellaVia.Common;

namespace SOLRITO.Graphic3D
{
    internal class MeshWrapper3D : AGraphic3DBase
    {
        #region properties     

        public GeometryModel3D Geometry { get; protected set; }

        protected static readonly DependencyProperty MaterialProperty = AHDBObject.Register<Material, MeshWrapper3D>(
           nameof(Material), null, AGraphic3DBase.OnPropertyChanged);

        public Material Material
        {
            get => GetValue<Material>(this, MaterialProperty);
            set => SetValue<Material>(this, MaterialProperty, value);
        }

        public IMesh Mesh { get; protected set; }

        #endregion properties

        public MeshWrapper3D()
        {
            Geometry = new GeometryModel3D();
            Add(Geometry);
        }

        /// <summary>
        /// Mesh is stored before Material and AutoRefresh are set, so the change handler already
        /// finds it. A null mesh fails at mesh.Geometry.
        /// </summary>
        public MeshWrapper3D(IMesh mesh, Material material) : this()
        {
            Mesh = mesh;
            Geometry.Geometry = mesh.Geometry;
            Material = material;
            AutoRefresh = true;
        }

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs args)
        {
            // AutoRefresh changes are passed on to the wrapped mesh, and are ignored while no mesh
            // is set.
            if (args.Property == AGraphic3DBase.AutoRefreshProperty)
            {
                if (Mesh != null)
                {
                    Mesh.AutoRefresh = (bool)args.NewValue;
                }
            }
            else if (args.Property == MaterialProperty)
            {
                if (Geometry != null)
                {
                    // The same material also goes on BackMaterial, because WPF leaves back faces
                    // unpainted when BackMaterial is null.
                    var m = (Material)args.NewValue;
                    Geometry.Material = m;
                    Geometry.BackMaterial = m;
                }
            }
        }
    }

    internal class MeshWrapper3D<T> : MeshWrapper3D where T : IMesh
    {
        public MeshWrapper3D()
        {
        }

        public MeshWrapper3D(T mesh, Material material) : base(mesh, material)
        {
        }

        /// <summary>
        /// Hides the base Mesh with a T-typed view of the same stored value, so setting either one
        /// changes both.
        /// </summary>
        public new T Mesh { get => (T)base.Mesh; protected set => base.Mesh = value; }
    }
}
