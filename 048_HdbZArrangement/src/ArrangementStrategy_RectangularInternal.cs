/*
 * Places HDBZ positions in concentric rectangular rings around a column whose bounds are centred
 * on the origin, filling one Arrangement that is added to the inherited Arrangements list. Ring 1
 * hugs the column: it puts diagonal elements at the corners and fills each side either with fixed
 * inset positions, when the model flags that pair of sides as a blade column, or with evenly
 * spaced elements from AddIntermediateElementsOnColumn and the bisection in
 * GetSameSpacingsOnColumn. Rings 2 and up go through CreateRing, where each side starts with two
 * end elements set back from the ring corners and the filling is handed to the base class. Within
 * ring 1 the sides must run top, left, bottom, right, because later sides read elements that
 * earlier sides left in the shared, sorted element list.
 */
using System;
using System.Linq;
using HdbZ.Contracts;
using SellaVia.Math;
using SOLRITO.Perimeter.Contracs;

using IPerimeterModel = SOLRITO.Perimeter.Contracs.IPerimeterModel;
using IHDBZPosition = HdbZ.Contracts.IHDBZPosition;
using ProductFactory = HdbZ.Project.ProductFactory;
using SOLRITO.Contracts;

namespace  HdbZ.Arrangement
{
    /// <summary>
    /// All positions are built in the column's local frame, with the right side at +W/2 and the top
    /// side at +H/2. Each ring lies distanceToColumn = (0.3 + 0.5·(ring − 1))·dm outside the column
    /// bounds: 0.3·dm, 0.8·dm and 1.3·dm for rings 1 to 3.
    /// </summary>
    class ArrangementStrategy_RectangularInternal : ArrangementStrategy_Base
    {
        /// <summary>
        /// The corridor strategy is kept for the object's lifetime and asked once per ring for the
        /// motion corridors that every element of that ring shares. It must be set before
        /// BuildArrangements runs, because CreateRingOnColumn and CreateRing call it without a
        /// check.
        /// </summary>
        public ArrangementStrategy_RectangularInternal ( MotionCorridorStrategy_Base motionCorridorStrategy ) : base()
        {
            this.motionCorridorStrategy = motionCorridorStrategy;
        }

        protected override void BuildArrangements ( IArrangementModel arrangementModel )
        {
            // One arrangement receives every ring. It is registered in Arrangements before any
            // element is added, so the list holds the very instance being filled.
            var arrangement = new Arrangement ();
            this.Arrangements.Add ( arrangement );

            // Ring 1 is built even when RingCount is 0 or 1. It uses the column-hugging layout
            // with corner elements instead of CreateRing.
            this.CreateRingOnColumn ( arrangementModel, arrangement , 1 );

            // Outer rings follow in increasing order; RingCount 3 calls CreateRing for 2 and then
            // 3. They append to the same list after ring 1 but do not read its elements.
            for ( int ringNumber = 2 ; ringNumber <= arrangementModel.RingCount ; ringNumber++ )
                CreateRing ( arrangementModel , arrangement , ringNumber );
        }

        /// <summary>
        /// Builds one column-hugging ring, with one corridor set shared by all of its elements. The
        /// side order matters: Left and Bottom start their gap at the element that sorts last, and
        /// Right closes the ring between that element and the first element carrying this ring
        /// number. Reordering or skipping a side therefore changes which elements get joined.
        /// </summary>
        protected virtual void CreateRingOnColumn ( IArrangementModel arrangementModel , Arrangement arrangement , int ringNumber = 1 )
        {
            IPerimeterModel g = arrangementModel.GeometryModel;
            // Column rings use CreateMotionCorridorsOnColumn, while the outer rings in CreateRing
            // ask for CreateMotionCorridors.
            IMotionCorridors<IHDBZPosition> motionCorridors = this.motionCorridorStrategy.CreateMotionCorridorsOnColumn ( g , ringNumber );

            //Create Top Conponents
            this.CreateElementsOnColumn_Top ( arrangementModel , arrangement , motionCorridors , ringNumber );

            //Create Left Conponents
            this.CreateElementsOnColumn_Left ( arrangementModel , arrangement , motionCorridors , ringNumber );

            //Create Bottom Conponents
            this.CreateElementsOnColumn_Bottom ( arrangementModel , arrangement , motionCorridors , ringNumber );

            //Create Right Conponents
            this.CreateElementsOnColumn_Right ( arrangementModel , arrangement , motionCorridors , ringNumber );
        }

        /// <summary>
        /// Fills the gap between two existing elements of one side with new elements that take
        /// element1's element name, are turned by angle and carry the ring's corridors. The count
        /// comes from the gap length over the ring's tangential spacing, and the actual step comes
        /// from GetSameSpacingsOnColumn. The first new element sits only step·cos(angle1) past a
        /// start point offset from element1; the rest are a full step apart.
        /// </summary>
        private void AddIntermediateElementsOnColumn ( Arrangement arrangement , IArrangementModel arrangementModel , IHDBZPosition element1 , IHDBZPosition element2 , double angle , IMotionCorridors<IHDBZPosition> motionCorridors , int ringNumber )
        {
            IPerimeterModel model = arrangementModel.GeometryModel;

            double tangentDistance;
            // Picks the ring's tangential spacing, and every ring above 3 shares the Ring4n
            // factor. For example, factor 0.8 with dm 1 gives tangentDistance 0.8.
            switch ( ringNumber )
            {
                case 1:
                    tangentDistance = arrangementModel.TangentialDistanceFactor_Ring1 * model.dm;
                    break;
                case 2:
                    tangentDistance = arrangementModel.TangentialDistanceFactor_Ring2 * model.dm;
                    break;
                case 3:
                    tangentDistance = arrangementModel.TangentialDistanceFactor_Ring3 * model.dm;
                    break;
                default:
                    tangentDistance = arrangementModel.TangentialDistanceFactor_Ring4n * model.dm;
                    break;
            }

            // This is the offset along the side from element1 to the start point: d·(1 − 1/√2)·dm,
            // with d = 0.3 + 0.5·(ring − 1), the ring distance minus its 45 degree projection.
            // Ring 1 with dm 1 gives 0.3 − 0.212 ≈ 0.088. The vector is laid along x and then
            // turned by the side's angle.
            var vector1 = new Vector2D ( ( 0.3 + 0.5 * ( ringNumber - 1 ) - ( 0.3 + 0.5 * ( ringNumber - 1 ) ) / Math.Sqrt ( 2 ) ) * model.dm , 0 );
            vector1.Rotate ( angle );
            var startPoint = element1.InsertPoint + vector1;

            // distance is measured between the two insert points, not from startPoint, so the
            // offset applied above is not taken off it.
            var bladeElementsVector = element2.InsertPoint - element1.InsertPoint;
            var distance = bladeElementsVector.Length;
            // At least one element is always added. The extra 0.1 lets a gap just short of a whole
            // multiple still count: distance 2.35 with tangentDistance 0.8 gives trunc(2.45 / 0.8)
            // = 3 instead of 2.
            var intermediateElementCount = Math.Max ( 1 , (int)Math.Truncate ( ( distance + 0.1 ) / tangentDistance ) );
            double angle1 ;
            // The count passed is the number of gaps, one more than the elements to insert. The
            // short leg (0.3 − 0.3/√2)·dm uses 0.3 for every ring. Example: distance 2, dm 1 and
            // two elements give three gaps, a step of about 0.67 and an angle of about 0.13 rad.
            var spac = GetSameSpacingsOnColumn ( 
                    distance , 
                    ( 0.3 - 0.3 / Math.Sqrt ( 2 ) ) * model.dm , 
                    intermediateElementCount + 1 , 
                    out angle1   );

            // If the equal step still exceeds the allowed tangential distance by more than 0.01,
            // one more element is added and the step is recomputed. The check runs once, so at
            // most one element is added here. With the example step 0.67 and tangentDistance 0.8,
            // nothing changes.
            if ( spac > tangentDistance + 0.01 )
            {
                intermediateElementCount++;
                spac = GetSameSpacingsOnColumn ( distance , ( 0.3 - 0.3 / Math.Sqrt ( 2 ) ) * model.dm , intermediateElementCount + 1 , out angle1 );
            }

            // Normalize runs before both scalings, so the first step is spac·cos(angle1) and each
            // later step is spac, both along the direction from element1 to element2.
            bladeElementsVector.Normalize ();
            var firstVector = new Vector2D ( bladeElementsVector );
            bladeElementsVector *= spac;
            firstVector *= spac * Math.Cos ( angle1 );

            for ( int i = 0 ; i < intermediateElementCount ; i++ )
            {
                // Each new element uses element1's element name rather than
                // arrangementModel.HDBZName. It is turned before it is moved, so the translation
                // places the already-rotated element.
                var bladeElement = ProductFactory.CreateHdbZPosition ( element1.Element.Name , model.dm );
                bladeElement.Rotate ( angle );

                // The first element lands the shorter projected step past startPoint. Each later
                // one lands a full step past the previous element, because startPoint is moved to
                // the new insert point at the end of each pass.
                var aux = i == 0 ? startPoint + firstVector : startPoint + bladeElementsVector;
                bladeElement.Translate ( aux.X , aux.Y );
                bladeElement.MotionCorridors = motionCorridors;
                bladeElement.RingNumber = ringNumber;

                // Each insert at IndexOf(element1) + 1 puts the newest element right after
                // element1. With three new elements the list reads element1, third, second, first
                // until the caller sorts it. element1 must already be in the list.
                arrangement.Elements.Insert ( arrangement.Elements.IndexOf ( element1 ) + 1 , bladeElement );

                // The next step chains from where this element actually landed, not from the
                // computed point.
                startPoint = bladeElement.InsertPoint;
            }
        }

        /// <param name="distance"> Horizontal distance to be compleateted (in meters) </param>
        /// <param name="elementCount"> Number of HDBs in the space </param>
        protected double GetSameSpacingsOnColumn ( double distance , double secondCatetus , int elementCount , out double angle )
        {
            // Bisects an angle a in (0, π/2) so that one step s satisfies both s = secondCatetus /
            // sin(a) and (elementCount − 2)·s + 2·s·cos(a) = distance. That means elementCount − 2
            // full steps plus two end steps, each projecting s·cos(a) onto the side.
            // minimumSpacing and maximumSpacing hold angle bounds in radians, and the search
            // starts at π/4.
            double minimumSpacing = 0.0;
            double maximumSpacing = Math.PI / 2.0;
            angle = ( maximumSpacing - minimumSpacing ) / 2.0 + minimumSpacing;
            // Counts below 2 are raised to 2. The equation then becomes 2·s·cos(a) = distance, and
            // the denominator stays positive inside the open range.
            elementCount = Math.Max ( elementCount , 2 );

            do
            {
                // For positive distance and secondCatetus, value1 falls as the angle grows, while
                // value2 rises because cos(a) falls. The two curves therefore cross at most once,
                // and bisection closes in on that crossing.
                double value1 = secondCatetus / Math.Sin ( angle );
                double value2 = distance / ( elementCount - 2 + 2.0 * Math.Cos ( angle ) );

                // A hypotenuse shorter than the step the side needs means the angle is too large.
                // The upper bound then drops to the current angle and the next guess lies halfway
                // toward the lower bound; otherwise the lower bound rises and the guess moves up.
                if ( value1 < value2 )
                {
                    maximumSpacing = angle;
                    angle = angle - ( angle - minimumSpacing ) / 2.0;
                }
                else
                {
                    minimumSpacing = angle;
                    angle = ( maximumSpacing - angle ) / 2.0 + angle;
                }
            }
            while ( Math.Abs ( maximumSpacing - minimumSpacing ) > 0.00001 );

            // The loop ends once the bracket is at most 0.00001 rad wide, which takes 18 halvings
            // from the starting width π/2. The step returned is evaluated at the final angle, the
            // same value handed back through angle.
            double hypotenuse = secondCatetus / Math.Sin ( angle );

            return hypotenuse;
        }

        /// <summary>
        /// Starts ring 1 at the top with one element outside the top-right corner turned 45
        /// degrees, one outside the top-left corner turned 135, and then the top side between them.
        /// The corner offset is distanceToColumn along the diagonal: for ring 1 that is about
        /// (0.21, 0.21)·dm past the corner.
        /// </summary>
        private void CreateElementsOnColumn_Top ( IArrangementModel arrangementModel , Arrangement arrangement ,  IMotionCorridors<IHDBZPosition> motionCorridors , int ringNumber )
        {
            IPerimeterModel model = arrangementModel.GeometryModel;
            var distanceToColumn = ( 0.3 + 0.5 * ( ringNumber - 1 ) ) * model.dm;

            var vector = new Vector2D ( distanceToColumn , 0 );
            vector.Rotate ( 45 );
            var point = new Vector2D ( model.ColumnBounds.Width / 2 , model.ColumnBounds.Height / 2 );

            var point1 = point + vector;
            var hdbzPosition1 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
            hdbzPosition1.Rotate ( 45 );
            hdbzPosition1.Translate ( point1.X , point1.Y );
            hdbzPosition1.MotionCorridors = motionCorridors;
            hdbzPosition1.RingNumber = ringNumber;

            arrangement.Elements.Add ( hdbzPosition1 );

            // The same offset vector, turned a further 90, now points at 135, the mirrored
            // direction needed at the top-left corner (−W/2, H/2).
            vector.Rotate ( 90 );
            var point2 = new Vector2D ( -model.ColumnBounds.Width / 2 , model.ColumnBounds.Height / 2 );

            var point3 = point2 + vector;
            var hdbzPosition2 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
            hdbzPosition2.Rotate ( 135 );
            hdbzPosition2.Translate ( point3.X , point3.Y );
            hdbzPosition2.MotionCorridors = motionCorridors;
            hdbzPosition2.RingNumber = ringNumber;

            arrangement.Elements.Add ( hdbzPosition2 );


            // When the top and bottom sides are flagged as a blade column, the side is not spaced
            // evenly. Two elements sit distanceToBorder inside each end of the top edge at the
            // ring's height, turned 90, and up to two more may go in the middle. Otherwise the gap
            // between the two corner elements is filled evenly.
            if ( model.aIsBladeColumn )
            {
                var model2 = model is IColumnRectangleModel ?
                    model as IColumnRectangleModel
                    :
                    ( model as IPerimeterModel_HDBZ_ua ).BaseModel;

                // DeltaXBladeColumn gives the inset from the column ends used on the top and
                // bottom sides. Left and Right use DeltaYBladeColumn instead.
                var distanceToBorder = DeltaXBladeColumn ( model );
                var point4 = new Vector2D ( model.ColumnBounds.Width / 2 - distanceToBorder , model.ColumnBounds.Height / 2 + distanceToColumn );
                var hdbzPosition3 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                hdbzPosition3.Rotate ( 90 );
                hdbzPosition3.Translate ( point4.X , point4.Y );
                hdbzPosition3.MotionCorridors = motionCorridors;
                hdbzPosition3.RingNumber = ringNumber;

                arrangement.Elements.Add ( hdbzPosition3 );

                var point7 = new Vector2D ( -model.ColumnBounds.Width / 2 + distanceToBorder , model.ColumnBounds.Height / 2 + distanceToColumn );
                var hdbzPosition5 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                hdbzPosition5.Rotate ( 90 );
                hdbzPosition5.Translate ( point7.X , point7.Y );
                hdbzPosition5.MotionCorridors = motionCorridors;
                hdbzPosition5.RingNumber = ringNumber;

                arrangement.Elements.Add ( hdbzPosition5 );

                //  add HDBZ in the middle
                var middlePosition1 = x1 ( model );
                // The middle pair is added only if half of x1's value, minus the inset, exceeds
                // the ring 1 tangential spacing plus 0.001. Each element lands halfway into that
                // remaining span. Example: value 4, inset 0.5 and spacing 1 give 1.5 > 1.001, so
                // the pair goes 0.75 further in, at ±(W/2 − 1.25).
                if ( middlePosition1/2 - distanceToBorder > arrangementModel.TangentialDistanceFactor_Ring1 * model.dm + 0.001 )
                {
                    point4 = new Vector2D ( model.ColumnBounds.Width / 2 - distanceToBorder - ( middlePosition1/2 - distanceToBorder )/2 , model.ColumnBounds.Height / 2 + distanceToColumn );
                    hdbzPosition3 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                    hdbzPosition3.Rotate ( 90 );
                    hdbzPosition3.Translate ( point4.X , point4.Y );
                    hdbzPosition3.MotionCorridors = motionCorridors;
                    hdbzPosition3.RingNumber = ringNumber;

                    arrangement.Elements.Add ( hdbzPosition3 );

                    point7 = new Vector2D ( -model.ColumnBounds.Width / 2 + distanceToBorder + ( middlePosition1/2 - distanceToBorder )/2 , model.ColumnBounds.Height / 2 + distanceToColumn );
                    hdbzPosition5 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                    hdbzPosition5.Rotate ( 90 );
                    hdbzPosition5.Translate ( point7.X , point7.Y );
                    hdbzPosition5.MotionCorridors = motionCorridors;
                    hdbzPosition5.RingNumber = ringNumber;

                    arrangement.Elements.Add ( hdbzPosition5 );
                }
            }
            else
            {
                // Fills the top side between the two corner elements, turned 90. The new elements
                // go right after the top-right element in the list.
                AddIntermediateElementsOnColumn ( arrangement , arrangementModel , hdbzPosition1 , hdbzPosition2 , 90 ,  motionCorridors , ringNumber);
            }

            // This sort fixes which element Left reads as Last(). The order comes from the
            // elements' own comparison.
            arrangement.Elements.Sort ();
        }

        /// <summary>
        /// Adds the bottom-left corner element and fills the left side, from whichever element now
        /// sorts last down to that new corner.
        /// </summary>
        private void CreateElementsOnColumn_Left ( IArrangementModel arrangementModel , Arrangement arrangement ,  IMotionCorridors<IHDBZPosition> motionCorridors , int ringNumber )
        {
            IPerimeterModel model = arrangementModel.GeometryModel;
            var distanceToColumn = ( 0.3 + 0.5 * ( ringNumber - 1 ) ) * model.dm;

            // This is read before the new corner is added, so it is an element that Top already
            // placed.
            IHDBZPosition hdbzPosition1 = arrangement.Elements.Last();

            var vector = new Vector2D ( distanceToColumn , 0 );
            // 225 degrees points down and left from the bottom-left corner (−W/2, −H/2), and the
            // element gets the same turn.
            vector.Rotate ( 180 + 45 );
            var point = new Vector2D ( -model.ColumnBounds.Width / 2 , -model.ColumnBounds.Height / 2 );

            var point1 = point + vector;
            var hdbzPosition2 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
            hdbzPosition2.Rotate ( 180 + 45 );
            hdbzPosition2.Translate ( point1.X , point1.Y );
            hdbzPosition2.MotionCorridors = motionCorridors;
            hdbzPosition2.RingNumber = ringNumber;

            arrangement.Elements.Add ( hdbzPosition2 );


            // This is the blade branch for the left and right sides. Two elements go at x = −W/2 −
            // distanceToColumn, inset by DeltaYBladeColumn from the top and bottom ends and turned
            // 180. A middle pair may follow, using the same test as Top but with y1's value.
            if ( model.bIsBladeColumn )
            {
                var model2 = model is IColumnRectangleModel ?
                     model as IColumnRectangleModel
                     :
                     ( model as IPerimeterModel_HDBZ_ua ).BaseModel;

                var distanceToBorder = DeltaYBladeColumn ( model );
                var point4 = new Vector2D ( -model.ColumnBounds.Width / 2 - distanceToColumn , model.ColumnBounds.Height / 2 - distanceToBorder );
                var hdbzPosition3 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                hdbzPosition3.Rotate ( 180 );
                hdbzPosition3.Translate ( point4.X , point4.Y );
                hdbzPosition3.MotionCorridors = motionCorridors;
                hdbzPosition3.RingNumber = ringNumber;

                arrangement.Elements.Add ( hdbzPosition3 );

                var point7 = new Vector2D ( -model.ColumnBounds.Width / 2 - distanceToColumn , -model.ColumnBounds.Height / 2 + distanceToBorder );
                var hdbzPosition5 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                hdbzPosition5.Rotate ( 180 );
                hdbzPosition5.Translate ( point7.X , point7.Y );
                hdbzPosition5.MotionCorridors = motionCorridors;
                hdbzPosition5.RingNumber = ringNumber;

                arrangement.Elements.Add ( hdbzPosition5 );

                var middlePosition1 = y1 ( model );
                if ( middlePosition1/2 - distanceToBorder > arrangementModel.TangentialDistanceFactor_Ring1 * model.dm + 0.001 )
                {
                    point4 = new Vector2D ( -model.ColumnBounds.Width / 2 - distanceToColumn , model.ColumnBounds.Height / 2 - distanceToBorder - ( middlePosition1/2 - distanceToBorder )/2 );
                    hdbzPosition3 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                    hdbzPosition3.Rotate ( 180 );
                    hdbzPosition3.Translate ( point4.X , point4.Y );
                    hdbzPosition3.MotionCorridors = motionCorridors;
                    hdbzPosition3.RingNumber = ringNumber;

                    arrangement.Elements.Add ( hdbzPosition3 );

                    point7 = new Vector2D ( -model.ColumnBounds.Width / 2 - distanceToColumn , -model.ColumnBounds.Height / 2 + distanceToBorder + ( middlePosition1/2 - distanceToBorder )/2);
                    hdbzPosition5 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                    hdbzPosition5.Rotate ( 180 );
                    hdbzPosition5.Translate ( point7.X , point7.Y );
                    hdbzPosition5.MotionCorridors = motionCorridors;
                    hdbzPosition5.RingNumber = ringNumber;

                    arrangement.Elements.Add ( hdbzPosition5 );
                }
            }
            else
            {
                // Fills the left side from the previous last element to the new bottom-left
                // corner, turned 180.
                AddIntermediateElementsOnColumn ( arrangement , arrangementModel , hdbzPosition1 , hdbzPosition2 , 180 , motionCorridors , ringNumber );
            }

            // Sorting again decides which element Bottom takes as its start.
            arrangement.Elements.Sort ();
        }

        /// <summary>
        /// Adds the bottom-right corner element at 315 degrees and fills the bottom side. It
        /// mirrors Top, with y = −H/2 − distanceToColumn and elements turned 270.
        /// </summary>
        private void CreateElementsOnColumn_Bottom ( IArrangementModel arrangementModel , Arrangement arrangement , IMotionCorridors<IHDBZPosition> motionCorridors , int ringNumber )
        {
            IPerimeterModel model = arrangementModel.GeometryModel;
            var distanceToColumn = ( 0.3 + 0.5 * ( ringNumber - 1 ) ) * model.dm;

            IHDBZPosition hdbzPosition1 = arrangement.Elements.Last ();

            var vector = new Vector2D ( distanceToColumn , 0 );
            vector.Rotate ( 180 + 90 + 45 );
            var point = new Vector2D ( model.ColumnBounds.Width / 2 , -model.ColumnBounds.Height / 2 );

            var point1 = point + vector;
            var hdbzPosition2 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
            hdbzPosition2.Rotate ( 180 + 90 + 45 );
            hdbzPosition2.Translate ( point1.X , point1.Y );
            hdbzPosition2.MotionCorridors = motionCorridors;
            hdbzPosition2.RingNumber = ringNumber;

            arrangement.Elements.Add ( hdbzPosition2 );


            if ( model.aIsBladeColumn )
            {
                var model2 = model is IColumnRectangleModel ?
                     model as IColumnRectangleModel
                     :
                     ( model as IPerimeterModel_HDBZ_ua ).BaseModel;

                var distanceToBorder = DeltaXBladeColumn ( model );
                // The inset pair is listed left first here, while Top lists it right first. Both
                // use the same DeltaXBladeColumn inset.
                var point4 = new Vector2D ( -model.ColumnBounds.Width / 2 + distanceToBorder , -model.ColumnBounds.Height / 2 - distanceToColumn );
                var hdbzPosition3 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                hdbzPosition3.Rotate ( 270 );
                hdbzPosition3.Translate ( point4.X , point4.Y );
                hdbzPosition3.MotionCorridors = motionCorridors;
                hdbzPosition3.RingNumber = ringNumber;

                arrangement.Elements.Add ( hdbzPosition3 );

                var point7 = new Vector2D ( model.ColumnBounds.Width / 2 - distanceToBorder , -model.ColumnBounds.Height / 2 - distanceToColumn );
                var hdbzPosition5 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                hdbzPosition5.Rotate ( 270 );
                hdbzPosition5.Translate ( point7.X , point7.Y );
                hdbzPosition5.MotionCorridors = motionCorridors;
                hdbzPosition5.RingNumber = ringNumber;

                arrangement.Elements.Add ( hdbzPosition5 );
                //  add HDBZ in the middle

                var middlePosition1 = x1 ( model );
                if ( middlePosition1/2 - distanceToBorder > arrangementModel.TangentialDistanceFactor_Ring1 * model.dm + 0.001 )
                {
                    point4 = new Vector2D ( model.ColumnBounds.Width / 2 - distanceToBorder - ( middlePosition1/2 - distanceToBorder )/2, -model.ColumnBounds.Height / 2 - distanceToColumn );
                    hdbzPosition3 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                    hdbzPosition3.Rotate ( 270 );
                    hdbzPosition3.Translate ( point4.X , point4.Y );
                    hdbzPosition3.MotionCorridors = motionCorridors;
                    hdbzPosition3.RingNumber = ringNumber;

                    arrangement.Elements.Add ( hdbzPosition3 );

                    point7 = new Vector2D ( -model.ColumnBounds.Width / 2 + distanceToBorder + ( middlePosition1/2 - distanceToBorder )/2 , -model.ColumnBounds.Height / 2 - distanceToColumn );
                    hdbzPosition5 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                    hdbzPosition5.Rotate ( 270 );
                    hdbzPosition5.Translate ( point7.X , point7.Y );
                    hdbzPosition5.MotionCorridors = motionCorridors;
                    hdbzPosition5.RingNumber = ringNumber;

                    arrangement.Elements.Add ( hdbzPosition5 );
                }
            }
            else
            {
                // Fills the bottom side from the element that sorted last after Left to the new
                // bottom-right corner.
                AddIntermediateElementsOnColumn ( arrangement , arrangementModel , hdbzPosition1 , hdbzPosition2 , 270 , motionCorridors , ringNumber );
            }

            arrangement.Elements.Sort ();
        }

        /// <summary>
        /// Closes ring 1 without adding a corner. The right side runs from the last element after
        /// Bottom's sort back to the first element of this ring in list order. Elements on this
        /// side keep the factory orientation, which matches the angle 0 passed to the filler.
        /// </summary>
        private void CreateElementsOnColumn_Right ( IArrangementModel arrangementModel , Arrangement arrangement , IMotionCorridors<IHDBZPosition> motionCorridors , int ringNumber )
        {
            IPerimeterModel model = arrangementModel.GeometryModel;
            var distanceToColumn = ( 0.3 + 0.5 * ( ringNumber - 1 ) ) * model.dm;

            IHDBZPosition hdbzPosition1 = arrangement.Elements.Last ();
            // First() throws if no element carries ringNumber. Top always adds two elements before
            // this runs, so the chain depends on that call order.
            IHDBZPosition hdbzPosition2 = arrangement.Elements.Where ( n => n.RingNumber == ringNumber ).First ();

            // This is the blade branch for the right side: an inset pair at x = W/2 +
            // distanceToColumn, set in by DeltaYBladeColumn and listed bottom first, then the
            // optional middle pair.
            if ( model.bIsBladeColumn )
            {
                var model2 = model is IColumnRectangleModel ?
                     model as IColumnRectangleModel
                     :
                     ( model as IPerimeterModel_HDBZ_ua ).BaseModel;

                var distanceToBorder = DeltaYBladeColumn ( model );
                var point4 = new Vector2D ( model.ColumnBounds.Width / 2 + distanceToColumn , -model.ColumnBounds.Height / 2 + distanceToBorder );
                var hdbzPosition3 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                hdbzPosition3.Translate ( point4.X , point4.Y );
                hdbzPosition3.MotionCorridors = motionCorridors;
                hdbzPosition3.RingNumber = ringNumber;

                arrangement.Elements.Add ( hdbzPosition3 );

                var point7 = new Vector2D ( model.ColumnBounds.Width / 2 + distanceToColumn , model.ColumnBounds.Height / 2 - distanceToBorder );
                var hdbzPosition5 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                hdbzPosition5.Translate ( point7.X , point7.Y );
                hdbzPosition5.MotionCorridors = motionCorridors;
                hdbzPosition5.RingNumber = ringNumber;

                arrangement.Elements.Add ( hdbzPosition5 );
                //  add HDBZ in the middle
                var middlePosition1 = y1 ( model );
                if ( middlePosition1/2 - distanceToBorder > arrangementModel.TangentialDistanceFactor_Ring1 * model.dm + 0.001 )
                {
                    point4 = new Vector2D ( model.ColumnBounds.Width / 2 + distanceToColumn , model.ColumnBounds.Height / 2 - distanceToBorder - ( middlePosition1/2 - distanceToBorder )/2 );
                    hdbzPosition3 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                    hdbzPosition3.Rotate ( 0 );
                    hdbzPosition3.Translate ( point4.X , point4.Y );
                    hdbzPosition3.MotionCorridors = motionCorridors;
                    hdbzPosition3.RingNumber = ringNumber;

                    arrangement.Elements.Add ( hdbzPosition3 );

                    point7 = new Vector2D ( model.ColumnBounds.Width / 2 + distanceToColumn , -model.ColumnBounds.Height / 2 + distanceToBorder + ( middlePosition1/2 - distanceToBorder )/2 );
                    hdbzPosition5 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                    hdbzPosition5.Rotate ( 0 );
                    hdbzPosition5.Translate ( point7.X , point7.Y );
                    hdbzPosition5.MotionCorridors = motionCorridors;
                    hdbzPosition5.RingNumber = ringNumber;

                    arrangement.Elements.Add ( hdbzPosition5 );
                }

            }
            else
            {
                // The filler inserts after hdbzPosition1, the element that sorted last, and runs
                // up to the ring's first element.
                AddIntermediateElementsOnColumn ( arrangement , arrangementModel , hdbzPosition1 , hdbzPosition2 , 0 , motionCorridors , ringNumber );
            }

            // The final sort leaves ring 1 in the elements' own order before any outer ring is
            // appended.
            arrangement.Elements.Sort ();
        }


        /// <summary>
        /// When the hdbzn ring goes around 1) create from a ring feathered from the corner until the blade column or
        /// from a ring feathered from the corner and centered on the corner until the center of the top of the column
        /// 2) create element in the middle of the column
        /// 3) create hdbzn ring when on the bottom of the top column until the blade column or until bottom center of the top column.
        /// </summary>
        protected virtual void CreateRing ( IArrangementModel arrangementModel , Arrangement arrangement , int ringNumber )
        {
            // Unlike ring 1, the outer rings have no diagonal corner elements. Each side starts
            // with two end elements set in from the ring corners, no side reads another side's
            // elements, and nothing here sorts the list.
            IPerimeterModel model = arrangementModel.GeometryModel;

            var distanceToColumn = ( 0.3 + 0.5 * ( ringNumber - 1 ) ) * model.dm;  //  distance from the column

            double distanceToAnotherElement;
            // There is no case for ring 1, because BuildArrangements calls this only for rings 2
            // and up. A call with 1 or less would take the Ring4n factor.
            switch ( ringNumber )
            {
                case 2:
                    distanceToAnotherElement = arrangementModel.TangentialDistanceFactor_Ring2 * model.dm;
                    break;
                case 3:
                    distanceToAnotherElement = arrangementModel.TangentialDistanceFactor_Ring3 * model.dm;
                    break;
                default:
                    distanceToAnotherElement = arrangementModel.TangentialDistanceFactor_Ring4n * model.dm;
                    break;
            }

            // One corridor set, from CreateMotionCorridors rather than the column variant, is
            // shared by all four sides of this ring.
            IMotionCorridors<IHDBZPosition> motionCorridors = this.motionCorridorStrategy.CreateMotionCorridors ( model , ringNumber );

            //Create Top Conponents
            CreateElements_Top ( arrangementModel , arrangement , ringNumber , distanceToAnotherElement , distanceToColumn , motionCorridors );

            //Create Left Conponents
            CreateElements_Left ( arrangementModel , arrangement , ringNumber , distanceToAnotherElement , distanceToColumn , motionCorridors );

            //Create Bottom Conponents
            CreateElements_Bottom ( arrangementModel , arrangement , ringNumber , distanceToAnotherElement , distanceToColumn , motionCorridors );

            //Create Right Conponents
            CreateElements_Right ( arrangementModel , arrangement , ringNumber , distanceToAnotherElement , distanceToColumn , motionCorridors );
        }

        /// <summary>
        /// Places the top side of an outer ring at y = H/2 + distanceToColumn. The two end elements
        /// start 0.5·dm inside the ring corner; ring 2 with dm 1 gives x = ±(W/2 + 0.3). They are
        /// then pulled toward the middle by their own PerimeterPoint1-to-InsertPoint length,
        /// measured after the 90 turn. st is the spacing that CreateRing chose.
        /// </summary>
        protected virtual void CreateElements_Top ( IArrangementModel arrangementModel , Arrangement arrangement , int ringNumber , double st , double distanceToColumn , IMotionCorridors<IHDBZPosition> motionCorridors )
        {
            IPerimeterModel model = arrangementModel.GeometryModel;

            var point1 = new Vector2D ( model.ColumnBounds.Width / 2 + distanceToColumn - 0.5 * model.dm , model.ColumnBounds.Height / 2 + distanceToColumn );
            var hdbzPosition1 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
            hdbzPosition1.Rotate ( 90 );
            hdbzPosition1.Translate ( point1.X - ( hdbzPosition1.PerimeterPoint1 - hdbzPosition1.InsertPoint ).Length , point1.Y );
            hdbzPosition1.MotionCorridors = motionCorridors;
            hdbzPosition1.RingNumber = ringNumber;

            arrangement.Elements.Add ( hdbzPosition1 );

            var point2 = new Vector2D ( -model.ColumnBounds.Width / 2 - distanceToColumn + 0.5 * model.dm , model.ColumnBounds.Height / 2 + distanceToColumn );
            var hdbzPosition2 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
            hdbzPosition2.Rotate ( 90 );
            hdbzPosition2.Translate ( point2.X + ( hdbzPosition2.PerimeterPoint1 - hdbzPosition2.InsertPoint ).Length , point2.Y );
            hdbzPosition2.MotionCorridors = motionCorridors;
            hdbzPosition2.RingNumber = ringNumber;

            arrangement.Elements.Add ( hdbzPosition2 );

            // In the blade branch, inset elements go at ±(W/2 − DeltaXBladeColumn), and each is
            // followed by a base fill toward its end element, then the optional middle pair. Both
            // paths of the branch return, so the plain side fill below runs only for sides that
            // are not blade sides.
            if ( model.aIsBladeColumn )
            {
                var model2 = model is IColumnRectangleModel ?
                    model as IColumnRectangleModel
                    :
                    ( model as IPerimeterModel_HDBZ_ua ).BaseModel;

                var distanceToBorder = DeltaXBladeColumn ( model );
                var point3 = new Vector2D ( model.ColumnBounds.Width / 2 - distanceToBorder , model.ColumnBounds.Height / 2 + distanceToColumn );
                var hdbzPosition3 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                hdbzPosition3.Rotate ( 90 );
                hdbzPosition3.Translate ( point3.X , point3.Y );
                hdbzPosition3.MotionCorridors = motionCorridors;
                hdbzPosition3.RingNumber = ringNumber;

                arrangement.Elements.Add ( hdbzPosition3 );

                // Fills the span from the right end element to the right inset element, using the
                // outer ring's spacing st.
                base.AddIntermediateElements ( arrangement , st , arrangementModel.HDBZName , 90 ,
                    motionCorridors , ringNumber , model.dm , hdbzPosition1 , hdbzPosition3 );

                var point6 = new Vector2D ( -model.ColumnBounds.Width / 2 + distanceToBorder , model.ColumnBounds.Height / 2 + distanceToColumn );
                var hdbzPosition4 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                hdbzPosition4.Rotate ( 90 );
                hdbzPosition4.Translate ( point6.X , point6.Y );
                hdbzPosition4.MotionCorridors = motionCorridors;
                hdbzPosition4.RingNumber = ringNumber;

                arrangement.Elements.Add ( hdbzPosition4 );

                base.AddIntermediateElements ( arrangement , st , arrangementModel.HDBZName , 90 ,
                    motionCorridors , ringNumber , model.dm , hdbzPosition4 , hdbzPosition2 );

                // add HDBZ in the middle

                var middlePosition1 = x1 ( model );
                // The middle test uses the ring 1 spacing factor on every outer ring, not st.
                if ( middlePosition1/2 - distanceToBorder > arrangementModel.TangentialDistanceFactor_Ring1 * model.dm + 0.001 )
                {
                    point3 = new Vector2D ( model.ColumnBounds.Width / 2 - distanceToBorder - ( middlePosition1/2 - distanceToBorder )/2 , model.ColumnBounds.Height / 2 + distanceToColumn );
                    hdbzPosition3 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                    hdbzPosition3.Rotate ( 90 );
                    hdbzPosition3.Translate ( point3.X , point3.Y );
                    hdbzPosition3.MotionCorridors = motionCorridors;
                    hdbzPosition3.RingNumber = ringNumber;

                    arrangement.Elements.Add ( hdbzPosition3 );

                    point6 = new Vector2D ( -model.ColumnBounds.Width / 2 + distanceToBorder + ( middlePosition1/2 - distanceToBorder )/2 , model.ColumnBounds.Height / 2 + distanceToColumn );
                    hdbzPosition4 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                    hdbzPosition4.Rotate ( 90 );
                    hdbzPosition4.Translate ( point6.X , point6.Y );
                    hdbzPosition4.MotionCorridors = motionCorridors;
                    hdbzPosition4.RingNumber = ringNumber;

                    arrangement.Elements.Add ( hdbzPosition4 );

                    return;
                }

                return;
            }

            //Add intermediate boundary
            this.AddIntermediateElements ( arrangement , st , arrangementModel.HDBZName , 90 ,
                motionCorridors , ringNumber , model.dm );
        }

        /// <summary>
        /// Places the left side of an outer ring at x = −W/2 − distanceToColumn, with elements
        /// turned 180. The end elements start 0.5·dm inside the ring corners and are pulled toward
        /// the middle along y by their PerimeterPoint1 offset. The blade branch uses
        /// DeltaYBladeColumn and y1's value and returns before the plain fill.
        /// </summary>
        protected virtual void CreateElements_Left ( IArrangementModel arrangementModel , Arrangement arrangement , int ringNumber , double st , double distanceToColumn , IMotionCorridors<IHDBZPosition> motionCorridors )
        {
            IPerimeterModel model = arrangementModel.GeometryModel;

            var point1 = new Vector2D ( -model.ColumnBounds.Width / 2 - distanceToColumn , model.ColumnBounds.Height / 2 + distanceToColumn - 0.5 * model.dm );
            var hdbzPosition1 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
            hdbzPosition1.Rotate ( 180 );
            hdbzPosition1.Translate ( point1.X , point1.Y - ( hdbzPosition1.PerimeterPoint1 - hdbzPosition1.InsertPoint ).Length );
            hdbzPosition1.MotionCorridors = motionCorridors;
            hdbzPosition1.RingNumber = ringNumber;

            arrangement.Elements.Add ( hdbzPosition1 );

            var point2 = new Vector2D ( -model.ColumnBounds.Width / 2 - distanceToColumn , -model.ColumnBounds.Height / 2 - distanceToColumn + 0.5 * model.dm );
            var hdbzPosition2 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
            hdbzPosition2.Rotate ( 180 );
            hdbzPosition2.Translate ( point2.X , point2.Y + ( hdbzPosition2.PerimeterPoint1 - hdbzPosition2.InsertPoint ).Length );
            hdbzPosition2.MotionCorridors = motionCorridors;
            hdbzPosition2.RingNumber = ringNumber;

            arrangement.Elements.Add ( hdbzPosition2 );

            if ( model.bIsBladeColumn )
            {
                var model2 = model is IColumnRectangleModel ?
                    model as IColumnRectangleModel
                    :
                    ( model as IPerimeterModel_HDBZ_ua ).BaseModel;

                var distanceToBorder = DeltaYBladeColumn ( model );
                var point3 = new Vector2D ( -model.ColumnBounds.Width / 2 - distanceToColumn , model.ColumnBounds.Height / 2 - distanceToBorder );
                var hdbzPosition3 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                hdbzPosition3.Rotate ( 180 );
                hdbzPosition3.Translate ( point3.X , point3.Y );
                hdbzPosition3.MotionCorridors = motionCorridors;
                hdbzPosition3.RingNumber = ringNumber;

                arrangement.Elements.Add ( hdbzPosition3 );

                // Fills from the top end element to the upper inset element; the call below then
                // fills from the lower inset element to the bottom end element, both with spacing
                // st.
                base.AddIntermediateElements ( arrangement , st , arrangementModel.HDBZName , 180 ,
                    motionCorridors , ringNumber , model.dm , hdbzPosition1 , hdbzPosition3 );

                var point6 = new Vector2D ( -model.ColumnBounds.Width / 2 - distanceToColumn , -model.ColumnBounds.Height / 2 + distanceToBorder );
                var hdbzPosition4 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                hdbzPosition4.Rotate ( 180 );
                hdbzPosition4.Translate ( point6.X , point6.Y );
                hdbzPosition4.MotionCorridors = motionCorridors;
                hdbzPosition4.RingNumber = ringNumber;

                arrangement.Elements.Add ( hdbzPosition4 );

                base.AddIntermediateElements ( arrangement , st , arrangementModel.HDBZName , 180 ,
                    motionCorridors , ringNumber , model.dm , hdbzPosition4 , hdbzPosition2 );


                var middlePosition1 = y1 ( model );
                if ( middlePosition1/2 - distanceToBorder > arrangementModel.TangentialDistanceFactor_Ring1 * model.dm + 0.001 )
                {
                    point3 = new Vector2D ( -model.ColumnBounds.Width / 2 - distanceToColumn , model.ColumnBounds.Height / 2 - distanceToBorder - ( middlePosition1/2 - distanceToBorder )/2 );
                    hdbzPosition3 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                    hdbzPosition3.Rotate ( 180 );
                    hdbzPosition3.Translate ( point3.X , point3.Y );
                    hdbzPosition3.MotionCorridors = motionCorridors;
                    hdbzPosition3.RingNumber = ringNumber;

                    arrangement.Elements.Add ( hdbzPosition3 );

                    point6 = new Vector2D ( -model.ColumnBounds.Width / 2 - distanceToColumn , -model.ColumnBounds.Height / 2 + distanceToBorder + ( middlePosition1/2 - distanceToBorder )/2);
                    hdbzPosition4 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                    hdbzPosition4.Rotate ( 180 );
                    hdbzPosition4.Translate ( point6.X , point6.Y );
                    hdbzPosition4.MotionCorridors = motionCorridors;
                    hdbzPosition4.RingNumber = ringNumber;

                    arrangement.Elements.Add ( hdbzPosition4 );

                    return;
                }

                return;
            }

            //Add intermediate boundary
            this.AddIntermediateElements ( arrangement , st , arrangementModel.HDBZName , 180 ,
                motionCorridors , ringNumber , model.dm );
        }

        /// <summary>
        /// Places the bottom side at y = −H/2 − distanceToColumn, with elements turned 270, running
        /// from the left end to the right end. The blade branch mirrors Top, using
        /// DeltaXBladeColumn and x1's value.
        /// </summary>
        protected virtual void CreateElements_Bottom ( IArrangementModel arrangementModel , Arrangement arrangement , int ringNumber , double st , double distanceToColumn , IMotionCorridors<IHDBZPosition> motionCorridors )
        {
            IPerimeterModel model = arrangementModel.GeometryModel;

            var point1 = new Vector2D ( -model.ColumnBounds.Width / 2 - distanceToColumn + 0.5 * model.dm , -model.ColumnBounds.Height / 2 - distanceToColumn );
            var hdbzPosition1 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
            hdbzPosition1.Rotate ( 270 );
            hdbzPosition1.Translate ( point1.X + ( hdbzPosition1.PerimeterPoint1 - hdbzPosition1.InsertPoint ).Length , point1.Y );
            hdbzPosition1.MotionCorridors = motionCorridors;
            hdbzPosition1.RingNumber = ringNumber;

            arrangement.Elements.Add ( hdbzPosition1 );

            var point2 = new Vector2D ( model.ColumnBounds.Width / 2 + distanceToColumn - 0.5 * model.dm , -model.ColumnBounds.Height / 2 - distanceToColumn );
            var hdbzPosition2 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
            hdbzPosition2.Rotate ( 270 );
            hdbzPosition2.Translate ( point2.X - ( hdbzPosition2.PerimeterPoint1 - hdbzPosition2.InsertPoint ).Length , point2.Y );
            hdbzPosition2.MotionCorridors = motionCorridors;
            hdbzPosition2.RingNumber = ringNumber;

            arrangement.Elements.Add ( hdbzPosition2 );

            if ( model.aIsBladeColumn )
            {
                var model2 = model is IColumnRectangleModel ?
                    model as IColumnRectangleModel
                    :
                    ( model as IPerimeterModel_HDBZ_ua ).BaseModel;

                var distanceToBorder = DeltaXBladeColumn ( model );
                var point3 = new Vector2D ( -model.ColumnBounds.Width / 2 + distanceToBorder , -model.ColumnBounds.Height / 2 - distanceToColumn );
                var hdbzPosition3 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                hdbzPosition3.Rotate ( 270 );
                hdbzPosition3.Translate ( point3.X , point3.Y );
                hdbzPosition3.MotionCorridors = motionCorridors;
                hdbzPosition3.RingNumber = ringNumber;

                arrangement.Elements.Add ( hdbzPosition3 );

                // Fills from the left end element to the left inset element; the second call
                // mirrors this on the right.
                base.AddIntermediateElements ( arrangement , st , arrangementModel.HDBZName , 270 ,
                    motionCorridors , ringNumber , model.dm , hdbzPosition1 , hdbzPosition3 );

                var point6 = new Vector2D ( model.ColumnBounds.Width / 2 - distanceToBorder , -model.ColumnBounds.Height / 2 - distanceToColumn );
                var hdbzPosition4 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                hdbzPosition4.Rotate ( 270 );
                hdbzPosition4.Translate ( point6.X , point6.Y );
                hdbzPosition4.MotionCorridors = motionCorridors;
                hdbzPosition4.RingNumber = ringNumber;

                arrangement.Elements.Add ( hdbzPosition4 );

                base.AddIntermediateElements ( arrangement , st , arrangementModel.HDBZName , 270 ,
                    motionCorridors , ringNumber , model.dm , hdbzPosition4 , hdbzPosition2 );

                // add HDBZ in the middle

                var middlePosition1 = x1 ( model );
                // The middle pair here is listed left first, mirroring the order used on the top
                // side.
                if ( middlePosition1/2 - distanceToBorder > arrangementModel.TangentialDistanceFactor_Ring1 * model.dm + 0.001 )
                {
                    point3 = new Vector2D ( -model.ColumnBounds.Width / 2 + distanceToBorder + ( middlePosition1/2 - distanceToBorder )/2 , -model.ColumnBounds.Height / 2 - distanceToColumn );
                    hdbzPosition3 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                    hdbzPosition3.Rotate ( 270 );
                    hdbzPosition3.Translate ( point3.X , point3.Y );
                    hdbzPosition3.MotionCorridors = motionCorridors;
                    hdbzPosition3.RingNumber = ringNumber;

                    arrangement.Elements.Add ( hdbzPosition3 );

                    point6 = new Vector2D ( model.ColumnBounds.Width / 2 - distanceToBorder - ( middlePosition1/2 - distanceToBorder )/2, -model.ColumnBounds.Height / 2 - distanceToColumn );
                    hdbzPosition4 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                    hdbzPosition4.Rotate ( 270 );
                    hdbzPosition4.Translate ( point6.X , point6.Y );
                    hdbzPosition4.MotionCorridors = motionCorridors;
                    hdbzPosition4.RingNumber = ringNumber;

                    arrangement.Elements.Add ( hdbzPosition4 );

                    return;
                }

                return;
            }

            //Add intermediate boundary
            this.AddIntermediateElements ( arrangement , st , arrangementModel.HDBZName , 270 ,
                motionCorridors , ringNumber , model.dm );
        }

        /// <summary>
        /// Places the right side at x = W/2 + distanceToColumn, with elements at factory
        /// orientation, running from the bottom end up to the top end. Both end offsets use the
        /// PerimeterPoint1 distance of the unrotated element.
        /// </summary>
        protected virtual void CreateElements_Right ( IArrangementModel arrangementModel , Arrangement arrangement , int ringNumber , double st , double distanceToColumn , IMotionCorridors<IHDBZPosition> motionCorridors )
        {
            IPerimeterModel model = arrangementModel.GeometryModel;

            var point1 = new Vector2D ( model.ColumnBounds.Width / 2 + distanceToColumn , -model.ColumnBounds.Height / 2 - distanceToColumn + 0.5 * model.dm );
            var hdbzPosition1 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
            hdbzPosition1.Translate ( point1.X , point1.Y + ( hdbzPosition1.PerimeterPoint1 - hdbzPosition1.InsertPoint ).Length );
            hdbzPosition1.MotionCorridors = motionCorridors;
            hdbzPosition1.RingNumber = ringNumber;

            arrangement.Elements.Add ( hdbzPosition1 );

            var point2 = new Vector2D ( model.ColumnBounds.Width / 2 + distanceToColumn , model.ColumnBounds.Height / 2 + distanceToColumn - 0.5 * model.dm );
            var hdbzPosition2 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
            hdbzPosition2.Translate ( point2.X , point2.Y - ( hdbzPosition2.PerimeterPoint1 - hdbzPosition2.InsertPoint ).Length );
            hdbzPosition2.MotionCorridors = motionCorridors;
            hdbzPosition2.RingNumber = ringNumber;

            arrangement.Elements.Add ( hdbzPosition2 );

            if ( model.bIsBladeColumn )
            {
                var model2 = model is IColumnRectangleModel ?
                    model as IColumnRectangleModel
                    :
                    ( model as IPerimeterModel_HDBZ_ua ).BaseModel;

                var distanceToBorder = DeltaYBladeColumn ( model );
                var point3 = new Vector2D ( model.ColumnBounds.Width / 2 + distanceToColumn , -model.ColumnBounds.Height / 2 + distanceToBorder );
                var hdbzPosition3 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                hdbzPosition3.Translate ( point3.X , point3.Y );
                hdbzPosition3.MotionCorridors = motionCorridors;
                hdbzPosition3.RingNumber = ringNumber;

                arrangement.Elements.Add ( hdbzPosition3 );

                // Angle 0 is passed to match the unrotated elements on this side, with spacing st
                // between the bottom end and the lower inset element.
                base.AddIntermediateElements ( arrangement , st , arrangementModel.HDBZName , 0 , motionCorridors ,
                    ringNumber , model.dm , hdbzPosition1 , hdbzPosition3 );

                var point6 = new Vector2D ( model.ColumnBounds.Width / 2 + distanceToColumn , model.ColumnBounds.Height / 2 - distanceToBorder );
                var hdbzPosition4 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                hdbzPosition4.Translate ( point6.X , point6.Y );
                hdbzPosition4.MotionCorridors = motionCorridors;
                hdbzPosition4.RingNumber = ringNumber;

                arrangement.Elements.Add ( hdbzPosition4 );

                base.AddIntermediateElements ( arrangement , st , arrangementModel.HDBZName , 0 , motionCorridors ,
                    ringNumber , model.dm , hdbzPosition4 , hdbzPosition2 );

                var middlePosition1 = y1 ( model );
                // This is the same middle test as on the other sides, measured along y with y1's
                // value and the ring 1 spacing factor.
                if ( middlePosition1/2 - distanceToBorder > arrangementModel.TangentialDistanceFactor_Ring1 * model.dm + 0.001 )
                {
                    point3 = new Vector2D ( model.ColumnBounds.Width / 2 + distanceToColumn , -model.ColumnBounds.Height / 2 + distanceToBorder + ( middlePosition1/2 - distanceToBorder )/2 );
                    hdbzPosition3 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                    hdbzPosition3.Translate ( point3.X , point3.Y );
                    hdbzPosition3.MotionCorridors = motionCorridors;
                    hdbzPosition3.RingNumber = ringNumber;

                    arrangement.Elements.Add ( hdbzPosition3 );

                    point6 = new Vector2D ( model.ColumnBounds.Width / 2 + distanceToColumn , model.ColumnBounds.Height / 2 - distanceToBorder - ( middlePosition1/2 - distanceToBorder )/2 );
                    hdbzPosition4 = ProductFactory.CreateHdbZPosition ( arrangementModel.HDBZName , model.dm );
                    hdbzPosition4.Translate ( point6.X , point6.Y );
                    hdbzPosition4.MotionCorridors = motionCorridors;
                    hdbzPosition4.RingNumber = ringNumber;

                    arrangement.Elements.Add ( hdbzPosition4 );

                    return;
                }

                return;
            }

            //Add intermediate boundary
            this.AddIntermediateElements ( arrangement , st , arrangementModel.HDBZName , 0 ,
                motionCorridors , ringNumber , model.dm );
        }
    }
}
