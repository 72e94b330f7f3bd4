/*
 * Generates a slab mesh on top of MeshNetGenBox, with its outline built by
 * ContourHelper.CreateContour instead of a plain rectangle. Six double dependency properties
 * (lengths C and E, their angles, and the column bounds) each call PropertyChanged when they
 * change. setContour scales the lengths, inverts the side-open flags, and stores the resulting
 * contour and a rebuilt opening list in netGen. It also keeps the two insertion points that the
 * helper returns.
 */
using SOLRITO.Contracts;
using SOLRITO.Graphic3D.Mesh;
using SellaVia.Math;
using System.Collections.Generic;
using System.Windows;

namespace SOLRITO.Graphic3D
{
    public class SolritoSlabMesh : MeshNetGenBox
    {
        #region Properties

        /// <summary>
        /// Angles are handed to CreateContour as given, without the scale factor applied to the
        /// lengths.
        /// </summary>
        public static readonly DependencyProperty AngleCProperty = DependencyProperty.Register("AngleC",
                                                                         typeof(double),
                                                                         typeof(MeshNetGenBox),
                                                                         new PropertyMetadata((double)0.00,
                                                                         new PropertyChangedCallback(PropertyChanged)));
        public double AngleC
        {
            get { return (double)GetValue(AngleCProperty); }
            set { SetValue(AngleCProperty, value); }
        }

        public static readonly DependencyProperty AngleEProperty = DependencyProperty.Register("AngleE",
                                                                         typeof(double),
                                                                         typeof(MeshNetGenBox),
                                                                         new PropertyMetadata((double)0.00,
                                                                         new PropertyChangedCallback(PropertyChanged)));

        public double AngleE
        {
            get { return (double)GetValue(AngleEProperty); }
            set { SetValue(AngleEProperty, value); }
        }

        /// <summary>
        /// Plain auto-property rather than a dependency property, so assigning it raises no
        /// PropertyChanged; each setContour call overwrites it with the helper's first out point.
        /// </summary>
        public PointD InsertColumE { get; set; }

        /// <summary>
        /// Length C, multiplied by scale before reaching the contour helper, like E, Width, Depth
        /// and the column bounds.
        /// </summary>
        public static readonly DependencyProperty CProperty = DependencyProperty.Register("C",
                                                                         typeof(double),
                                                                         typeof(MeshNetGenBox),
                                                                         new PropertyMetadata((double)0.00,
                                                                         new PropertyChangedCallback(PropertyChanged)));
        public double C
        {
            get { return (double)GetValue(CProperty); }
            set { SetValue(CProperty, value); }
        }

        public static readonly DependencyProperty EProperty = DependencyProperty.Register("E",
                                                                         typeof(double),
                                                                         typeof(MeshNetGenBox),
                                                                         new PropertyMetadata((double)0.00,
                                                                         new PropertyChangedCallback(PropertyChanged)));
        public double E
        {
            get { return (double)GetValue(EProperty); }
            set { SetValue(EProperty, value); }
        }


        /// <summary>
        /// Column bound along X, scaled before use; together with ColumnBoundsY it is passed to the
        /// helper right after C and E.
        /// </summary>
        public static readonly DependencyProperty ColumnBoundsXProperty = DependencyProperty.Register("ColumnBoundsX",
                                                                         typeof(double),
                                                                         typeof(MeshNetGenBox),
                                                                         new PropertyMetadata((double)0.00,
                                                                         new PropertyChangedCallback(PropertyChanged)));
        public double ColumnBoundsX
        {
            get { return (double)GetValue(ColumnBoundsXProperty); }
            set { SetValue(ColumnBoundsXProperty, value); }
        }


        public static readonly DependencyProperty ColumnBoundsYProperty = DependencyProperty.Register("ColumnBoundsY",
                                                                         typeof(double),
                                                                         typeof(MeshNetGenBox),
                                                                         new PropertyMetadata((double)0.00,
                                                                         new PropertyChangedCallback(PropertyChanged)));
        public double ColumnBoundsY
        {
            get { return (double)GetValue(ColumnBoundsYProperty); }
            set { SetValue(ColumnBoundsYProperty, value); }
        }
        #endregion

        #region Contructor
        public SolritoSlabMesh() : base()
        {

        }
        #endregion

        /// <summary>
        /// Passes the lengths first, each multiplied by scale, then AngleE before AngleC. For
        /// example, Width 4 at scale 100 reaches the helper as 400. The four booleans are the
        /// negated Left, Right, Rear and Front open flags, so true means a closed side.
        /// </summary>
        protected override void setContour(DependencyPropertyChangedEventArgs e)
        {
            PointD a, b;
            netGen.Contour = ContourHelper.CreateContour(Width*scale, Depth*scale, C*scale, E*scale, ColumnBoundsX*scale, ColumnBoundsY*scale,  AngleE, AngleC, !LeftOpen, !RightOpen, !RearOpen, !FrontOpen, out a, out b);
            // The helper's second out value feeds InsertColumC and its first feeds InsertColumE.
            InsertColumC = b;
            InsertColumE = a;


            // Clearing first stops openings from piling up when the contour is rebuilt; the lists
            // from this.openings are then added in their current order.
            netGen.Openings.Clear();
            foreach (List<PointD> opening in this.openings)
            {
                netGen.Openings.Add(opening);
            }
        }

        /// <summary>
        /// Like InsertColumE, a plain property that each setContour call resets, here from the
        /// helper's second out point.
        /// </summary>
        public PointD InsertColumC { get; set; }
    }
}
