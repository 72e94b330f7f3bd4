/*
 * Extension helpers for PointD: ordering a list of points by their angle around a centre, and
 * applying a WPF Matrix to a single point.
 */
namespace SOLRITO.Graphic3D {
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using System.Windows.Media;
	using SellaVia.Math;

	static class PointDExtensions {
		/// <summary>
		/// Orders points by ascending Atan2 angle of their offset from center, in degrees over
		/// (-180, 180]; for example a point straight right of center (0) precedes one straight
		/// above it (90), and one straight left (180) comes last.
		/// </summary>
		public static List<PointD> SortClockwise(this List<PointD> points, PointD center) {
			return (
					from p in points
					let p2 = new { p, X = p.X - center.X, Y = p.Y - center.Y }
					select new { p2, Angle = Math.Atan2(p2.Y, p2.X) * 180 / Math.PI } into entry
					orderby entry.Angle
					select entry.p2.p
				)
				.ToList();
		}
		/// <summary>
		/// Sorts around the mean of the points themselves.
		/// </summary>
		public static List<PointD> SortClockwise(this List<PointD> points) {
			// Enumerable.Average throws on an empty sequence, so this overload needs at least one
			// point.
			return points.SortClockwise(new PointD(points.Average(p => p.X), points.Average(p => p.Y)));
		}
		public static List<PointD> SortCounterClockwise(this List<PointD> points, PointD center) {
			return (
					from p in points
					let p2 = new { p, X = p.X - center.X, Y = p.Y - center.Y }
					select new { p2, Angle = Math.Atan2(p2.Y, p2.X) * 180 / Math.PI } into entry
					orderby entry.Angle descending
					select entry.p2.p
				)
				.ToList();
		}

		public static void Transform(this Matrix mat, PointD point) {
			// No method to transform this point in place
			var p = new System.Windows.Point(point.X, point.Y);
			// Matrix.Transform only accepts System.Windows.Point, so the coordinates are routed
			// through one and the result is assigned back to X and Y.
			p = mat.Transform(p);
			point.X = p.X;
			point.Y = p.Y;
		}
	}
}
