/*
 * Compares two entities by getting each one's color from ViewportLayout.GetEntityColor using the
 * comparer's layer collection, then passing both entities and both colors to the base class's
 * CompareEntities.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.Windows.Controls;
using System.Windows.Threading;
using System.Windows;
using devDept.Eyeshot.Entities;
using devDept.Eyeshot.Entities.Lodable;
using devDept.Eyeshot.SubD;
using devDept.Eyeshot.Headless;
using devDept.Geometry;
using devDept.Eyeshot.Headless.Services;

namespace devDept.Eyeshot
{
    internal sealed class EntityComparer : EntityComparerBase
	{
		public EntityComparer(Point3D pointOnPlane, LayerKeyedCollection layers, MaterialKeyedCollection materials) : base(pointOnPlane, layers, materials)
		{
		}
		public override int Compare(Entity a, Entity b)
		{
			Color c = ViewportLayout.GetEntityColor(a, null, this.layers);
			Color d = ViewportLayout.GetEntityColor(b, null, this.layers);
			// The colors keep the same order as the entities, so c belongs to a and d belongs to
			// b.
			return this.CompareEntities(a, b, c, d);
		}
	}
}
