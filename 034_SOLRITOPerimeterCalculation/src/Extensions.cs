/*
 * Maps a Vector2D through a WPF Matrix by way of a Point, writing the result back into the same
 * vector's X and Y.
 */
using System.Windows;
using System.Windows.Media;
using SellaVia.Math;

namespace SOLRITO.Perimeter.Calculation
{
	public static class Extensions
	{
		#region Public Methods

		public static void TransformVector2D(this Matrix mat, Vector2D vector)
		{
			var p = new Point(vector.X, vector.Y);
			p = mat.Transform(p);
			vector.X = p.X;
			vector.Y = p.Y;
		}

		#endregion Public Methods
	}
}
