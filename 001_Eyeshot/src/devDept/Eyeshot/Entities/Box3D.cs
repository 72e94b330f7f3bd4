/*
 * Stores two corner points for a box; the constructor fills both through the same setters callers
 * use later.
 */
using devDept.Geometry;

namespace devDept.Eyeshot.Entities
{
	internal sealed class Box3D
	{
		private Point3D firstCorner;
		private Point3D secondCorner;

		/// <summary>
		/// Corners are stored as given, with no ordering or validation between them.
		/// </summary>
		public Box3D(Point3D first, Point3D second)
		{
			FirstCorner(first);
			SecondCorner(second);
		}

		public Point3D FirstCorner()
		{
			return firstCorner;
		}
		public void FirstCorner(Point3D value)
		{
			firstCorner = value;
		}

		public Point3D SecondCorner()
		{
			return secondCorner;
		}
		public void SecondCorner(Point3D value)
		{
			secondCorner = value;
		}
	}
}
