/*
 * Builds the outline of an internal corner as line and arc sections around a square core whose
 * half-size is half the model's LengthOfInfluence. The outline is a top line, an arc of radius ls
 * when ls is above 0.0001, and a right line. CreatePerimeter checks the model and picks one of
 * four corners from the directions of EdgeX and EdgeY. Only the top-left shape is built directly;
 * the other three call it and then pass every section vector through a mirror or half-turn matrix,
 * swapping arc ends after a mirror. The top-right and bottom-left paths flip edge angles on the
 * shared model only for the length of that call.
 */
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
namespace SOLRITO.Perimeter.Calculation
{
    internal class PerimeterStrategy_InternalCorner : PerimeterStrategy_Base
    {
        public PerimeterStrategy_InternalCorner()
        { 
        }
        

        #region ## 介面 ##
        /// <summary>
        /// Returns null when the model is not an InternalCornerModel, is not a corner,
        /// lacks either edge, or has a direction pair none of the four branches match.
        /// </summary>
        public override IPerimeter CreatePerimeter(IPerimeterModel model, double ls)
        {
            InternalCornerModel newModel = model as InternalCornerModel;
            if (newModel == null)
                return null;

            if (newModel.EdgeType != EEdgeType.Corner)
                return null;

            // EdgeX Positive with EdgeY Negative gives top-left, both Positive top-right, both
            // Negative bottom-left, and EdgeX Negative with EdgeY Positive bottom-right; each test
            // checks both edges for null first, so a missing edge falls through to null.
            if (newModel.EdgeX != null && newModel.EdgeY != null && newModel.EdgeX.Direction == EMathDirection.Positive && newModel.EdgeY.Direction == EMathDirection.Negative)
            {
                return CreatePerimeter_CornerTopLeft(newModel, ls);
            }
        
            else if (newModel.EdgeX != null && newModel.EdgeY != null && newModel.EdgeX.Direction == EMathDirection.Positive && newModel.EdgeY.Direction == EMathDirection.Positive)
            {
                return CreatePerimeter_CornerTopRight(newModel, ls);
            }
            else if (newModel.EdgeY != null && newModel.EdgeX != null && newModel.EdgeX.Direction == EMathDirection.Negative && newModel.EdgeY.Direction == EMathDirection.Negative)
            {
                return CreatePerimeter_CornerBottomLeft(newModel, ls);
            }
            else if (newModel.EdgeY != null && newModel.EdgeX != null && newModel.EdgeX.Direction == EMathDirection.Negative && newModel.EdgeY.Direction == EMathDirection.Positive)
            {
                return CreatePerimeter_CornerBottomRight(newModel, ls);
            }


            return null;
        }
        #endregion


        #region ## 建立 ##

        private IPerimeter CreatePerimeter_CornerTopLeft(InternalCornerModel model, double ls)
        {
            Perimeter Perimeter = new Perimeter();

            // The core is a square because both half-sizes come from LengthOfInfluence, e.g. 10
            // gives CoreX = CoreY = 5; the float literal 2f is widened, so the division is done in
            // double.
            double CoreX = model.LengthOfInfluence / 2f;
            double CoreY = model.LengthOfInfluence / 2f;


            //## 上方段落 ##
            {
                // The top line lies ls outside the core's top edge; with CoreX = CoreY = 5 and ls
                // = 2 it runs from (-5, -7) to (5, -7).
                double y = -(CoreY + ls);
                LineSection LineSection = new LineSection(-CoreX, y, CoreX, y);
                Perimeter.Sections.Add(LineSection);
            }

            // ## 圓弧轉角 ##
            double iTmpX;
            // When ls is 0.0001 or less, no arc is added and both lines meet at about (CoreX,
            // -CoreY).
            if (ls > 0.0001)
            {
                // The arc is centered on the core corner (CoreX, -CoreY) with radius ls, so in the
                // example it joins the top line's end (5, -7) to the right line's start (7, -5),
                // from -90 to 0 degrees.
                ArcSection ArcSection = new ArcSection(CoreX, -CoreY, ls, -90, 0);
                Perimeter.Sections.Add(ArcSection);
            }

            // ## 右側段落 ##
            {
                // The right edge is pushed out by ls, e.g. 5 + 2 = 7, and the line spans the full
                // core height from -CoreY to CoreY.
                iTmpX = CoreX + ls;
                LineSection LineSection = new LineSection(iTmpX, -CoreY, iTmpX, CoreY);
                Perimeter.Sections.Add(LineSection);
            }


            return Perimeter;
        }


        /// <summary>
        /// 畫右上角
        /// </summary>
        private IPerimeter CreatePerimeter_CornerTopRight(InternalCornerModel model, double ls)
        {



            // The shared model's angles are negated only around the call below and negated again
            // right after it, so the model leaves this method with its own values.
            model.EdgeX.Angle = model.EdgeX.Angle * -1;
            model.EdgeY.Angle = model.EdgeY.Angle * -1;

            IPerimeter Perimeter = this.CreatePerimeter_CornerTopLeft(model, ls);

            model.EdgeX.Angle = model.EdgeX.Angle * -1;
            model.EdgeY.Angle = model.EdgeY.Angle * -1;

            // A WPF Matrix with M11 = -1 and M22 = 1 maps (x, y) to (-x, y), a mirror across the Y
            // axis; e.g. the top line (-5, -7) to (5, -7) becomes (5, -7) to (-5, -7).
            System.Windows.Media.Matrix _trans = new System.Windows.Media.Matrix(-1, 0, 0, 1, 0, 0);


            foreach (ISection ISection in Perimeter.Sections)
            {
                if (ISection is ILineSection)
                {
                    ILineSection LineSection = ISection as ILineSection;
                    // The return value of TransformVector2D is not kept, so any change can reach
                    // the section only through the vectors that are passed in.
                    Extensions.TransformVector2D(_trans, LineSection.DirectionVector);
                    Extensions.TransformVector2D(_trans, LineSection.StartVector);
                    Extensions.TransformVector2D(_trans, LineSection.EndVector);
                }
                else if (ISection is IArcSection)
                {


                    IArcSection ArcSection = ISection as IArcSection;
                    Extensions.TransformVector2D(_trans, ArcSection.CenterVector);
                    Extensions.TransformVector2D(_trans, ArcSection.StartVector);
                    Extensions.TransformVector2D(_trans, ArcSection.EndVector);

                    // A mirror reverses the arc's turning sense, so its start and end points are
                    // swapped to undo that.
                    double tmpX = ArcSection.StartVector.X;
                    double tmpY = ArcSection.StartVector.Y;
                    ArcSection.StartVector.X = ArcSection.EndVector.X;
                    ArcSection.StartVector.Y = ArcSection.EndVector.Y;
                    ArcSection.EndVector.X = tmpX;
                    ArcSection.EndVector.Y = tmpY;
                }
            }


            return Perimeter;
        }


        /// <summary>
        /// 畫左下角
        /// </summary>
        private IPerimeter CreatePerimeter_CornerBottomLeft(InternalCornerModel model, double ls)
        {
            // Only EdgeX's angle is flipped around this call, and it is flipped back right after
            // it.
            model.EdgeX.Angle = model.EdgeX.Angle * -1;


            IPerimeter Perimeter = this.CreatePerimeter_CornerTopLeft(model, ls);

            model.EdgeX.Angle = model.EdgeX.Angle * -1;

            // M22 = -1 maps (x, y) to (x, -y), a mirror across the X axis that moves the top line
            // below the core, e.g. (-5, -7) becomes (-5, 7).
            System.Windows.Media.Matrix _trans = new System.Windows.Media.Matrix(1, 0, 0, -1, 0, 0);

            foreach (ISection ISection in Perimeter.Sections)
            {
                if (ISection is ILineSection)
                {
                    ILineSection LineSection = ISection as ILineSection;
                    Extensions.TransformVector2D(_trans, LineSection.DirectionVector);
                    Extensions.TransformVector2D(_trans, LineSection.StartVector);
                    Extensions.TransformVector2D(_trans, LineSection.EndVector);
                }
                else if (ISection is IArcSection)
                {


                    IArcSection ArcSection = ISection as IArcSection;
                    Extensions.TransformVector2D(_trans, ArcSection.CenterVector);
                    Extensions.TransformVector2D(_trans, ArcSection.StartVector);
                    Extensions.TransformVector2D(_trans, ArcSection.EndVector);

                    // This mirror also reverses the arc's sense, so start and end are swapped in
                    // the same way.
                    double tmpX = ArcSection.StartVector.X;
                    double tmpY = ArcSection.StartVector.Y;
                    ArcSection.StartVector.X = ArcSection.EndVector.X;
                    ArcSection.StartVector.Y = ArcSection.EndVector.Y;
                    ArcSection.EndVector.X = tmpX;
                    ArcSection.EndVector.Y = tmpY;
                }
            }


            return Perimeter;
        }


        /// <summary>
        /// 畫右下角
        /// </summary>
        private IPerimeter CreatePerimeter_CornerBottomRight(InternalCornerModel model, double ls)
        {

            IPerimeter Perimeter = this.CreatePerimeter_CornerTopLeft(model, ls);

            // Negating both axes is a half turn about the origin rather than a mirror, so the arc
            // keeps its sense and its ends are not swapped; e.g. (7, -5) becomes (-7, 5).
            System.Windows.Media.Matrix _trans = new System.Windows.Media.Matrix(-1, 0, 0, -1, 0, 0);

            foreach (ISection ISection in Perimeter.Sections)
            {
                if (ISection is ILineSection)
                {
                    ILineSection LineSection = ISection as ILineSection;
                    Extensions.TransformVector2D(_trans, LineSection.DirectionVector);
                    Extensions.TransformVector2D(_trans, LineSection.StartVector);
                    Extensions.TransformVector2D(_trans, LineSection.EndVector);
                }
                else if (ISection is IArcSection)
                {


                    IArcSection ArcSection = ISection as IArcSection;
                    Extensions.TransformVector2D(_trans, ArcSection.CenterVector);
                    Extensions.TransformVector2D(_trans, ArcSection.StartVector);
                    Extensions.TransformVector2D(_trans, ArcSection.EndVector);
                }
            }


            return Perimeter;
        }

        #endregion
    }
}
