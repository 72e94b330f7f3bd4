/*
 * Draws a dimension line between the points P1 and P2. It has a main line joining them, an
 * extension line and a short diagonal tick at each end, and a label at the midpoint turned to
 * follow the line. Every dependency property shares one static change callback, which forwards to
 * the instance handler. The open flags only toggle the end marks' visibility, a Text change pushes
 * the string into the m_Text block, and changes to P1, P2 or DimensionLineHeight rerun paint.
 * paint sets raw coordinates on the named XAML lines and fills in their existing RotateTransforms
 * through setTransformValues, so the four end marks share one angle derived from P1 and P2.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace SOLRITO.Windows
{
    /// <summary>
    /// DimensionLineControl.xaml 的交互逻辑
    /// </summary>
    public partial class DimensionLineControl : UserControl
    {
        public static readonly DependencyProperty P1Property = DependencyProperty.Register(nameof(P1), typeof(Point), typeof(DimensionLineControl), new PropertyMetadata(default(Point), PropertyChanged));

        public Point P1
        {
            get {return (Point)GetValue(P1Property);}
            set { SetValue(P1Property, value);}
        }

        public static readonly DependencyProperty P2Property = DependencyProperty.Register(nameof(P2), typeof(Point), typeof(DimensionLineControl), new PropertyMetadata(default(Point), PropertyChanged));

        public Point P2
        {
            get { return (Point)GetValue(P2Property); }
            set { SetValue(P2Property, value); }
        }

        /// <summary>
        /// Length of each extension line above its end point; the line also reaches a fifth of this
        /// below, so the default 25 gives 25 above and 5 below.
        /// </summary>
        public static readonly DependencyProperty DimensionLineHeightProperty = DependencyProperty.Register(nameof(DimensionLineHeight), typeof(double), typeof(DimensionLineControl), new PropertyMetadata(25.0, PropertyChanged));

        public double DimensionLineHeight
        {
            get { return (double)GetValue(DimensionLineHeightProperty); }
            set { SetValue(DimensionLineHeightProperty, value); }
        }

        /// <summary>
        /// When true, the left tick and extension line are set to Hidden, so they keep their layout
        /// space; RightOpen does the same for the right side.
        /// </summary>
        public static readonly DependencyProperty LeftOpenProperty = DependencyProperty.Register(nameof(LeftOpen), typeof(bool), typeof(DimensionLineControl), new PropertyMetadata(false, PropertyChanged));

        public bool LeftOpen
        {
            get { return (bool)GetValue(LeftOpenProperty); }
            set { SetValue(LeftOpenProperty, value); }
        }

        public static readonly DependencyProperty RightOpenProperty = DependencyProperty.Register(nameof(RightOpen), typeof(bool), typeof(DimensionLineControl), new PropertyMetadata(false, PropertyChanged));

        public bool RightOpen
        {
            get { return (bool)GetValue(RightOpenProperty); }
            set { SetValue(RightOpenProperty, value); }
        }
        //Text in the middle of this dimension line
        public static readonly DependencyProperty TextProperty = DependencyProperty.Register(nameof(Text), typeof(string), typeof(DimensionLineControl), new PropertyMetadata(string.Empty, PropertyChanged));
        /// <summary>
        /// The wrapper reads and writes the TextBlock's own Text, not TextProperty, so the value
        /// shown is whatever was last pushed to m_Text, either from here or from the change
        /// callback.
        /// </summary>
        public string Text
        {
            get { return m_Text.GetValue(TextBlock.TextProperty) as string; }
            set { m_Text.SetValue(TextBlock.TextProperty, value); }
        }
        public DimensionLineControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Shared by every property registered above; the cast assumes the callback only fires on a
        /// DimensionLineControl.
        /// </summary>
        static void PropertyChanged(DependencyObject obj, DependencyPropertyChangedEventArgs args)
        {
            (obj as DimensionLineControl).PropertyChanged(args);
        }

        void PropertyChanged(DependencyPropertyChangedEventArgs args)
        {
            if (args.Property == LeftOpenProperty)
            {
                m_leftDLine.Visibility = LeftOpen ? Visibility.Hidden : Visibility.Visible;
                m_leftVLine.Visibility = LeftOpen ? Visibility.Hidden : Visibility.Visible;
            }
            else if (args.Property == RightOpenProperty)
            {
                m_rightDLine.Visibility = RightOpen ? Visibility.Hidden : Visibility.Visible;
                m_rightVLine.Visibility = RightOpen ? Visibility.Hidden : Visibility.Visible;
            }
            else if (args.Property == TextProperty)
            {
                // Copies the new TextProperty value into m_Text through the wrapper; this does not
                // set TextProperty again, so the callback does not loop.
                Text = args.NewValue as string;
            }
            else
            {
                // Changes to P1, P2 and DimensionLineHeight land here and redraw every mark.
                paint();
            }
        }

        /// <summary>
        /// Lays out all marks from P1 and P2 in the control's coordinates. Each end mark is built
        /// upright around its end point, then turned about that point by the line's angle. The
        /// label is moved to the midpoint, shifted left by half its ActualWidth and up by 1.25
        /// times its ActualHeight so it sits centred above the line, and turned about the midpoint
        /// by the same angle. Those sizes come from the last layout pass, so they are zero until
        /// the text block has been measured.
        /// </summary>
        protected void paint()
        {
            // A point with X equal to zero skips drawing, which covers the default (0,0) before
            // both points are set; a point placed at X 0 is skipped too.
            if (P1.X == 0 || P2.X == 0)
                return;

            RotateTransform transform = null;

            m_hLine.X1 = P1.X;
            m_hLine.X2 = P2.X;
            m_hLine.Y1 = P1.Y;
            m_hLine.Y2 = P2.Y;

            m_leftVLine.X1 = P1.X;
            m_leftVLine.X2 = P1.X;
            // Example: P1 = (10, 50) with height 25 gives a line from (10, 25) to (10, 55) before
            // rotation.
            m_leftVLine.Y1 = P1.Y - DimensionLineHeight;
            m_leftVLine.Y2 = P1.Y + DimensionLineHeight / 5;
            transform = m_leftVLine.RenderTransform as RotateTransform;
            setTransformValues(ref transform, P1);
            m_leftVLine.RenderTransform = transform;

            // A 10-pixel stroke through P1 from lower left to upper right, which is a 45 degree
            // tick before rotation.
            m_leftDLine.X1 = P1.X - 5;
            m_leftDLine.X2 = P1.X + 5;
            m_leftDLine.Y1 = P1.Y + 5;
            m_leftDLine.Y2 = P1.Y - 5;
            transform = m_leftDLine.RenderTransform as RotateTransform;
            setTransformValues(ref transform, P1);
            m_leftDLine.RenderTransform = transform;

            m_rightVLine.X1 = P2.X;
            m_rightVLine.X2 = P2.X;
            m_rightVLine.Y1 = P2.Y - DimensionLineHeight;
            m_rightVLine.Y2 = P2.Y + DimensionLineHeight / 5;
            transform = m_rightVLine.RenderTransform as RotateTransform;
            setTransformValues(ref transform, P2);
            m_rightVLine.RenderTransform = transform;

            // The same tick through P2, drawn with its ends swapped.
            m_rightDLine.X1 = P2.X + 5;
            m_rightDLine.X2 = P2.X - 5;
            m_rightDLine.Y1 = P2.Y - 5;
            m_rightDLine.Y2 = P2.Y + 5;
            transform = m_rightDLine.RenderTransform as RotateTransform;
            setTransformValues(ref transform, P2);
            m_rightDLine.RenderTransform = transform;

            (((TransformGroup)(m_Text.RenderTransform)).Children[0] as TranslateTransform).X = P1.X + (P2.X - P1.X) / 2;
            (((TransformGroup)(m_Text.RenderTransform)).Children[0] as TranslateTransform).Y = P1.Y + (P2.Y - P1.Y) / 2;

            (((TransformGroup)(m_Text.RenderTransform)).Children[1] as TranslateTransform).X = -((m_Text.ActualWidth / 2));
            (((TransformGroup)(m_Text.RenderTransform)).Children[1] as TranslateTransform).Y = -((m_Text.ActualHeight * 1.25));

            (((TransformGroup)(m_Text.RenderTransform)).Children[2] as RotateTransform).CenterX = P1.X + (P2.X - P1.X) / 2;
            (((TransformGroup)(m_Text.RenderTransform)).Children[2] as RotateTransform).CenterY = P1.Y + (P2.Y - P1.Y) / 2;
            (((TransformGroup)(m_Text.RenderTransform)).Children[2] as RotateTransform).Angle = -(System.Math.Atan2(P2.Y - P1.Y, P2.X - P1.X) * 180 / System.Math.PI);
        }

        /// <summary>
        /// Sets the pivot to Center and the angle to the negated direction of P1 to P2 in degrees.
        /// It returns false and changes nothing when the element's render transform is not a
        /// RotateTransform.
        /// </summary>
        protected bool setTransformValues(ref RotateTransform transform, Point Center)
        {
            if (transform == null)
                return false;

            transform.CenterX = Center.X;
            transform.CenterY = Center.Y;
            // Example: P1 = (10, 10) and P2 = (110, 110) give Atan2 of 45 degrees and an angle of
            // -45; a horizontal line drawn left to right gives 0, and one drawn right to left
            // gives -180.
            transform.Angle = 0 - (System.Math.Atan2(P2.Y - P1.Y, P2.X - P1.X) * 180 / System.Math.PI);

            return true;

        }
    }
}
