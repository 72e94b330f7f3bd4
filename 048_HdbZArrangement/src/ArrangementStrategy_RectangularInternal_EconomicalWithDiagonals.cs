/*
 * Builds one arrangement of position rings around a rectangular column. The first one or two rings
 * come from the inherited CreateRingOnColumn. Each further ring is built side by side in the order
 * Top, Left, Bottom, Right. Top, Left and Bottom each place a diagonal corner element, and Right
 * closes the ring back to its first element. Rings below the outermost use this class's side
 * methods, which add positions at fixed offsets from the column ends on blade columns and fill
 * between them. The outermost ring uses the inherited side methods. Each side sorts the element
 * list, and later sides read the list's last element and the ring's first one, so the call order
 * matters.
 */
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using HdbZ.Contracts;
using HdbZ.Project;
using System;
using System.Linq;
using SellaVia.Math;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_RectangularInternal_EconomicalWithDiagonals : ArrangementStrategy_RectangularInternal
    {
        public ArrangementStrategy_RectangularInternal_EconomicalWithDiagonals(MotionCorridorStrategy_Base motionCorridorStrategy)
            : base(motionCorridorStrategy)
        {
        }

        /// <summary>
        /// The arrangement is added to Arrangements before it is filled. Every ring is appended to
        /// this one object, so the list ends up holding a single arrangement with all rings.
        /// </summary>
        protected override void BuildArrangements(IArrangementModel arrangementModel)
        {
            Arrangement arrangement = new Arrangement();
            Arrangements.Add(arrangement);
            // z is 2 when there are more than two rings, otherwise 1. Example: RingCount 3 builds
            // rings 1 and 2 on the column and ring 3 here. RingCount 1 or 2 builds ring 1 on the
            // column and the rest here.
            int z = arrangementModel.RingCount > 2 ? 2 : 1;
            for (int i = 1; i <= z; i++)
            {
                CreateRingOnColumn(arrangementModel, arrangement, i);
            }
            for (int i = z + 1; i <= arrangementModel.RingCount; i++)
            {
                CreateRing(arrangementModel, arrangement, i);
            }
        }

        /// <summary>
        /// Sets the ring's column offset, its on-axis spacing and its corridor set, then runs the
        /// four sides in order. The inner rings use this class's overrides and the outermost ring
        /// uses the inherited ones.
        /// </summary>
        protected override void CreateRing(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber)
        {
            IPerimeterModel model = arrangementModel.GeometryModel;
            // This value is the offset from the column face that the side methods receive as
            // distanceToColumn. It is 1.3 dm for ring 3 and 1.8 dm for ring 4.
            double tangentialDistancesRing = (0.30 + 0.50 * (ringNumber - 1)) * model.dm;
            double tangentialDistanceOnAxis = 0;
            // Rings 2 and 3 have their own spacing factors. Every other ring number, 1 included,
            // uses the Ring4n factor.
            switch (ringNumber)
            {
                case 2: { tangentialDistanceOnAxis = arrangementModel.TangentialDistanceFactor_Ring2 * model.dm; break; }
                case 3: { tangentialDistanceOnAxis = arrangementModel.TangentialDistanceFactor_Ring3 * model.dm; break; }
                default: { tangentialDistanceOnAxis = arrangementModel.TangentialDistanceFactor_Ring4n * model.dm; break; }
            }
            SOLRITO.Contracts.IMotionCorridors<IHDBZPosition> motionCorridors = motionCorridorStrategy.CreateMotionCorridors(model, ringNumber);
            // Only the outermost ring (ringNumber == RingCount) goes to the base side methods;
            // every lower ring goes to the overrides below.
            if (ringNumber < arrangementModel.RingCount)
            {
                CreateElements_Top(arrangementModel, arrangement, ringNumber, tangentialDistanceOnAxis, tangentialDistancesRing, motionCorridors);
                CreateElements_Left(arrangementModel, arrangement, ringNumber, tangentialDistanceOnAxis, tangentialDistancesRing, motionCorridors);
                CreateElements_Bottom(arrangementModel, arrangement, ringNumber, tangentialDistanceOnAxis, tangentialDistancesRing, motionCorridors);
                CreateElements_Right(arrangementModel, arrangement, ringNumber, tangentialDistanceOnAxis, tangentialDistancesRing, motionCorridors);
            }
            else
            {
                // The base. prefix binds these calls to the inherited side methods even though
                // this class overrides them.
                base.CreateElements_Top(arrangementModel, arrangement, ringNumber, tangentialDistanceOnAxis, tangentialDistancesRing, motionCorridors);
                base.CreateElements_Left(arrangementModel, arrangement, ringNumber, tangentialDistanceOnAxis, tangentialDistancesRing, motionCorridors);
                base.CreateElements_Bottom(arrangementModel, arrangement, ringNumber, tangentialDistanceOnAxis, tangentialDistancesRing, motionCorridors);
                base.CreateElements_Right(arrangementModel, arrangement, ringNumber, tangentialDistanceOnAxis, tangentialDistancesRing, motionCorridors);
            }
        }

        /// <summary>
        /// Places the two top corner elements first. For a column with aIsBladeColumn it adds a
        /// position at each blade offset and fills toward the corners, with an optional midway
        /// pair. Otherwise one unbounded fill runs along 90 degrees.
        /// </summary>
        protected override void CreateElements_Top(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber, double st, double distanceToColumn,  SOLRITO.Contracts.IMotionCorridors<IHDBZPosition> motionCorridors)
        {
            IPerimeterModel model = arrangementModel.GeometryModel;
            Vector2D location = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, model.ColumnBounds.Height / 2 + distanceToColumn);
            IHDBZPosition el = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
            el.Rotate(45);
            el.Translate(location.X, location.Y);
            el.MotionCorridors = motionCorridors;
            (el as ISimpleHDBZPosition).RingNumber = ringNumber;
            arrangement.Elements.Add(el);
            location = new Vector2D(-model.ColumnBounds.Width / 2 - distanceToColumn, model.ColumnBounds.Height / 2 + distanceToColumn);
            IHDBZPosition el2 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
            el2.Rotate(135);
            el2.Translate(location.X, location.Y);
            el2.MotionCorridors = motionCorridors;
            (el2 as ISimpleHDBZPosition).RingNumber = ringNumber;
            arrangement.Elements.Add(el2);
                        
            
                if (model.aIsBladeColumn)
                {
                    var baseModel = model is IColumnRectangleModel ? (IColumnRectangleModel)model : (model as IPerimeterModel_HDBZ_ua).BaseModel as IColumnRectangleModel;
                    // create the left element 
                    double _theDistanceXForTheBladeColumn = DeltaXBladeColumn(model);
                    // The first blade position on the top line lies DeltaXBladeColumn inward from
                    // the column's right end, at x = W/2 − delta.
                    location = new Vector2D(model.ColumnBounds.Width / 2 - _theDistanceXForTheBladeColumn, model.ColumnBounds.Height / 2 + distanceToColumn);
                    IHDBZPosition el3 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                    el3.Rotate(90);
                    el3.Translate(location.X, location.Y);
                    el3.MotionCorridors = motionCorridors;
                    (el3 as ISimpleHDBZPosition).RingNumber = ringNumber;
                    arrangement.Elements.Add(el3);
                    base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 90, motionCorridors, ringNumber, model.dm, el, el3);

                    // create the right element 
                    location = new Vector2D(-model.ColumnBounds.Width / 2 + _theDistanceXForTheBladeColumn, model.ColumnBounds.Height / 2 + distanceToColumn);
                    IHDBZPosition el4 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                    el4.Rotate(90);
                    el4.Translate(location.X, location.Y);
                    el4.MotionCorridors = motionCorridors;
                    (el4 as ISimpleHDBZPosition).RingNumber = ringNumber;
                    arrangement.Elements.Add(el4);
                    base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 90, motionCorridors, ringNumber, model.dm, el4, el2); 
                    double _rel_x1 = x1(model);
                    // An extra pair is added only when x1/2 − delta is larger than the ring-1
                    // spacing plus 0.001. The 0.001 margin keeps a gap equal to the spacing up to
                    // rounding from qualifying. The Ring1 factor is used whatever the ring number.
                    if (_rel_x1 / 2 - _theDistanceXForTheBladeColumn > arrangementModel.TangentialDistanceFactor_Ring1 * model.dm + 0.001)
                    {
                        location = new Vector2D(model.ColumnBounds.Width / 2 - _theDistanceXForTheBladeColumn - (_rel_x1 / 2 - _theDistanceXForTheBladeColumn) / 2, model.ColumnBounds.Height / 2 + distanceToColumn);
                        el4 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                        el4.Rotate(90);
                        el4.Translate(location.X, location.Y);
                        el4.MotionCorridors = motionCorridors;
                        (el4 as ISimpleHDBZPosition).RingNumber = ringNumber;
                        arrangement.Elements.Add(el4);
                        
                        location = new Vector2D(-model.ColumnBounds.Width / 2 + _theDistanceXForTheBladeColumn + (_rel_x1 / 2 - _theDistanceXForTheBladeColumn) / 2, model.ColumnBounds.Height / 2 + distanceToColumn);
                        el4 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                        el4.Rotate(90);
                        el4.Translate(location.X, location.Y);
                        el4.MotionCorridors = motionCorridors;
                        (el4 as ISimpleHDBZPosition).RingNumber = ringNumber;
                        arrangement.Elements.Add(el4);
                    }


                }
                else
                {
                    // Without a blade column no end elements are passed, so the fill is left to
                    // the virtual AddIntermediateElements, which subclasses may replace.
                    AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 90, motionCorridors, ringNumber, model.dm);
                }


            // Sorting happens before the next side runs, because that side takes Elements.Last()
            // as its starting element.
            arrangement.Elements.Sort();
        }

        /// <summary>
        /// Adds the bottom-left corner, then fills the left side from the last element left by Top.
        /// On a column with bIsBladeColumn the fill goes through blade positions near both column
        /// ends.
        /// </summary>
        protected override void CreateElements_Left(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber, double st, double distanceToColumn , SOLRITO.Contracts.IMotionCorridors<IHDBZPosition> motionCorridors)
        {
            IPerimeterModel model = arrangementModel.GeometryModel;
            // lastElement is read before the new corner is added, so it comes from the sorted list
            // left by the Top side.
            IHDBZPosition lastElement = arrangement.Elements.Last();
            Vector2D location = new Vector2D(-model.ColumnBounds.Width / 2 - distanceToColumn, -model.ColumnBounds.Height / 2 - distanceToColumn);
            IHDBZPosition el = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
            el.Rotate(225);
            el.Translate(location.X, location.Y);
            el.MotionCorridors = motionCorridors;
            (el as ISimpleHDBZPosition).RingNumber = ringNumber;
            arrangement.Elements.Add(el);

            if (model.bIsBladeColumn)
            {
                var baseModel = model is IColumnRectangleModel ? (IColumnRectangleModel)model : (model as IPerimeterModel_HDBZ_ua).BaseModel as IColumnRectangleModel;

                // create the left element 
                double _theDistanceYForTheBladeColumn = DeltaYBladeColumn(model);
                // The blade positions lie DeltaYBladeColumn inward from the top and bottom column
                // ends on the line x = −(W/2 + offset), rotated 180 degrees.
                location = new Vector2D(-model.ColumnBounds.Width / 2 - distanceToColumn, model.ColumnBounds.Height / 2 - _theDistanceYForTheBladeColumn);
                IHDBZPosition el3 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                el3.Rotate(180);
                el3.Translate(location.X, location.Y);
                el3.MotionCorridors = motionCorridors;
                (el3 as ISimpleHDBZPosition).RingNumber = ringNumber;
                arrangement.Elements.Add(el3);
                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 180, motionCorridors, ringNumber, model.dm, lastElement, el3); 

                // create the right element 

                location = new Vector2D(-model.ColumnBounds.Width / 2 - distanceToColumn, -model.ColumnBounds.Height / 2 + _theDistanceYForTheBladeColumn);
                el3 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                el3.Rotate(180);
                el3.Translate(location.X, location.Y);
                el3.MotionCorridors = motionCorridors;
                (el3 as ISimpleHDBZPosition).RingNumber = ringNumber;
                arrangement.Elements.Add(el3);
                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 180, motionCorridors, ringNumber, model.dm, el3, el);
                
                double _rel_y1 = y1(model);
                // This applies the same extra-pair rule as the top, using y1 and the Y delta. Each
                // extra element sits halfway between a blade position and ±(H/2 − y1/2).
                if (_rel_y1 / 2 - _theDistanceYForTheBladeColumn > arrangementModel.TangentialDistanceFactor_Ring1 * model.dm + 0.001)
                {
                    location = new Vector2D(-model.ColumnBounds.Width / 2 - distanceToColumn, model.ColumnBounds.Height / 2 - _theDistanceYForTheBladeColumn - (_rel_y1 / 2 - _theDistanceYForTheBladeColumn) / 2);
                    el3 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                    el3.Rotate(180);
                    el3.Translate(location.X, location.Y);
                    el3.MotionCorridors = motionCorridors;
                    (el3 as ISimpleHDBZPosition).RingNumber = ringNumber;
                    arrangement.Elements.Add(el3);
                    
                    location = new Vector2D(-model.ColumnBounds.Width / 2 - distanceToColumn, -model.ColumnBounds.Height / 2 + _theDistanceYForTheBladeColumn + (_rel_y1 / 2 - _theDistanceYForTheBladeColumn) / 2);
                    el3 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                    el3.Rotate(180);
                    el3.Translate(location.X, location.Y);
                    el3.MotionCorridors = motionCorridors;
                    (el3 as ISimpleHDBZPosition).RingNumber = ringNumber;
                    arrangement.Elements.Add(el3);

                }
            }
            else
            {
                // Without a blade column this is an unbounded fill along 180 degrees, like the top
                // side.
                AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 180, motionCorridors, ringNumber, model.dm);
            }
            arrangement.Elements.Sort();
        }

        /// <summary>
        /// Adds the bottom-right corner at 315 degrees. It then mirrors the top side's blade logic
        /// along 270 degrees, gated by aIsBladeColumn, DeltaXBladeColumn and x1.
        /// </summary>
        protected override void CreateElements_Bottom(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber, double st, double distanceToColumn, SOLRITO.Contracts.IMotionCorridors<IHDBZPosition> motionCorridors)
        {
            //St는 the interval 
            IPerimeterModel model = arrangementModel.GeometryModel;
            IHDBZPosition lastElement = arrangement.Elements.Last();
            Vector2D location = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, -model.ColumnBounds.Height / 2 - distanceToColumn);
            IHDBZPosition el = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
            el.Rotate(315);
            el.Translate(location.X, location.Y);
            el.MotionCorridors = motionCorridors;
            (el as ISimpleHDBZPosition).RingNumber = ringNumber;
            arrangement.Elements.Add(el);

            if (model.aIsBladeColumn)
            {
                var baseModel = model is IColumnRectangleModel ? (IColumnRectangleModel)model : (model as IPerimeterModel_HDBZ_ua).BaseModel as IColumnRectangleModel;
                // create the left element 
                double _theDistanceXForTheBladeColumn = DeltaXBladeColumn(model);
                // The left blade position is at x = −W/2 + delta. The fill runs to it from the
                // Left side's last element, then from the right blade position to the new corner
                // el.
                location = new Vector2D(-model.ColumnBounds.Width / 2 + _theDistanceXForTheBladeColumn, -model.ColumnBounds.Height / 2 - distanceToColumn);
                IHDBZPosition el3 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                el3.Rotate(270);
                el3.Translate(location.X, location.Y);
                el3.MotionCorridors = motionCorridors;
                (el3 as ISimpleHDBZPosition).RingNumber = ringNumber;
                arrangement.Elements.Add(el3);
                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 270, motionCorridors, ringNumber, model.dm, lastElement, el3);
                // create the right element 
                location = new Vector2D(model.ColumnBounds.Width / 2 - _theDistanceXForTheBladeColumn, -model.ColumnBounds.Height / 2 - distanceToColumn);
                el3 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                el3.Rotate(270);
                el3.Translate(location.X, location.Y);
                el3.MotionCorridors = motionCorridors;
                (el3 as ISimpleHDBZPosition).RingNumber = ringNumber;
                arrangement.Elements.Add(el3);
                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 270, motionCorridors, ringNumber, model.dm, el3, el);
                double _rel_x1 = x1(model);
                // This uses the same extra-pair test and halfway placement as the top side,
                // mirrored onto the bottom line.
                if (_rel_x1 / 2 - _theDistanceXForTheBladeColumn > arrangementModel.TangentialDistanceFactor_Ring1 * model.dm + 0.001)
                {
                    location = new Vector2D(-model.ColumnBounds.Width / 2 + _theDistanceXForTheBladeColumn + (_rel_x1 / 2 - _theDistanceXForTheBladeColumn) / 2, -model.ColumnBounds.Height / 2 - distanceToColumn);
                    el3 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                    el3.Rotate(270);
                    el3.Translate(location.X, location.Y);
                    el3.MotionCorridors = motionCorridors;
                    (el3 as ISimpleHDBZPosition).RingNumber = ringNumber;
                    arrangement.Elements.Add(el3);

                    location = new Vector2D(model.ColumnBounds.Width / 2 - _theDistanceXForTheBladeColumn - (_rel_x1 / 2 - _theDistanceXForTheBladeColumn) / 2, -model.ColumnBounds.Height / 2 - distanceToColumn);
                    el3 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                    el3.Rotate(270);
                    el3.Translate(location.X, location.Y);
                    el3.MotionCorridors = motionCorridors;
                    (el3 as ISimpleHDBZPosition).RingNumber = ringNumber;
                    arrangement.Elements.Add(el3);
                }

            }
            else
            {
                // Without a blade column the fill along 270 degrees gets no end elements.
                AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 270, motionCorridors, ringNumber, model.dm);
            }
            arrangement.Elements.Sort();
        }

        /// <summary>
        /// Places no corner element of its own. Instead the right side links the last element back
        /// to the ring's first element, closing the ring.
        /// </summary>
        protected override void CreateElements_Right(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber, double st, double distanceToColumn, SOLRITO.Contracts.IMotionCorridors<IHDBZPosition> motionCorridors)
        {
            IPerimeterModel model = arrangementModel.GeometryModel;
            IHDBZPosition lastElement = arrangement.Elements.Last();
            // The ring's first element is the first one in the sorted list that carries this ring
            // number. It must exist, so the other three sides have to run first.
            IHDBZPosition firstElement = arrangement.Elements.Where(n => (n as ISimpleHDBZPosition).RingNumber == ringNumber).First();


            if (model.bIsBladeColumn)
            {
                var baseModel = model is IColumnRectangleModel ? (IColumnRectangleModel)model : (model as IPerimeterModel_HDBZ_ua).BaseModel as IColumnRectangleModel;
                double _theDistanceYForTheBladeColumn = DeltaYBladeColumn(model);
                Vector2D location = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, -model.ColumnBounds.Height / 2 + _theDistanceYForTheBladeColumn);
                IHDBZPosition el3 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                // No Rotate call is made here, so these positions keep the factory orientation,
                // matching the 0-degree fill direction.
                el3.Translate(location.X, location.Y);
                el3.MotionCorridors = motionCorridors;
                (el3 as ISimpleHDBZPosition).RingNumber = ringNumber;
                arrangement.Elements.Add(el3);
                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 0, motionCorridors, ringNumber, model.dm, lastElement, el3);
                // create the right element 
                location = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, model.ColumnBounds.Height / 2 - _theDistanceYForTheBladeColumn);
                el3 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                el3.Translate(location.X, location.Y);
                el3.MotionCorridors = motionCorridors;
                (el3 as ISimpleHDBZPosition).RingNumber = ringNumber;
                arrangement.Elements.Add(el3);
                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 0, motionCorridors, ringNumber, model.dm, el3, firstElement);
                double _rel_y1 = y1(model);
                // This applies the same extra-pair rule as the left side, on the line x = W/2 +
                // offset.
                if (_rel_y1 / 2 - _theDistanceYForTheBladeColumn > arrangementModel.TangentialDistanceFactor_Ring1 * model.dm + 0.001)
                {
                    location = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, -model.ColumnBounds.Height / 2 + _theDistanceYForTheBladeColumn + (_rel_y1 / 2 - _theDistanceYForTheBladeColumn) / 2);
                    el3 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                    el3.Translate(location.X, location.Y);
                    el3.MotionCorridors = motionCorridors;
                    (el3 as ISimpleHDBZPosition).RingNumber = ringNumber;
                    arrangement.Elements.Add(el3);
                    
                    location = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, model.ColumnBounds.Height / 2 - _theDistanceYForTheBladeColumn - (_rel_y1 / 2 - _theDistanceYForTheBladeColumn) / 2);
                    el3 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                    el3.Translate(location.X, location.Y);
                    el3.MotionCorridors = motionCorridors;
                    (el3 as ISimpleHDBZPosition).RingNumber = ringNumber;
                    arrangement.Elements.Add(el3);
                }
            }
            else
            {
                // Unlike the other sides, this unbounded fill is given both ends, lastElement and
                // firstElement, so it closes the ring.
                AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 0, motionCorridors, ringNumber, model.dm, lastElement, firstElement);
            }
            arrangement.Elements.Sort();
        }



    }
}
