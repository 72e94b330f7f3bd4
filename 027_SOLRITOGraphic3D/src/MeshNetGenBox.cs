/*
 * Builds a box-shaped mesh as a prism: a Width by Depth rectangle with optional hole outlines is
 * triangulated in 2D by the net generator, then extruded along Y between -Height/2 and +Height/2.
 * Sizes are multiplied by scale before they reach the generator and divided by it again when 3D
 * points are built. Triangulate turns each 2D triangle into a top and a bottom triangle and puts a
 * wall along every contour edge and every opening edge. A contour edge on a side whose open flag
 * is set gets no wall and is recorded in that side's opening list instead. avoidTriangulationError
 * decides whether another attempt is made, first with a smaller step distance and finally without
 * openings.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;

using SellaVia.Math;


namespace SOLRITO.Graphic3D
{
	/// <summary>
	/// A MeshGeometry3D that is generated in the form of a rectangular
	/// cuboid.
	/// </summary>
	public class MeshNetGenBox : MeshNetGeneratorBase
	{
		/// <summary>
		/// Identifies the <see cref="Depth"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty DepthProperty =
			DependencyProperty.Register("Depth", typeof(double),
				typeof(MeshNetGenBox),
				new PropertyMetadata(1.0,
					new PropertyChangedCallback(PropertyChanged)));
  /// <summary>
  /// Identifies the <see cref="Width"/> dependency property.
  /// </summary>
  public static readonly DependencyProperty WidthProperty =
			DependencyProperty.Register("Width", typeof(double),
				typeof(MeshNetGenBox),
				new PropertyMetadata(1.0,
					new PropertyChangedCallback(PropertyChanged)));

		/// <summary>
		/// Identifies the <see cref="Height"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty HeightProperty =
			DependencyProperty.Register("Height", typeof(double),
				typeof(MeshNetGenBox),
				new PropertyMetadata(1.0,
					new PropertyChangedCallback(PropertyChanged)));

	

	
		/// <summary>
		/// These flags mark faces as open and use the same change callback as the dimensions;
		/// Triangulate tests FrontOpen, RearOpen, LeftOpen and RightOpen against the contour edges.
		/// </summary>
		public static readonly DependencyProperty FrontOpenProperty =
			DependencyProperty.Register("FrontOpen", typeof(bool),
				typeof(MeshNetGenBox),
				new PropertyMetadata(false, new PropertyChangedCallback(PropertyChanged)));

		public static readonly DependencyProperty RearOpenProperty =
			DependencyProperty.Register("RearOpen", typeof(bool),
				typeof(MeshNetGenBox),
				new PropertyMetadata(false, new PropertyChangedCallback(PropertyChanged)));

		public static readonly DependencyProperty LeftOpenProperty =
			DependencyProperty.Register("LeftOpen", typeof(bool),
				typeof(MeshNetGenBox),
				new PropertyMetadata(false, new PropertyChangedCallback(PropertyChanged)));

		public static readonly DependencyProperty RightOpenProperty =
			DependencyProperty.Register("RightOpen", typeof(bool),
				typeof(MeshNetGenBox),
				new PropertyMetadata(false, new PropertyChangedCallback(PropertyChanged)));

		public static readonly DependencyProperty TopOpenProperty =
			DependencyProperty.Register("TopOpen", typeof(bool),
				typeof(MeshNetGenBox),
				new PropertyMetadata(false, new PropertyChangedCallback(PropertyChanged)));

		public static readonly DependencyProperty BottomOpenProperty =
			DependencyProperty.Register("BottomOpen", typeof(bool),
				typeof(MeshNetGenBox),
				new PropertyMetadata(false, new PropertyChangedCallback(PropertyChanged)));

		/// <summary>
		/// Constructor. Enlarges the step distance of the net generator.
		/// </summary>
		public MeshNetGenBox()
		{
      // Scales whatever step distance the base generator holds; setStepDistance later assigns a
      // fixed value of scale.
      netGen.StepDistance *= 100;
		}

		/// <summary>
		/// Gets or sets the depth (Z direction) of the box. The default value is 1.
		/// </summary>
		public double Depth
		{
			get { return (double)GetValue(MeshNetGenBox.DepthProperty); }
			set { SetValue(MeshNetGenBox.DepthProperty, value); }
		}
    /// <summary>
    /// Gets or sets the width (X direction) of the box. The default value is 1.
    /// </summary>
    public double Width
    {
      get { return (double)GetValue(MeshNetGenBox.WidthProperty); }
      set { SetValue(MeshNetGenBox.WidthProperty, value); }
    }
    /// <summary>
    /// Gets or sets the height (Y direction) of the box. The default value is 1.
    /// </summary>
    public double Height
		{
			get { return (double)GetValue(MeshNetGenBox.HeightProperty); }
			set { SetValue(MeshNetGenBox.HeightProperty, value); }
		}

		public bool FrontOpen
		{
			get { return (bool)GetValue(FrontOpenProperty); }
			set { SetValue(FrontOpenProperty, value); }
		}

		public bool RearOpen
		{
			get { return (bool)GetValue(RearOpenProperty); }
			set { SetValue(RearOpenProperty, value); }
		}

		public bool LeftOpen
		{
			get { return (bool)GetValue(LeftOpenProperty); }
			set { SetValue(LeftOpenProperty, value); }
		}

		public bool RightOpen
		{
			get { return (bool)GetValue(RightOpenProperty); }
			set { SetValue(RightOpenProperty, value); }
		}

		public bool TopOpen
		{
			get { return (bool)GetValue(TopOpenProperty); }
			set { SetValue(TopOpenProperty, value); }
		}
		public bool BottomOpen
		{
			get { return (bool)GetValue(BottomOpenProperty); }
			set { SetValue(BottomOpenProperty, value); }
		}

		/// <summary>
		/// Each entry is a two-point edge of the top contour left without a wall; the lists are
		/// cleared and refilled on every Triangulate, and the getters return these same instances.
		/// </summary>
		protected List<Point3D[]> frontContourOpening = new List<Point3D[]>();
		protected List<Point3D[]> rearContourOpening = new List<Point3D[]>();
		protected List<Point3D[]> leftContourOpening = new List<Point3D[]>();
		protected List<Point3D[]> rightContourOpening = new List<Point3D[]>();

		public List<Point3D[]> FrontContourOpening
		{
			get { return frontContourOpening; }
		}

		public List<Point3D[]> RearContourOpening
		{
			get { return rearContourOpening; }
		}

		public List<Point3D[]> LeftContourOpening
		{
			get { return leftContourOpening; }
		}

		public List<Point3D[]> RightContourOpening
		{
			get { return rightContourOpening; }
		}

		/// <summary>
		/// Number of halvings avoidTriangulationError allows before it drops the openings: 1000,
		/// 500, 250, 125.
		/// </summary>
		protected const int MaxScaleReduceSteps = 3;
		/// <summary>
		/// Factor between model units and generator units, so 0.001 in the model is one generator
		/// unit.
		/// </summary>
		protected const double scale = 1000.0;

		private static bool ValidateDivisions(object obj)
		{
			return (int)obj > 0;
		}

		protected override void setContour(DependencyPropertyChangedEventArgs e)
		{
			// The contour is built in generator units, so Width 2 and Depth 1 become 2000 by 1000.
			this.netGen.Contour = ContourHelper.CreateContour(Width*scale, Depth*scale);
			// Clearing first keeps openings from a previous contour from piling up when they are
			// re-added.
			this.netGen.Openings.Clear();
      foreach (var opening in this.openings)
				this.netGen.Openings.Add(opening); 
		}

		protected override void setStepDistance(SellaVia.NetGen.INetGen netGenerator)
		{
			// Starts each triangulation at the coarsest step, the one avoidTriangulationError
			// resets to.
			netGenerator.StepDistance = scale;
		}

		protected override bool avoidTriangulationError(SellaVia.NetGen.INetGen netGenerator) 
		{
			bool retry = false;
			double maxDistance = scale;
			// The threshold is 1000 / 2^3 = 125, so 1000 and 500 and 250 are halved and a retry is
			// requested.
			if(netGenerator.StepDistance > maxDistance/Math.Pow(2, MaxScaleReduceSteps)) 
			{
				netGenerator.StepDistance /= 2.0;
				retry = true;
			}
			else 
			{
				// At 125 the step goes back to 1000 and the openings are removed. Another try is
				// asked for only if there were openings to remove; otherwise false ends the
				// retries.
				netGenerator.StepDistance = maxDistance;
				retry = netGenerator.Openings.Count > 0;
				netGenerator.Openings.Clear();
			}
			return retry;
		}

		protected override void Triangulate(DependencyPropertyChangedEventArgs args, Point3DCollection vertices, 
			Vector3DCollection normals, Int32Collection indices, PointCollection textures) 
		{
			// Output collections are rebuilt from scratch, so nothing from an earlier
			// triangulation survives.
			vertices.Clear();
      normals.Clear();
      indices.Clear();
      textures.Clear();

      frontContourOpening.Clear();
			rearContourOpening.Clear();
			leftContourOpening.Clear();
			rightContourOpening.Clear();

      // Triangle indices come in groups of three into netGen.Points.
      for (int i=0; i<netGen.TraingleIndices.Count; i+= 3)
			{
				int index1 = netGen.TraingleIndices[i+0];
				int index2 = netGen.TraingleIndices[i+1];
				int index3 = netGen.TraingleIndices[i+2];

        // Generator X and Y become model X and Z, divided by scale. For example (1500, -250) with
        // Height 2 gives (1.5, 1, -0.25) on top and (1.5, -1, -0.25) on the bottom.
        Point3D p1 = new Point3D(netGen.Points[index1].X/scale, Height/2, netGen.Points[index1].Y/scale);
        Point3D p2 = new Point3D(netGen.Points[index2].X/scale, Height/2, netGen.Points[index2].Y/scale);
        Point3D p3 = new Point3D(netGen.Points[index3].X/scale, Height/2, netGen.Points[index3].Y/scale);
 
				Point3D p4 = new Point3D(netGen.Points[index1].X/scale, -Height/2, netGen.Points[index1].Y/scale);
        Point3D p5 = new Point3D(netGen.Points[index2].X/scale, -Height/2, netGen.Points[index2].Y/scale);
        Point3D p6 = new Point3D(netGen.Points[index3].X/scale, -Height/2, netGen.Points[index3].Y/scale);


        // The top and bottom copies use opposite flag values.
        createTriangel(p1, p2, p3, false, vertices, normals, indices, textures);
        createTriangel(p4, p5, p6, true, vertices, normals, indices, textures);

			}

			// Walks the closed contour. The last point pairs with index 0, so a contour of n
			// points yields n edges.
			for(int i=0; i < netGen.Contour.Count; i++)
			{
				int p1Index = i;
				int p2Index = ((i + 1) < netGen.Contour.Count) ? (i + 1) : 0;

        Point3D p1 = new Point3D(netGen.Contour[p1Index].X / scale, Height / 2, netGen.Contour[p1Index].Y / scale);
        Point3D p2 = new Point3D(netGen.Contour[p2Index].X / scale, Height / 2, netGen.Contour[p2Index].Y / scale);

				// Normalizing an axis-aligned edge gives exactly ±1 on one axis and 0 on the
				// others, so the exact comparisons below work for those edges. A diagonal edge
				// matches neither test and always gets a wall.
				Vector3D vector = p1 - p2;
				vector.Normalize();
				bool horizontal = vector == new Vector3D(1, 0, 0) || vector == new Vector3D(-1, 0, 0);

				bool verical = vector == new Vector3D(0, 0, 1) || vector == new Vector3D(0, 0, -1);

				// The edge must lie on the matching side within 0.001 model units. With Depth 1, a
				// horizontal edge at z 0.5, that is generator Y 500, is a front edge when
				// FrontOpen is set.
				bool frontEdge = horizontal && Math.Abs(p1.Z - (Depth / 2.0)) <= 0.001 && FrontOpen;
				bool rearEdge = horizontal && Math.Abs(p1.Z - (-Depth / 2.0)) <= 0.001 && RearOpen;
				bool leftEdge = verical && Math.Abs(p1.X - (-Width / 2.0)) <= 0.001 && LeftOpen;
				bool rightEdge = verical && Math.Abs(p1.X - (Width / 2.0)) <= 0.001 && RightOpen;

				

				// A wall is two triangles sharing the diagonal p2 to p3. p3 and p4 are p1 and p2
				// dropped to -Height/2, and the two triangles get opposite flag values.
				if(!frontEdge && !rearEdge && !leftEdge && !rightEdge) 
				{
					Point3D p3 = new Point3D(p1.X, -Height / 2.0, p1.Z);
          createTriangel(p1, p2, p3, true, vertices, normals, indices, textures);
										
          Point3D p4 = new Point3D(p2.X, -Height / 2.0, p2.Z);
          createTriangel(p2, p3, p4, false, vertices, normals, indices, textures);
        }
				else 
				{
					// The same two-element array goes into every list whose flag matched.
					Point3D[] openingEdge = new Point3D[2] {p1, p2};
					if(frontEdge) frontContourOpening.Add(openingEdge);
					if(rearEdge) rearContourOpening.Add(openingEdge);
					if(leftEdge) leftContourOpening.Add(openingEdge);
					if(rightEdge) rightContourOpening.Add(openingEdge);
				}
			}

			// Each opening outline also wraps from its last point to its first and gets a wall on
			// every edge. The open flags play no part here.
			for(int i=0; i < netGen.Openings.Count; i++)
			{
				List<PointD> opening = netGen.Openings[i];

				for(int j=0; j < opening.Count; j++)
				{ 
					int p1Index = j;

					int p2Index = ((j + 1) < opening.Count) ? (j + 1) : 0;

          Point3D p1 = new Point3D(opening[p1Index].X / scale, Height / 2, opening[p1Index].Y / scale);
          Point3D p2 = new Point3D(opening[p2Index].X / scale, Height / 2, opening[p2Index].Y / scale);

					Point3D p3 = new Point3D(p1.X, -Height / 2.0, p1.Z);
					createTriangel(p1, p2, p3, true, vertices, normals, indices, textures);
										
          Point3D p4 = new Point3D(p2.X, -Height / 2.0, p2.Z);
          createTriangel(p2, p3, p4, false, vertices, normals, indices, textures);
				}
			}
		}

    public override void OpeningsAdd(List<PointD> opening)
    {
      for (int i = 0; i < opening.Count; i++)
      {
        // Converts the caller's points in place, truncating toward zero: 0.12345 becomes 123.45,
        // then 123. Passing the same list twice scales it twice.
        opening[i].X = (int)(opening[i].X * scale);
        opening[i].Y = (int)(opening[i].Y * scale);
        opening[i].Z = (int)(opening[i].Z * scale);
      }

      // The base receives the opening already in generator units, the form setContour copies into
      // the generator.
      base.OpeningsAdd(opening);
    }

    public override void OpeningsRemove(List<PointD> opening)
    {
      for (int i = 0; i < opening.Count; i++)
      {
        // Applies the same scaling and truncation as OpeningsAdd, so the values handed to the base
        // are in the same units as those added.
        opening[i].X = (int)(opening[i].X * scale);
        opening[i].Y = (int)(opening[i].Y * scale);
        opening[i].Z = (int)(opening[i].Z * scale);
      }

      base.OpeningsRemove(opening);
    }

    protected override System.Windows.Freezable CreateInstanceCore()
		{
			// Freezable copies start from a new instance, so this constructor's step distance
			// scaling runs for them too.
			return new MeshNetGenBox();
		}
	}
}
