/*
 * Lays out a grid diagram on a canvas: three horizontal and three vertical lines inside a
 * rectangular border, a small marker at each of the nine crossings, and four dimension lines along
 * the bottom and right sides. All positions are stored as coordinates in a 300 by 300 reference
 * space. On each size change they are multiplied by the ratio of the new size to that reference,
 * so the diagram stretches with the canvas. The constructor gives the control its own view model
 * as data context.
 */
using SOLRITO.ViewModel;
using System.Windows;
using System.Windows.Controls;

namespace SOLRITO.Windows
{
    /// <summary>
    /// Interaction logic for OeDetailLoadInputGraphicControl.xaml
    /// </summary>
     public partial class OeDetailLoadInputGraphicControl : Canvas
    {
        #region Private Members
        /// <summary>
        /// Reference size the stored coordinates are drawn for; dividing the new size by it yields
        /// the scale ratios.
        /// </summary>
        private Size m_orginalSize = new Size(300, 300);
        /// <summary>
        /// Marker size in pixels; it is only used to centre markers and is never multiplied by a
        /// ratio, so markers keep this size at any scale.
        /// </summary>
        private double m_rectangleWidth = 10, m_rectangleHeight = 5;
        /// <summary>
        /// Left edge of every horizontal line and of the border; it is left at zero, so it stays at
        /// the canvas edge after scaling.
        /// </summary>
        private double m_hLineXStart;
        private double m_hLineXEnd = 250;
        private double m_hLineYTop = 20;
        private double m_hLineYMiddle = 125;
        private double m_hLineYBottom = 230;
        /// <summary>
        /// Top of every vertical line and of the border, likewise left at zero.
        /// </summary>
        private double m_vLineYStart;
        private double m_vLineYEnd = 250;
        private double m_vLineXLeft = 20;
        private double m_vLineXMiddle = 125;
        private double m_vLineXRight = 230;
        #endregion

        public OeDetailLoadInputGraphicControl()
        {
            InitializeComponent();
            // Each instance creates its own view model, and this local value overrides any data
            // context inherited from a parent.
            DataContext = new OeDetailLoadInputGraphicViewModel();
        }
        private void OnSizeChanged(object sender, SizeChangedEventArgs e)
        {
            // Ratios stay at 1 when no event arguments are passed, which draws the reference
            // layout unchanged.
            double xRatio = 1, yRatio = 1;
            // transform the coordinates
            if (e != null)
            {
                // Example: a new size of 600 by 450 gives xRatio 2 and yRatio 1.5; a zero width or
                // height gives a ratio of 0 and collapses that axis to the origin.
                xRatio = e.NewSize.Width / m_orginalSize.Width;
                yRatio = e.NewSize.Height / m_orginalSize.Height;
            }
            #region lines
            // Horizontal lines keep their design y values and span the full scaled width from
            // start to end; with yRatio 1.5 the middle line sits at y 187.5.
            hLineTop.X1 = m_hLineXStart * xRatio;
            hLineTop.X2 = m_hLineXEnd * xRatio;
            hLineTop.Y1 = m_hLineYTop * yRatio;
            hLineTop.Y2 = m_hLineYTop * yRatio;
            hLineMiddle.X1 = m_hLineXStart * xRatio;
            hLineMiddle.X2 = m_hLineXEnd * xRatio;
            hLineMiddle.Y1 = m_hLineYMiddle * yRatio;
            hLineMiddle.Y2 = m_hLineYMiddle * yRatio;
            hLineBottom.X1 = m_hLineXStart * xRatio;
            hLineBottom.X2 = m_hLineXEnd * xRatio;
            hLineBottom.Y1 = m_hLineYBottom * yRatio;
            hLineBottom.Y2 = m_hLineYBottom * yRatio;

            // Vertical lines mirror the horizontal ones, taking x from the design values and
            // spanning y from start to end.
            vLineLeft.X1 = m_vLineXLeft * xRatio;
            vLineLeft.X2 = m_vLineXLeft * xRatio;
            vLineLeft.Y1 = m_vLineYStart * yRatio;
            vLineLeft.Y2 = m_vLineYEnd * yRatio;
            vLineMiddle.X1 = m_vLineXMiddle * xRatio;
            vLineMiddle.X2 = m_vLineXMiddle * xRatio;
            vLineMiddle.Y1 = m_vLineYStart * yRatio;
            vLineMiddle.Y2 = m_vLineYEnd * yRatio;
            vLineRight.X1 = m_vLineXRight * xRatio;
            vLineRight.X2 = m_vLineXRight * xRatio;
            vLineRight.Y1 = m_vLineYStart * yRatio;
            vLineRight.Y2 = m_vLineYEnd * yRatio;

            // The four border lines join the start and end coordinates of both axes, enclosing the
            // grid.
            edgeTop.X1 = m_hLineXStart * xRatio;
            edgeTop.X2 = m_hLineXEnd * xRatio;
            edgeTop.Y1 = m_vLineYStart * yRatio;
            edgeTop.Y2 = m_vLineYStart * yRatio;
            edgeLeft.X1 = m_hLineXStart * xRatio;
            edgeLeft.X2 = m_hLineXStart * xRatio;
            edgeLeft.Y1 = m_vLineYStart * yRatio;
            edgeLeft.Y2 = m_vLineYEnd * yRatio;
            edgeRight.X1 = m_hLineXEnd * xRatio;
            edgeRight.X2 = m_hLineXEnd * xRatio;
            edgeRight.Y1 = m_vLineYStart * yRatio;
            edgeRight.Y2 = m_vLineYEnd * yRatio;
            edgeBottom.X1 = m_hLineXStart * xRatio;
            edgeBottom.X2 = m_hLineXEnd * xRatio;
            edgeBottom.Y1 = m_vLineYEnd * yRatio;
            edgeBottom.Y2 = m_vLineYEnd * yRatio;
            #endregion

            #region rectangles
            // Each marker is centred on a crossing by subtracting half its unscaled size from the
            // scaled point; with xRatio 2 and yRatio 1.5 the centre marker lands at left 245 and
            // top 185.
            Canvas.SetLeft(rectangleTopLeft, m_vLineXLeft * xRatio - m_rectangleWidth / 2);
            Canvas.SetTop(rectangleTopLeft, m_hLineYTop * yRatio - m_rectangleHeight / 2);
            Canvas.SetLeft(rectangleTopMiddle, m_vLineXMiddle * xRatio - m_rectangleWidth / 2);
            Canvas.SetTop(rectangleTopMiddle, m_hLineYTop * yRatio - m_rectangleHeight / 2);
            Canvas.SetLeft(rectangleTopRight, m_vLineXRight * xRatio - m_rectangleWidth / 2);
            Canvas.SetTop(rectangleTopRight, m_hLineYTop * yRatio - m_rectangleHeight / 2);
            Canvas.SetLeft(rectangleMiddleLeft, m_vLineXLeft * xRatio - m_rectangleWidth / 2);
            Canvas.SetTop(rectangleMiddleLeft, m_hLineYMiddle * yRatio - m_rectangleHeight / 2);
            Canvas.SetLeft(rectangleMiddleMiddle, m_vLineXMiddle * xRatio - m_rectangleWidth / 2);
            Canvas.SetTop(rectangleMiddleMiddle, m_hLineYMiddle * yRatio - m_rectangleHeight / 2);
            Canvas.SetLeft(rectangleMiddleRight, m_vLineXRight * xRatio - m_rectangleWidth / 2);
            Canvas.SetTop(rectangleMiddleRight, m_hLineYMiddle * yRatio - m_rectangleHeight / 2);
            Canvas.SetLeft(rectangleBottomLeft, m_vLineXLeft * xRatio - m_rectangleWidth / 2);
            Canvas.SetTop(rectangleBottomLeft, m_hLineYBottom * yRatio - m_rectangleHeight / 2);
            Canvas.SetLeft(rectangleBottomMiddle, m_vLineXMiddle * xRatio - m_rectangleWidth / 2);
            Canvas.SetTop(rectangleBottomMiddle, m_hLineYBottom * yRatio - m_rectangleHeight / 2);
            Canvas.SetLeft(rectangleBottomRight, m_vLineXRight * xRatio - m_rectangleWidth / 2);
            Canvas.SetTop(rectangleBottomRight, m_hLineYBottom * yRatio - m_rectangleHeight / 2);
            #endregion

           
            // dimension lines
            txtLx1.DimensionLineHeight = 25 * yRatio;
            // Horizontal dimension lines sit below the bottom border by 1.25 times their height,
            // which scales with yRatio; at yRatio 1.5 the height is 37.5 and the line lies at y
            // 421.875. The height is set before P1 and P2 because both points read it.
            txtLx1.P1 = new Point(  m_vLineXLeft * xRatio, m_vLineYEnd * yRatio + txtLx1.DimensionLineHeight * 1.25);
            txtLx1.P2 = new Point( m_vLineXMiddle * xRatio, m_vLineYEnd * yRatio + txtLx1.DimensionLineHeight * 1.25);

            txtLx2.DimensionLineHeight = 25 * yRatio;
            txtLx2.P1 = new Point(m_vLineXMiddle * xRatio, m_vLineYEnd * yRatio + txtLx2.DimensionLineHeight * 1.25);
            txtLx2.P2 = new Point(m_vLineXRight * xRatio, m_vLineYEnd * yRatio + txtLx2.DimensionLineHeight * 1.25);


            // Vertical dimension lines scale their height with xRatio instead, because their
            // offset runs sideways, to the right of the right border.
            txtLy1.DimensionLineHeight = 25 * xRatio;
            txtLy1.P1 = new Point((m_hLineXEnd * xRatio) + txtLy1.DimensionLineHeight * 1.25, m_hLineYTop * yRatio);
            txtLy1.P2 = new Point((m_hLineXEnd * xRatio) + txtLy1.DimensionLineHeight * 1.25, m_hLineYMiddle * yRatio);


            txtLy2.DimensionLineHeight = 25 * xRatio;
            txtLy2.P1 = new Point((m_hLineXEnd * xRatio) + txtLy2.DimensionLineHeight * 1.25, m_hLineYMiddle * yRatio);
            txtLy2.P2 = new Point((m_hLineXEnd * xRatio) + txtLy2.DimensionLineHeight * 1.25, m_hLineYBottom * yRatio);

        }

    }

}
