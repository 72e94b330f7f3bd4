/*
 * Generates a closed triangle mesh of a U-shaped section extruded along Z from -Length/2 to
 * +Length/2, with profile dimensions read in LinearUnit. Triangulate clears the output
 * collections, draws the two flat end caps, then calls triangulateStack for the side surfaces.
 * Each cap half comes from the horn helpers, which fan triangles over the tip radius R2 and the
 * root fillet R1 and hand back boundary points through out parameters, so plain quads can close
 * the gaps between the curves. Curves are sampled in 5-degree steps, the last step clamped to the
 * wall slope angle atan(Alfa/100).
 */
namespace SOLRITO.Graphic3D {
	using System.Diagnostics;
	using System.Windows;
	using System.Windows.Media;
	using System.Windows.Media.Media3D;
	using SOLRITO.Graphic3D.Mesh;
	using SOLRITO.Contracts;
	using SellaVia.Math;
	using System;

	/// <summary>
	/// Freezable mesh generator whose only inputs are the Profile and Length dependency properties,
	/// both registered with the PropertyChanged callback.
	/// </summary>
	class SteelShearHeadUMesh : MeshGeneratorBase {
		public static DependencyProperty ProfileProperty = AHDBObject.Register<SteelShearHeadUProfile, SteelShearHeadUMesh>("Profile", null, PropertyChanged);
		public static DependencyProperty LengthProperty = AHDBObject.Register<double, SteelShearHeadUMesh>("Length", 0, PropertyChanged);

		public SteelShearHeadUMesh() : base() { }

		public SteelShearHeadUProfile Profile {
			[DebuggerStepThrough]
			get { return (SteelShearHeadUProfile)GetValue(ProfileProperty); }
			[DebuggerStepThrough]
			set { SetValue(ProfileProperty, value); }
		}
		public double Length {
			[DebuggerStepThrough]
			get { return (double)GetValue(LengthProperty); }
			[DebuggerStepThrough]
			set { SetValue(LengthProperty, value); }
		}

		/// <summary>
		/// Freezable cloning calls this to get the blank instance that property values are copied
		/// into, so it must return this same type.
		/// </summary>
		protected override Freezable CreateInstanceCore() {
			return new SteelShearHeadUMesh();
		}
		/// <summary>
		/// The mesh is rebuilt from scratch on every call; the collections are cleared before the
		/// null check, so a missing Profile leaves an empty mesh.
		/// </summary>
		protected override void Triangulate(
			DependencyPropertyChangedEventArgs args,
			Point3DCollection vertices,
			Vector3DCollection normals,
			Int32Collection indices,
			PointCollection textures) {
			// Clear input
			vertices.Clear();
			normals.Clear();
			indices.Clear();
			textures.Clear();

			// Materialize properties
			var profile = Profile;
			if (profile == null)
				return;

			// Materialize properties
			var H = (double)profile.H.get_Value(LinearUnit);
			var B = (double)profile.B.get_Value(LinearUnit);
			var S = (double)profile.S.get_Value(LinearUnit);
			var T = (double)profile.T.get_Value(LinearUnit);
			var R1 = (double)profile.R1.get_Value(LinearUnit);
			var R2 = (double)profile.R2.get_Value(LinearUnit);
			var H1 = (double)profile.H1.get_Value(LinearUnit);

			var length = Length;

			// Scratch outlines for the left [0] and right [1] halves of one cap; the eight slots
			// are overwritten on each z pass.
			Point3D[][] stackCenter = new Point3D[2][];
			stackCenter.Initialize();

			stackCenter[0] = new Point3D[8];
			stackCenter[1] = new Point3D[8];
			// Runs twice for a positive length: z = -L/2, then +L/2, then 3L/2 fails z < L; Length
			// 100 gives caps at -50 and 50. With Length zero or negative the test fails at once
			// and no caps are drawn.
			for (double z = -length / 2; z < length; z += length) {
				double x = -H / 2;
				// Outer bottom corner, the bottom point at x = -H1/2, and the top of the base of
				// thickness S above it, where the root fillet starts.
				stackCenter[0][0] = new Point3D(-H / 2, -B / 2, z);
				stackCenter[0][1] = new Point3D(-H1 / 2, -B / 2, z);
				stackCenter[0][2] = new Point3D(-H1 / 2, -B / 2 + S, z);
				// The helpers emit the curved triangles themselves and return the fillet corner
				// and arc end (slots 3, 4) and the tip centre and arc end (slots 6, 5) that the
				// quads below connect.
				TriangulateLeftHornFeet(vertices, normals, indices, textures, stackCenter[0][2], profile, out stackCenter[0][3], out stackCenter[0][4]);
				TriangulateLeftHornTip(vertices, normals, indices, textures, x, z, profile, out stackCenter[0][6], out stackCenter[0][5]);
				// Point on the outer edge x = -H/2 level with the fillet's arc end, so the wall
				// splits into two quads.
				stackCenter[0][7] = new Point3D(stackCenter[0][0].X, stackCenter[0][4].Y, stackCenter[0][4].Z);
				// These quads fill the rest of the left half: the base under the fillet corner,
				// the lower wall, the upper wall up to the tip centre, and the base strip from
				// -H1/2 to the centreline x = 0.
				createRectangle(stackCenter[0][0], stackCenter[0][1], stackCenter[0][2], stackCenter[0][3], true, vertices, normals, indices, textures);
				createRectangle(stackCenter[0][0], stackCenter[0][3], stackCenter[0][4], stackCenter[0][7], true, vertices, normals, indices, textures);
				createRectangle(stackCenter[0][7], stackCenter[0][4], stackCenter[0][5], stackCenter[0][6], true, vertices, normals, indices, textures);
				createRectangle(stackCenter[0][1], stackCenter[0][1] + new Vector3D(1, 0, 0) * H1 / 2, stackCenter[0][2] + new Vector3D(1, 0, 0) * H1 / 2, stackCenter[0][2], true, vertices, normals, indices, textures);

				// Mirror of the left half with x negated, using the right-hand helpers; the base
				// strip runs from H1/2 back to x = 0.
				x = H / 2;
				stackCenter[1][0] = new Point3D(H / 2, -B / 2, z);
				stackCenter[1][1] = new Point3D(H1 / 2, -B / 2, z);
				stackCenter[1][2] = new Point3D(H1 / 2, -B / 2 + S, z);
				TriangulateRightHornFeet(vertices, normals, indices, textures, stackCenter[1][2], profile, out stackCenter[1][3], out stackCenter[1][4]);
				TriangulateRightHornTip(vertices, normals, indices, textures, x, z, profile, out stackCenter[1][6], out stackCenter[1][5]);
				stackCenter[1][7] = new Point3D(stackCenter[1][0].X, stackCenter[1][4].Y, stackCenter[1][4].Z);
				createRectangle(stackCenter[1][0], stackCenter[1][1], stackCenter[1][2], stackCenter[1][3], true, vertices, normals, indices, textures);
				createRectangle(stackCenter[1][0], stackCenter[1][3], stackCenter[1][4], stackCenter[1][7], true, vertices, normals, indices, textures);
				createRectangle(stackCenter[1][7], stackCenter[1][4], stackCenter[1][5], stackCenter[1][6], true, vertices, normals, indices, textures);
				createRectangle(stackCenter[1][1], stackCenter[1][1] - new Vector3D(1, 0, 0) * H1 / 2, stackCenter[1][2] - new Vector3D(1, 0, 0) * H1 / 2, stackCenter[1][2], true, vertices, normals, indices, textures);
			}

			// Side surfaces are built as one band over the full length, since triangulateStack
			// uses a single grid cell.
			triangulateStack(0, profile, vertices, normals, indices, textures);
		}


		/// <summary>
		/// Fans triangles from the tip centre (x, B/2 - R2) over the R2 arc from 90 degrees down to
		/// alfaD. With Alfa 10, alfaD is about 5.71, so passes start at 90, 85, ..., 10 and the
		/// last is clamped to end at 5.71, giving 17 triangles. Returns the centre and that clamped
		/// arc end.
		/// </summary>
		protected void TriangulateLeftHornTip(
			Point3DCollection vertices,
			Vector3DCollection normals,
			Int32Collection indices,
			PointCollection textures,
			double x, double z,
			SteelShearHeadUProfile profile,
			out Point3D hornTipCircleCenterPoint,
			out Point3D hornTipEndPoint
			) {
			Point3D tipCenterPoint = new Point3D();
			Point3D tipStartPoint = new Point3D();
			Point3D tipEndPoint = new Point3D();

			var degree = Math.PI / 180;

			// Materialize properties
			var B = (double)profile.B.get_Value(LinearUnit);
			var R2 = (double)profile.R2.get_Value(LinearUnit);

			var alfaD = (Math.Atan(profile.Alfa / 100) / degree);
			tipCenterPoint = new Point3D(x, B / 2 - R2, z);
			int alfa = 90;
			int d = 5;

			while (alfa > alfaD) {
				var x2 = tipCenterPoint.X + (R2) * Math.Cos(degree * alfa);
				var y2 = tipCenterPoint.Y + (R2) * Math.Sin(degree * alfa);

				var x3 = tipCenterPoint.X + (R2) * Math.Cos(degree * Math.Max(alfa - d, alfaD));
				var y3 = tipCenterPoint.Y + (R2) * Math.Sin(degree * Math.Max(alfa - d, alfaD));

				tipStartPoint = new Point3D(x3, y3, z);
				tipEndPoint = new Point3D(x2, y2, z);
				createTriangel(tipCenterPoint, tipStartPoint, tipEndPoint, true, vertices, normals, indices, textures);

				alfa -= d;
			}

			hornTipCircleCenterPoint = tipCenterPoint;
			hornTipEndPoint = tipStartPoint;
		}
		/// <summary>
		/// Fans the root fillet: the R1 circle is centred R1 above startPoint and swept from 270
		/// degrees down to 180 + alfaD. Every triangle shares a corner moved left of startPoint by
		/// diff = R1 * tan((90 - alfaD) / 2), where the tangents at both arc ends cross; with alfaD
		/// 0, diff is R1 and the arc is a quarter circle. Returns that corner and the clamped arc
		/// end.
		/// </summary>
		protected void TriangulateLeftHornFeet(
			Point3DCollection vertices,
			Vector3DCollection normals,
			Int32Collection indices,
			PointCollection textures,
			Point3D startPoint, SteelShearHeadUProfile profile,
			out Point3D cornerPoint,
			out Point3D endPoint
			) {
			Point3D circleCenterPoint = new Point3D();
			Point3D tipStartPoint = new Point3D();
			Point3D tipEndPoint = new Point3D();

			var degree = Math.PI / 180;

			// Materialize properties
			var R1 = (double)profile.R1.get_Value(LinearUnit);

			var alfaD = (Math.Atan(profile.Alfa / 100) / degree);

			var plusPoint = startPoint + new Vector3D(0, R1, 0);
			var diff = Math.Tan(degree * ((90 - alfaD) / 2)) * R1;

			tipStartPoint = startPoint + new Vector3D(-diff, 0, 0);
			int alfa = 270;
			int d = 5;

			while (alfa > 180 + alfaD) {
				var x1 = plusPoint.X + (R1) * Math.Cos(degree * alfa);
				var y1 = plusPoint.Y + (R1) * Math.Sin(degree * alfa);

				var x2 = plusPoint.X + (R1) * Math.Cos(degree * Math.Max(alfa - d, 180 + alfaD));
				var y2 = plusPoint.Y + (R1) * Math.Sin(degree * Math.Max(alfa - d, 180 + alfaD));

				tipEndPoint = new Point3D(x2, y2, plusPoint.Z);
				circleCenterPoint = new Point3D(x1, y1, plusPoint.Z);
				createTriangel(tipStartPoint, tipEndPoint, circleCenterPoint, true, vertices, normals, indices, textures);

				alfa -= d;
			}

			cornerPoint = tipStartPoint;
			endPoint = tipEndPoint;
		}
		/// <summary>
		/// Mirror of TriangulateLeftHornTip at x = H/2: the angle grows from 90 degrees, so the arc
		/// bends toward negative x, and Min clamps the last slice onto the bound.
		/// </summary>
		protected void TriangulateRightHornTip(
			Point3DCollection vertices,
			Vector3DCollection normals,
			Int32Collection indices,
			PointCollection textures,
			double x, double z,
			SteelShearHeadUProfile profile,
			out Point3D hornTipCircleCenterPoint,
			out Point3D hornTipEndPoint
			) {
			Point3D tipCenterPoint = new Point3D();
			Point3D tipStartPoint = new Point3D();
			Point3D tipEndPoint = new Point3D();

			var degree = Math.PI / 180;

			// Materialize properties
			var B = (double)profile.B.get_Value(LinearUnit);
			var R2 = (double)profile.R2.get_Value(LinearUnit);

			var alfaD = (Math.Atan(profile.Alfa / 100) / degree);
			tipCenterPoint = new Point3D(x, B / 2 - R2, z);
			int alfa = 90;
			int d = 5;

			// The upper bound here is 180 minus alfaD, mirroring the left tip and matching the
			// side wall, which both stop near their own slope angle.
			while (alfa < 180 - alfaD) {
				var x2 = tipCenterPoint.X + (R2) * Math.Cos(degree * alfa);
				var y2 = tipCenterPoint.Y + (R2) * Math.Sin(degree * alfa);

				var x3 = tipCenterPoint.X + (R2) * Math.Cos(degree * Math.Min(alfa + d, 180 - alfaD));
				var y3 = tipCenterPoint.Y + (R2) * Math.Sin(degree * Math.Min(alfa + d, 180 - alfaD));

				tipStartPoint = new Point3D(x3, y3, z);
				tipEndPoint = new Point3D(x2, y2, z);
				createTriangel(tipCenterPoint, tipStartPoint, tipEndPoint, true, vertices, normals, indices, textures);

				alfa += d;
			}

			hornTipCircleCenterPoint = tipCenterPoint;
			hornTipEndPoint = tipStartPoint;
		}
		/// <summary>
		/// Mirror of TriangulateLeftHornFeet: the shared corner lies diff to the right of
		/// startPoint and the fillet sweeps from 270 up to 360 - alfaD.
		/// </summary>
		protected void TriangulateRightHornFeet(
			Point3DCollection vertices,
			Vector3DCollection normals,
			Int32Collection indices,
			PointCollection textures,
			Point3D startPoint, SteelShearHeadUProfile profile,
			out Point3D cornerPoint,
			out Point3D endPoint
			) {
			Point3D circleCenterPoint = new Point3D();
			Point3D tipStartPoint = new Point3D();
			Point3D tipEndPoint = new Point3D();

			var degree = Math.PI / 180;

			// Materialize properties
			var R1 = (double)profile.R1.get_Value(LinearUnit);

			var alfaD = (Math.Atan(profile.Alfa / 100) / degree);

			var plusPoint = startPoint + new Vector3D(0, R1, 0);
			var diff = Math.Tan(degree * ((90 - alfaD) / 2)) * R1;

			tipStartPoint = startPoint + new Vector3D(diff, 0, 0);
			int alfa = 270;
			int d = 5;

			while (alfa < 360 - alfaD) {
				var x1 = plusPoint.X + (R1) * Math.Cos(degree * alfa);
				var y1 = plusPoint.Y + (R1) * Math.Sin(degree * alfa);

				var x2 = plusPoint.X + (R1) * Math.Cos(degree * Math.Min(alfa + d, 360 - alfaD));
				var y2 = plusPoint.Y + (R1) * Math.Sin(degree * Math.Min(alfa + d, 360 - alfaD));

				tipEndPoint = new Point3D(x2, y2, plusPoint.Z);
				circleCenterPoint = new Point3D(x1, y1, plusPoint.Z);
				createTriangel(tipStartPoint, tipEndPoint, circleCenterPoint, true, vertices, normals, indices, textures);

				alfa += d;
			}

			cornerPoint = tipStartPoint;
			endPoint = tipEndPoint;
		}

		/// <summary>
		/// Builds the side surfaces of band stack out of GridCount equal bands along Z, each quad
		/// joining Top points at the band start to Bottom points at its end. One set of four points
		/// is moved around the section: outer left face, left tip arc, left fillet, left inner
		/// wall, base top, right fillet, right tip, right inner wall, then the outer right and
		/// bottom faces.
		/// </summary>
		void triangulateStack(int stack, SteelShearHeadUProfile profile, Point3DCollection vertices, Vector3DCollection normals, Int32Collection indices, PointCollection textures) {
			// Materialize properties
			var H = (double)profile.H.get_Value(LinearUnit);
			var B = (double)profile.B.get_Value(LinearUnit);
			var S = (double)profile.S.get_Value(LinearUnit);
			var T = (double)profile.T.get_Value(LinearUnit);
			var R1 = (double)profile.R1.get_Value(LinearUnit);
			var R2 = (double)profile.R2.get_Value(LinearUnit);
			var H1 = (double)profile.H1.get_Value(LinearUnit);

			var length = Length;
			var degree = Math.PI / 180;

			var alfaD = (Math.Atan(profile.Alfa / 100) / degree);

			int GridCount = 1;

			Point3D stackCenterLeftTop = new Point3D();
			Point3D stackCenterRightTop = new Point3D();

			Point3D stackCenterLeftBottom = new Point3D();
			Point3D stackCenterRightBottom = new Point3D();

			// With GridCount 1 and stack 0, Length 100 puts the Top points at z = -50 and the
			// Bottom points at z = 50, matching the caps.
			stackCenterLeftTop.Z = -length / 2 + length / (GridCount) * stack;
			stackCenterRightTop.Z = -length / 2 + length / (GridCount) * stack;

			stackCenterLeftBottom.Z = -length / 2 + length / (GridCount) * (stack + 1);
			stackCenterRightBottom.Z = -length / 2 + length / (GridCount) * (stack + 1);
			stackCenterLeftTop = stackCenterLeftTop + new Vector3D(-H / 2, -B / 2, 0);
			stackCenterRightTop = stackCenterRightTop + new Vector3D(-H / 2, B / 2, 0);
			stackCenterRightBottom = stackCenterRightBottom + new Vector3D(-H / 2, B / 2, 0);
			stackCenterLeftBottom = stackCenterLeftBottom + new Vector3D(-H / 2, -B / 2, 0);
			createRectangle(stackCenterLeftTop, stackCenterRightTop, stackCenterRightBottom, stackCenterLeftBottom, true, vertices, normals, indices, textures);

			// From here the four points sit at the left tip-arc centre (-H/2, B/2 - R2), and each
			// pass adds arc offsets to them.
			stackCenterLeftTop.Y = B / 2 - R2;
			stackCenterRightTop.Y = B / 2 - R2;
			stackCenterRightBottom.Y = B / 2 - R2;
			stackCenterLeftBottom.Y = B / 2 - R2;

			Point3D stackCenterLeftCornerTop = new Point3D();
			Point3D stackCenterRightCornerTop = new Point3D();
			Point3D stackCenterLeftCornerBottom = new Point3D();
			Point3D stackCenterRightCornerBottom = new Point3D();

			int alfa = 90;
			int d = 5;
			while (alfa > alfaD) {
				var x1 = R2 * Math.Cos(degree * alfa);
				var y1 = R2 * Math.Sin(degree * alfa);

				var x2 = R2 * Math.Cos(degree * Math.Max(alfa - d, alfaD));
				var y2 = R2 * Math.Sin(degree * Math.Max(alfa - d, alfaD));

				var plus = new Vector3D(x2, y2, 0);
				var addvectoro = new Vector3D(x1, y1, 0);
				// Only the corner variables outlive this loop; they feed the left inner-wall quad
				// drawn after the fillet loop.
				stackCenterRightCornerTop = stackCenterRightTop + addvectoro;
				stackCenterRightCornerBottom = stackCenterRightBottom + addvectoro;
				createRectangle(stackCenterLeftTop + plus, stackCenterRightCornerTop, stackCenterRightCornerBottom, stackCenterLeftBottom + plus, true, vertices, normals, indices, textures);

				alfa -= d;
			}

			// Move all four points to the left fillet centre (-H1/2, -B/2 + S + R1), the same spot
			// as plusPoint in TriangulateLeftHornFeet.
			stackCenterLeftTop.X = -H1 / 2;
			stackCenterLeftTop.Y = -B / 2 + S + R1;

			stackCenterRightTop.X = -H1 / 2;
			stackCenterRightTop.Y = -B / 2 + S + R1;

			stackCenterRightBottom.X = -H1 / 2;
			stackCenterRightBottom.Y = -B / 2 + S + R1;

			stackCenterLeftBottom.X = -H1 / 2;
			stackCenterLeftBottom.Y = -B / 2 + S + R1;

			alfa = 270;
			d = 5;
			while (alfa > 180 + alfaD) {
				var x1 = R1 * Math.Cos(degree * alfa);
				var y1 = R1 * Math.Sin(degree * alfa);

				var x2 = R1 * Math.Cos(degree * Math.Max(alfa - d, 180 + alfaD));
				var y2 = R1 * Math.Sin(degree * Math.Max(alfa - d, 180 + alfaD));

				var addToCenter = new Vector3D(x2, y2, 0);
				var addToRight = new Vector3D(x1, y1, 0);
				stackCenterLeftCornerTop = stackCenterRightTop + addToRight;
				stackCenterLeftCornerBottom = stackCenterRightBottom + addToRight;
				createRectangle(stackCenterLeftTop + addToCenter, stackCenterLeftCornerTop, stackCenterLeftCornerBottom, stackCenterLeftBottom + addToCenter, true, vertices, normals, indices, textures);

				alfa -= d;
			}
			// Left inner wall, joining the points kept from the tip-arc loop to those kept from
			// the fillet loop.
			createRectangle(stackCenterRightCornerTop, stackCenterLeftCornerTop, stackCenterLeftCornerBottom, stackCenterRightCornerBottom, true, vertices, normals, indices, textures);


			// Drop to y = -B/2 + S and shift the Right points by H1, giving the base top between
			// the fillets, x from -H1/2 to H1/2.
			stackCenterLeftTop = stackCenterLeftTop + new Vector3D(0, -R1, 0);
			stackCenterRightTop = stackCenterRightTop + new Vector3D(H1, -R1, 0);
			stackCenterRightBottom = stackCenterRightBottom + new Vector3D(H1, -R1, 0);
			stackCenterLeftBottom = stackCenterLeftBottom + new Vector3D(0, -R1, 0);
			createRectangle(stackCenterLeftTop, stackCenterRightTop, stackCenterRightBottom, stackCenterLeftBottom, true, vertices, normals, indices, textures);

			// Gather all four points at the right fillet centre (H1/2, -B/2 + S + R1) for the
			// mirrored sweep.
			stackCenterLeftTop = stackCenterLeftTop + new Vector3D(H1, R1, 0);
			stackCenterRightTop = stackCenterRightTop + new Vector3D(0, R1, 0);
			stackCenterRightBottom = stackCenterRightBottom + new Vector3D(0, R1, 0);
			stackCenterLeftBottom = stackCenterLeftBottom + new Vector3D(H1, R1, 0);

			Point3D stackTipRightTop = new Point3D();
			Point3D stackTipRightBottom = new Point3D();
			Point3D stackTipLeftTop = new Point3D();
			Point3D stackTipLeftBottom = new Point3D();

			alfa = 270;
			d = 5;
			while (alfa < 360 - alfaD) {
				var x1 = R1 * Math.Cos(degree * alfa);
				var y1 = R1 * Math.Sin(degree * alfa);

				var x2 = R1 * Math.Cos(degree * Math.Min(alfa + d, 360 - alfaD));
				var y2 = R1 * Math.Sin(degree * Math.Min(alfa + d, 360 - alfaD));

				var addToLeft = new Vector3D(x2, y2, 0);
				var addToRight = new Vector3D(x1, y1, 0);

				stackTipLeftTop = stackCenterRightTop + addToRight;
				stackTipLeftBottom = stackCenterRightBottom + addToRight;
				createRectangle(stackCenterLeftTop + addToLeft, stackTipLeftTop, stackTipLeftBottom, stackCenterLeftBottom + addToLeft, true, vertices, normals, indices, textures);

				alfa += d;
			}

			// Right tip-arc centre (H/2, B/2 - R2).
			stackCenterRightTop.X = H / 2;
			stackCenterRightTop.Y = B / 2 - R2;

			stackCenterRightBottom.X = H / 2;
			stackCenterRightBottom.Y = B / 2 - R2;

			stackCenterLeftTop.X = H / 2;
			stackCenterLeftTop.Y = B / 2 - R2;

			stackCenterLeftBottom.X = H / 2;
			stackCenterLeftBottom.Y = B / 2 - R2;

			alfa = 90;
			d = 5;
			while (alfa < 180 - alfaD) {
				var x1 = R2 * Math.Cos(degree * alfa);
				var y1 = R2 * Math.Sin(degree * alfa);

				var x2 = R2 * Math.Cos(degree * Math.Min(alfa + d, 180 - alfaD));
				var y2 = R2 * Math.Sin(degree * Math.Min(alfa + d, 180 - alfaD));

				var addToRight = new Vector3D(x2, y2, 0);
				var addToCenter = new Vector3D(x1, y1, 0);

				stackTipRightTop = stackCenterRightTop + addToCenter;
				stackTipRightBottom = stackCenterRightBottom + addToCenter;
				createRectangle(stackCenterLeftTop + addToRight, stackTipRightTop, stackTipRightBottom, stackCenterLeftBottom + addToRight, true, vertices, normals, indices, textures);

				alfa += d;
			}

			// Right inner wall, from the last right-fillet point to the last right-tip point.
			createRectangle(stackTipLeftTop, stackTipRightTop, stackTipRightBottom, stackTipLeftBottom, true, vertices, normals, indices, textures);

			// Outer right face at x = H/2, from y = B/2 down to -B/2.
			stackCenterLeftTop = stackCenterLeftTop + new Vector3D(0, R2, 0);
			stackCenterRightTop = stackCenterRightTop + new Vector3D(0, R2 - B, 0);
			stackCenterRightBottom = stackCenterRightBottom + new Vector3D(0, R2 - B, 0);
			stackCenterLeftBottom = stackCenterLeftBottom + new Vector3D(0, R2, 0);
			createRectangle(stackCenterLeftTop, stackCenterRightTop, stackCenterRightBottom, stackCenterLeftBottom, true, vertices, normals, indices, textures);

			// Moving only the Left points to (-H/2, -B/2) turns the previous quad into the outer
			// bottom face at y = -B/2.
			stackCenterLeftTop = stackCenterLeftTop + new Vector3D(-H, -B, 0);
			stackCenterLeftBottom = stackCenterLeftBottom + new Vector3D(-H, -B, 0);
			createRectangle(stackCenterLeftTop, stackCenterRightTop, stackCenterRightBottom, stackCenterLeftBottom, true, vertices, normals, indices, textures);
		}
	}
}
