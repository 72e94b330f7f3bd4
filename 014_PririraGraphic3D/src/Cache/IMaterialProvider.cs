/*
 * Supplies a shared 3D material that raises change notices, and binds models so they follow it.
 */
using Petzold.Media3D;
using System.ComponentModel;
using System.Windows.Media.Media3D;

namespace Pririra.Graphic3D.Cache
{
    public interface IMaterialProvider : INotifyPropertyChanged
    {
        Material Material { get; set; }

        void AddClientBinding(ModelVisualBase model);
        void AddClientBinding(GeometryModel3D model);
    }
}
