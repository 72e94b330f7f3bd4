/*
 * Turns a stud-rail layout and an optional steel shear head into 3D geometry made of 2D outlines
 * plus Z offsets, with every value read through get_Value taken in millimetres. Create walks every
 * rail and every rail element. It places anchors cumulatively along the rail direction and keeps
 * one list of distinct anchor shapes for the whole arrangement, which elements refer to by index.
 * It also builds a strip rectangle for each element and rotates it onto the rail. It then passes
 * the shear head to one of three private builders, picked by runtime interface type. Each builder
 * sets a height and a Z offset from the slab, may add four U or HEB sections arranged as a
 * pinwheel around the origin, and adds two to four crossing plate rectangles for the Types it
 * handles.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SOLRITO.Contracts;
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;
using SOLRITO.Project;
using SOLRITO.Contracts.EnumDictionary;

namespace SOLRITO.Geometry
{
    /// <summary>
    /// Holds no fields, so each Create call builds fresh geometry objects and no state carries over
    /// between calls. The three builders repeat the same U contour, HEB contour and cross-plate
    /// code almost line for line. A change to one of those shapes has to be made in every builder
    /// that contains it, or the head variants will come out drawn differently.
    /// </summary>
    class Arrangement3DStrategy
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Arrangement3DStrategy"/> class.
        /// </summary>
        public Arrangement3DStrategy()
        {

        }

        /// <summary>
        /// Creates the specified rail list.
        /// </summary>
        /// <param name="railList">The rail list.</param>
        /// <param name="steelShearhead">The steel shearhead.</param>
        /// <param name="profile">The steel shear head profile model.</param>
        /// <returns></returns>
        public IArrangement3DGeometry Create(IRailList railList, ISSHProperties steelShearhead, ISteelShearHeadProfileModel profile, IPosition position)
        {
            // Only the case where both inputs are null returns null. With rails but no shear head,
            // the result has rails and a null SteelShearhead. With a shear head but no rails, the
            // rail loop runs over an empty sequence and only the shear head part is filled.
            if (railList == null && steelShearhead == null)
            {
                return null;
            }
            // The cast yields null when position is not a HDBPosition. pos is read for every
            // rail element's heights and for the shear head, so those steps depend on the cast
            // succeeding.
            SOLRITO.Project.HDBPosition pos = position as HDBPosition;
            // One arrangement object collects every rail together with the shared AnchorGeometries
            // list. The anchor indices stored on each element point into that list, so it must
            // stay the same instance across all rails for the indices to stay meaningful.
            Arrangement3DGeometry arrangement3DGeometry = new Arrangement3DGeometry();
            // A null rail list is treated as empty, so a shear head alone can still be converted.
            // Rails keep their input order in Rails, and inside each rail the elements keep their
            // order in StudRailElements.
            foreach (IStudRail studRail in railList ?? Enumerable.Empty<IStudRail>())
            {
                Rail3DGeometry rail3DGeometry = new Rail3DGeometry();
                // Each element gets its own geometry object. Elements of one rail share the rail's
                // insert point and direction, but each has its own start offset, strip size and
                // anchor list.
                foreach (IStudRailElement studRailElement in studRail.Elements)
                {
                    StudRailElement3DGeometry studRailElement3DGeometry = new StudRailElement3DGeometry();
                    // The rail direction is made into a unit vector, so multiplying it by a
                    // distance gives a displacement of exactly that length along the rail,
                    // whatever the magnitude of studRail.Direction. It depends only on the rail,
                    // yet it is rebuilt for each element.
                    UnitVector2D dir = new UnitVector2D(studRail.Direction);
                    List<Vector2D> anchorPositions = new List<Vector2D>();
                    // start is the element's origin: the rail insert point moved
                    // DistanceToInsertPoint along dir. Example: insert point (1000, 500),
                    // direction (1, 0) and distance 150 give start (1150, 500). The anchor
                    // positions and the strip contour are both measured from this point.
                    Vector2D start = studRail.InsertPoint + dir * studRailElement.DistanceToInsertPoint;
                    // length adds up the anchor spacings, so each Distance is measured from the
                    // previous anchor, and the first one from start. Example: distances 50, 200
                    // and 200 place the anchors 50, 250 and 450 along dir from start. It is reset
                    // to zero for every element.
                    double length = 0;
                    foreach (var anchor in studRailElement.Anchors)
                    {
                        length += anchor.Distance;
                        Vector2D p1 = start + dir * length;

                        anchorPositions.Add(p1);
                        // The same list object is assigned on every pass, so after the loop the
                        // element holds all its positions in anchor order. An element with no
                        // anchors never reaches this assignment and keeps the AnchorPositions that
                        // the new geometry object starts with.
                        studRailElement3DGeometry.AnchorPositions = anchorPositions;

                        // Looks for an anchor shape already known anywhere in the arrangement, not
                        // just on this rail, and matches diameter and height within 0.0001. The
                        // header diameter dk is not compared. A later anchor with equal da and ha
                        // but a different dk therefore reuses the first entry, together with that
                        // entry's header diameter.
                        var anchorGeometry = arrangement3DGeometry.AnchorGeometries.Where(n =>
                        Math.Abs(n.AnchorDiameter - anchor.da) < 0.0001
                        && Math.Abs(n.AnchorHeight - anchor.ha) < 0.0001).FirstOrDefault();

                        // If there is no match yet, the anchor's values become a new shared entry
                        // appended at the end. Entries therefore appear in the order their shapes
                        // are first met across all rails, and an index, once given out, keeps
                        // pointing at the same entry.
                        if (anchorGeometry == null)
                        {
                            anchorGeometry = new AnchorGeometry()
                            {
                                AnchorDiameter = anchor.da,
                                AnchorHeaderDiameter = anchor.dk,
                                AnchorHeight = anchor.ha
                            };
                            arrangement3DGeometry.AnchorGeometries.Add(anchorGeometry);
                        }

                        // IndexOf returns the position of the found or newly added entry, and the
                        // element stores that index rather than the shape itself. The element's
                        // AnchorGeometries therefore runs parallel to AnchorPositions: the n-th
                        // index describes the n-th position. Example: anchors with shapes A, A, B
                        // on a fresh arrangement store 0, 0, 1.
                        int anchorGeometryIndex = arrangement3DGeometry.AnchorGeometries.IndexOf(anchorGeometry);

                        studRailElement3DGeometry.AnchorGeometries.Add(anchorGeometryIndex);
                    }

                    studRailElement3DGeometry.SheetThickness = studRailElement.StripThickness;

                    Polygon contour = new Polygon();


                    // The strip is first built as an axis-aligned rectangle along +X, centred on
                    // the rail line. Its first corner lies half the strip width below start.
                    Vector2D currentPoint = start + new Vector2D(0, -(studRailElement.StripWidth / 2));
                    contour.Points.Add(currentPoint);

                    // The corners are built by adding offsets to the previous corner. Example with
                    // start (0, 0), StripWidth 40 and Length 500: the corners come out as (0,
                    // -20), (499, -20), (499, 20) and (0, 20), listed counterclockwise.
                    currentPoint = currentPoint + new Vector2D(studRailElement.Length - 1, 0);
                    contour.Points.Add(currentPoint);

                    currentPoint = currentPoint + new Vector2D(0, studRailElement.StripWidth);
                    contour.Points.Add(currentPoint);

                    currentPoint = currentPoint + new Vector2D(-studRailElement.Length + 1, 0);
                    contour.Points.Add(currentPoint);

                    // Each corner is turned about start by the angle of the rail direction, so the
                    // rectangle built along +X lines up with the rail. The anchor positions need
                    // no such step, because they were placed along dir from the outset. Example: a
                    // rail direction of (0, 1) makes the strip run along +Y from start.
                    foreach (Vector2D point in contour.Points)
                    {
                        point.RotateAt(studRail.Direction.Angle, start);
                    }
                    studRailElement3DGeometry.SheetContour = contour;

                    // The slab h minus Co, both in millimetres, read from the same position object
                    // through its cast and interface forms. Example: h 250 and Co 30 give 220. The
                    // value does not depend on the element, but it is stored on every one.
                    studRailElement3DGeometry.AnchorOffsetZ = pos.Geometry.Slab.h.get_Value(SellaVia.Measurement.Linear.mm)
                         - position.Geometry.Slab.Co.get_Value(SellaVia.Measurement.Linear.mm);

                    // Placed DOWN (on a grout pad), the strip sits below the anchors, lowered by one anchor
                    // height and one strip thickness. Otherwise it shares the anchor offset. The
                    // anchor height always comes from the first shared anchor shape. Example: 220
                    // - 125 - 5 = 90.
                    studRailElement3DGeometry.SheetOffsetZ = pos.Arrangement.Combinations.Site == EElementPlacing.DOWN
                        ? studRailElement3DGeometry.AnchorOffsetZ - arrangement3DGeometry.AnchorGeometries[0].AnchorHeight - studRailElement3DGeometry.SheetThickness
                        : studRailElement3DGeometry.AnchorOffsetZ;

                    rail3DGeometry.StudRailElements.Add(studRailElement3DGeometry);
                }

                // A rail with no elements still adds an empty Rail3DGeometry, so Rails stays
                // index-aligned with the input rail list.
                arrangement3DGeometry.Rails.Add(rail3DGeometry);
            }

            // Set to null before the dispatch, so the result carries no shear head when
            // steelShearhead is null.
            arrangement3DGeometry.SteelShearhead = null;

            if (steelShearhead != null)
            {
                // The order of these tests decides which builder runs: an object implementing both
                // the DURA and the HSP interface gets the DURA builder. The parameter is already
                // typed ISSHProperties, so the last pattern matches every non-null value. Any
                // remaining head type therefore ends up in CreateSteelShearHeadGeometry_Old.
                if (steelShearhead is ISSHProperties_DURA)
                {
                    ISSHProperties_DURA shp = (ISSHProperties_DURA)steelShearhead;
                    // Every builder receives pos, the cast HDBPosition, for the slab type, the
                    // slab h and the StealShearHead value. It also receives the same profile
                    // argument, which each builder casts to the model its profile branch needs.
                    arrangement3DGeometry.SteelShearhead = CreateSteelShearHeadGeometry_DURA(shp, pos, profile);
                }
                else if (steelShearhead is ISSHProperties_HSP)
                {
                    ISSHProperties_HSP shp = (ISSHProperties_HSP)steelShearhead;
                    arrangement3DGeometry.SteelShearhead = CreateSteelShearHeadGeometry_HSP(shp, pos, profile);
                }
                else if (steelShearhead is ISSHProperties shp)
                {
                    arrangement3DGeometry.SteelShearhead = CreateSteelShearHeadGeometry_Old(shp, pos, profile);
                }
            }

            return arrangement3DGeometry;
        }

        /// <summary>
        /// Builds a shear head from the base properties alone. It always draws four U sections and
        /// never HEB sections, sets no Height_HT, and adds cross plates only for the DURA, SSH and
        /// WSP Types.
        /// </summary>
        private ISteelShearhead3DGeometry CreateSteelShearHeadGeometry_Old(ISSHProperties steelShearhead,
            HDBPosition solritoPos,
            ISteelShearHeadProfileModel profile)
        {
            // All results go into this one object, which is returned as built. Nothing here
            // depends on the rail geometry that Create built earlier.
            SteelShearhead3DGeometry pssh3d = new SteelShearhead3DGeometry();

            pssh3d.Height = steelShearhead.h.get_Value(SellaVia.Measurement.Linear.mm);

            // In bottom plates and single foundations the head is hung from the top: slab thickness
            // minus head height minus cover. Example: 300 - 100 - 30 = 170. All other slab types
            // use the cover c directly as the offset.
            if (solritoPos.Geometry.Slab.SlabType == SlabTyp.BottomPlate || solritoPos.Geometry.Slab.SlabType == SlabTyp.SingleFoundation)
            {
                pssh3d.OffsetZ = solritoPos.Geometry.Slab.h.get_Value(SellaVia.Measurement.Linear.mm) - steelShearhead.h.get_Value(SellaVia.Measurement.Linear.mm) - solritoPos.StealShearHead[SellaVia.Measurement.Linear.mm];
            }
            else
            {
                pssh3d.OffsetZ = solritoPos.StealShearHead[SellaVia.Measurement.Linear.mm];
            }

            // The cast throws InvalidCastException for any other profile model. Because this
            // builder draws U sections unconditionally, any head routed here must come with a
            // SteelShearHeadUProfileModel.
            SteelShearHeadUProfileModel profileU = (SteelShearHeadUProfileModel)profile;

            // Four identical U sections are produced; only Direction and InsertPoint change with
            // i. Together they form a pinwheel. i = 0 starts at the lower-left corner heading +X,
            // i = 1 at lower-right heading +Y, i = 2 at upper-right heading -X, and i = 3 at
            // upper-left heading -Y. Each direction is the previous one turned a quarter turn
            // counterclockwise.
            for (int i = 0; i < 4; i++)
            {
                UProfileGeometry uProfileGeometry = new UProfileGeometry();

                #region direction

                if (i == 0)
                {
                    uProfileGeometry.Direction = new UnitVector2D(1, 0);
                }

                if (i == 1)
                {
                    uProfileGeometry.Direction = new UnitVector2D(0, 1);
                }

                if (i == 2)
                {
                    uProfileGeometry.Direction = new UnitVector2D(-1, 0);
                }

                if (i == 3)
                {
                    uProfileGeometry.Direction = new UnitVector2D(0, -1);
                }
                #endregion

                #region InsertPoint

                // The insert points are the corners of a square of side E centred on the origin.
                // Example: E 200 puts them at (-100, -100), (100, -100), (100, 100) and (-100,
                // 100), in the same order as the directions above.
                if (i == 0)
                {
                    uProfileGeometry.InsertPoint = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                }

                if (i == 1)
                {
                    uProfileGeometry.InsertPoint = new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                }

                if (i == 2)
                {
                    uProfileGeometry.InsertPoint = new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                }

                if (i == 3)
                {
                    uProfileGeometry.InsertPoint = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                }
                #endregion

                // The length is A minus the U width B and is the same for all four profiles.
                // Example: A 400 and B 65 give 335.
                uProfileGeometry.Length = steelShearhead.A.get_Value(SellaVia.Measurement.Linear.mm) - profileU.B.get_Value(SellaVia.Measurement.Linear.mm);


                // The contour is the U cross-section in local profile coordinates, X from 0 to B
                // and Y from 0 to H, independent of Direction and InsertPoint. It runs from (0, 0)
                // through four arcs of 17 points each to (0, H), 70 points in all. It is mirrored
                // about Y = H / 2, because the inner arc centres sit (H - H1) / 2 from the bottom
                // and from the top.
                Vector2D currentPoint = new Vector2D(0, 0);
                uProfileGeometry.Contour.Points.Add(currentPoint);

                Vector2D currentPoint2 = new Vector2D(profileU.B.get_Value(SellaVia.Measurement.Linear.mm), 0);
                Vector2D rotPoint = new Vector2D(profileU.B.get_Value(SellaVia.Measurement.Linear.mm) - profileU.R2.get_Value(SellaVia.Measurement.Linear.mm), 0);

                // Each arc is split into 16 steps, which gives 17 points with both ends included.
                // Every arc sweeps 90 - alfa. Example: alfa 8 gives a stepSize of 5.125 and a last
                // angle of 82. An alfa of 90 would give zero sweep, and all 17 points of an arc
                // would coincide.
                int steps = 16;
                double alfa = profileU.Alfa;
                double stepSize = (90 - alfa) / steps;
                // First arc: the point (B, 0) turned about (B - R2, 0) through angles from 0 up to
                // 90 - alfa. At z = 0 the angle is zero, so the arc starts at (B, 0). Each point
                // is built anew from currentPoint2 and turned by stepSize * z, so the angles are
                // measured from the same start and are not accumulated.
                for (int z = 0; z <= steps; z++)
                {
                    Vector2D point = new Vector2D(currentPoint2);
                    point.RotateAt(stepSize * z, rotPoint);
                    uProfileGeometry.Contour.Points.Add(point);
                }

                /// 2. Radius
                rotPoint = new Vector2D(profileU.S.get_Value(SellaVia.Measurement.Linear.mm) + profileU.R1.get_Value(SellaVia.Measurement.Linear.mm)
                    , (profileU.H.get_Value(SellaVia.Measurement.Linear.mm) - profileU.H1.get_Value(SellaVia.Measurement.Linear.mm)) / 2);

                // The second arc is centred at (S + R1, (H - H1) / 2) and starts R1 below that
                // centre. Its angles run from -alfa to -90, the opposite sense to the first arc.
                // Example: S 6, R1 9, H 100 and H1 60 put the centre at (15, 20) and the start at
                // (15, 11).
                currentPoint2 = new Vector2D(rotPoint.X, rotPoint.Y - profileU.R1.get_Value(SellaVia.Measurement.Linear.mm));
                for (int z = 0; z <= steps; z++)
                {
                    Vector2D point = new Vector2D(currentPoint2);
                    point.RotateAt(-(alfa + stepSize * z), rotPoint);
                    uProfileGeometry.Contour.Points.Add(point);
                    currentPoint = point;
                }

                /// Mitte
                rotPoint = new Vector2D(profileU.S.get_Value(SellaVia.Measurement.Linear.mm) + profileU.R1.get_Value(SellaVia.Measurement.Linear.mm)
                    , profileU.H.get_Value(SellaVia.Measurement.Linear.mm) - (profileU.H.get_Value(SellaVia.Measurement.Linear.mm) - profileU.H1.get_Value(SellaVia.Measurement.Linear.mm)) / 2);

                // The third arc mirrors the second about Y = H / 2. Its centre is at (S + R1, H -
                // (H - H1) / 2), it starts R1 to the left at X = S, and it sweeps from 0 to -(90 -
                // alfa). With the same example values, the centre is (15, 80) and the start is (6,
                // 80).
                currentPoint2 = new Vector2D(profileU.S.get_Value(SellaVia.Measurement.Linear.mm), rotPoint.Y);
                for (int z = 0; z <= steps; z++)
                {
                    Vector2D point = new Vector2D(currentPoint2);
                    point.RotateAt(-stepSize * z, rotPoint);
                    uProfileGeometry.Contour.Points.Add(point);
                    currentPoint = point;
                }

                // The fourth arc mirrors the first about Y = H / 2: the point (B, H) turned about
                // (B - R2, H), with angles climbing from -(90 - alfa) to 0. At z = 16 the angle is
                // exactly zero, so the arc ends on (B, H).
                currentPoint2 = new Vector2D(profileU.B.get_Value(SellaVia.Measurement.Linear.mm), profileU.H.get_Value(SellaVia.Measurement.Linear.mm));
                rotPoint = new Vector2D(profileU.B.get_Value(SellaVia.Measurement.Linear.mm) - profileU.R2.get_Value(SellaVia.Measurement.Linear.mm), profileU.H.get_Value(SellaVia.Measurement.Linear.mm));

                for (int z = 0; z <= steps; z++)
                {
                    Vector2D point = new Vector2D(currentPoint2);
                    point.RotateAt(-(90 - alfa) + (stepSize * z), rotPoint);
                    uProfileGeometry.Contour.Points.Add(point);
                }

                // No point is repeated to close the outline. The last point (0, H) and the first
                // point (0, 0) both lie on the Y axis, which forms the back of the U.
                currentPoint = new Vector2D(0, profileU.H.get_Value(SellaVia.Measurement.Linear.mm));
                uProfileGeometry.Contour.Points.Add(currentPoint);

                pssh3d.UProfiles.Add(uProfileGeometry);
            }

            // The cross plates depend on Type. The checks are separate ifs on one enum value, so
            // at most one set of plates is added. Types other than DURA, SSH and WSP get no cross
            // plates in this builder.
            if (steelShearhead.Type == ESteelShearHeadType.DURA)
            {
                IPolygon polygon1 = new Polygon();
                IPolygon polygon2 = new Polygon();
                // DURA: two plates centred on the origin. One is E long in X and D1 wide; the
                // other is the same rectangle turned to run along Y. Example: E 200 and D1 10 give
                // corners from (-100, -5) to (100, 5) and from (-5, -100) to (5, 100). Each
                // rectangle is listed counterclockwise from its lower-left corner.
                Vector2D currentPoint = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0)
                    + new Vector2D(0, -steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2);

                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm)); ;
                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon1.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon1);

                currentPoint = new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2)
                    + new Vector2D(-steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0);


                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm));
                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon2.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon2);
            }


            if (steelShearhead.Type == ESteelShearHeadType.SSH)
            {
                // SSH: two plates along X and one along Y. The X plates are centred at Y = -E/2 +
                // E/3 and Y = -E/2 + 2E/3, that is -E/6 and +E/6. Example: E 300 and D1 10 put
                // their lower edges at -55 and 45, and both run from X -150 to 150.
                IPolygon polygon1 = new Polygon();
                IPolygon polygon2 = new Polygon();
                IPolygon polygon3 = new Polygon();

                Vector2D currentPoint = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0);
                Vector2D potintPos2 = currentPoint
                    + new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2)
                    + new Vector2D(0, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 3)
                    - new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                polygon1.Points.Add(potintPos2);

                currentPoint = potintPos2 + new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm)); ;
                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon1.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon1);




                // The second X plate is built like the first, except that the offset is 2E/3
                // instead of E/3. This moves its centre line from -E/6 to +E/6.
                potintPos2 = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0)
                    + new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2)
                    + new Vector2D(0, 2 * (steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 3))
                    - new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2);

                polygon2.Points.Add(potintPos2);
                currentPoint = potintPos2 + new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm)); ;
                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon2.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon2);



                // The third SSH plate is the Y-running rectangle centred on X = 0, the same as the
                // second DURA plate. It crosses both X plates at their midpoints.
                currentPoint = new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2)
                    + new Vector2D(-steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0);

                polygon3.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon3.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm));
                polygon3.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon3.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon3);
            }

            if (steelShearhead.Type == ESteelShearHeadType.WSP)
            {
                // WSP keeps the two X plates of SSH and replaces the single central Y plate with
                // two Y plates at X = -E/6 and X = +E/6. This gives a grid of four plates with
                // four crossings inside the E square.
                IPolygon polygon1 = new Polygon();
                IPolygon polygon2 = new Polygon();
                IPolygon polygon3 = new Polygon();
                IPolygon polygon4 = new Polygon();

                Vector2D currentPoint = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0);
                Vector2D potintPos2 = currentPoint
                    + new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2)
                    + new Vector2D(0, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 3)
                    - new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                polygon1.Points.Add(potintPos2);

                currentPoint = potintPos2 + new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm)); ;
                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon1.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon1);




                potintPos2 = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0)
                    + new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2)
                    + new Vector2D(0, 2 * (steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 3))
                    - new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2);

                polygon2.Points.Add(potintPos2);
                currentPoint = potintPos2 + new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm)); ;
                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon2.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon2);



                // potintPos3 is the midpoint of the lower edge of the E square. Adding -E/2 + E/3
                // or -E/2 + 2E/3 and subtracting D1/2 gives the lower-left corner of each Y plate.
                // Example: E 300 and D1 10 give corners at X -55 and 45, both at Y -150.
                Vector2D potintPos3 = new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                currentPoint = potintPos3
                    + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0)
                    + new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 3, 0)
                    - new Vector2D(steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0);

                polygon3.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon3.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm));
                polygon3.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon3.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon3);

                currentPoint = potintPos3
                    + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0)
                    + new Vector2D(2 * (steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 3), 0)
                    - new Vector2D(steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0);
                polygon4.Points.Add(currentPoint);

                currentPoint = currentPoint + new Vector2D(steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon4.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm)); ;
                polygon4.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon4.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon4);
            }

            return pssh3d;

        }

        /// <summary>
        /// Builds the HSP head. ProfilType selects the profile family: UNP gives U sections, and
        /// HEB gives double-flanged sections placed on a different square. A ProfilType other than
        /// UNP or HEB adds no profiles at all, only Height, Height_HT, OffsetZ and cross plates.
        /// </summary>
        private ISteelShearhead3DGeometry CreateSteelShearHeadGeometry_HSP(ISSHProperties_HSP steelShearhead,
            HDBPosition solritoPos,
            ISteelShearHeadProfileModel profile)
        {
            SteelShearhead3DGeometry pssh3d = new SteelShearhead3DGeometry();

            // Height is taken from h_UNP and Height_HT from h_HT, while the Z offset below
            // subtracts h. These are three separate inputs, so changing one has no effect on the
            // others.
            pssh3d.Height = steelShearhead.h_UNP.get_Value(SellaVia.Measurement.Linear.mm);
            pssh3d.Height_HT = steelShearhead.h_HT.get_Value(SellaVia.Measurement.Linear.mm);
            
            // The same top-hung rule as the other builders: in bottom plates and single foundations
            // the offset is h_slab - h - c; otherwise it is c.
            if (solritoPos.Geometry.Slab.SlabType == SlabTyp.BottomPlate || solritoPos.Geometry.Slab.SlabType == SlabTyp.SingleFoundation)
            {
                pssh3d.OffsetZ = solritoPos.Geometry.Slab.h.get_Value(SellaVia.Measurement.Linear.mm) - steelShearhead.h.get_Value(SellaVia.Measurement.Linear.mm) - solritoPos.StealShearHead[SellaVia.Measurement.Linear.mm];
            }
            else
            {
                pssh3d.OffsetZ = solritoPos.StealShearHead[SellaVia.Measurement.Linear.mm];
            }

            if (steelShearhead.ProfilType.Equals(ESteelShearHeadProfileType.UNP))
            {
                // This cast and the HEB cast further down each throw InvalidCastException if
                // profile does not match ProfilType. The caller therefore has to pair a UNP head
                // with the U model and a HEB head with the HEB model.
                SteelShearHeadUProfileModel profileU = (SteelShearHeadUProfileModel)profile;

                // The same pinwheel, E-square insert points, Length A - B and 70-point U contour
                // as in CreateSteelShearHeadGeometry_Old, traced from identical code. Any edit to
                // the U contour has to be repeated there and in the DURA builder.
                for (int i = 0; i < 4; i++)
                {
                    UProfileGeometry uProfileGeometry = new UProfileGeometry();

                    #region direction

                    if (i == 0)
                    {
                        uProfileGeometry.Direction = new UnitVector2D(1, 0);
                    }

                    if (i == 1)
                    {
                        uProfileGeometry.Direction = new UnitVector2D(0, 1);
                    }

                    if (i == 2)
                    {
                        uProfileGeometry.Direction = new UnitVector2D(-1, 0);
                    }

                    if (i == 3)
                    {
                        uProfileGeometry.Direction = new UnitVector2D(0, -1);
                    }
                    #endregion

                    #region InsertPoint

                    if (i == 0)
                    {
                        // Example for the HSP U corners: E 160 gives insert points (-80, -80),
                        // (80, -80), (80, 80) and (-80, 80).
                        uProfileGeometry.InsertPoint = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                    }

                    if (i == 1)
                    {
                        uProfileGeometry.InsertPoint = new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                    }

                    if (i == 2)
                    {
                        uProfileGeometry.InsertPoint = new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                    }

                    if (i == 3)
                    {
                        uProfileGeometry.InsertPoint = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                    }
                    #endregion

                    uProfileGeometry.Length = steelShearhead.A.get_Value(SellaVia.Measurement.Linear.mm) - profileU.B.get_Value(SellaVia.Measurement.Linear.mm);


                    Vector2D currentPoint = new Vector2D(0, 0);
                    uProfileGeometry.Contour.Points.Add(currentPoint);

                    Vector2D currentPoint2 = new Vector2D(profileU.B.get_Value(SellaVia.Measurement.Linear.mm), 0);
                    Vector2D rotPoint = new Vector2D(profileU.B.get_Value(SellaVia.Measurement.Linear.mm) - profileU.R2.get_Value(SellaVia.Measurement.Linear.mm), 0);

                    int steps = 16;
                    double alfa = profileU.Alfa;
                    // Example: alfa 0 gives a stepSize of 5.625 and full quarter-circle arcs, the
                    // same sweep the HEB fillets below always use.
                    double stepSize = (90 - alfa) / steps;
                    for (int z = 0; z <= steps; z++)
                    {
                        Vector2D point = new Vector2D(currentPoint2);
                        point.RotateAt(stepSize * z, rotPoint);
                        uProfileGeometry.Contour.Points.Add(point);
                    }

                    /// 2. Radius
                    rotPoint = new Vector2D(profileU.S.get_Value(SellaVia.Measurement.Linear.mm) + profileU.R1.get_Value(SellaVia.Measurement.Linear.mm)
                        , (profileU.H.get_Value(SellaVia.Measurement.Linear.mm) - profileU.H1.get_Value(SellaVia.Measurement.Linear.mm)) / 2);

                    currentPoint2 = new Vector2D(rotPoint.X, rotPoint.Y - profileU.R1.get_Value(SellaVia.Measurement.Linear.mm));
                    for (int z = 0; z <= steps; z++)
                    {
                        Vector2D point = new Vector2D(currentPoint2);
                        point.RotateAt(-(alfa + stepSize * z), rotPoint);
                        uProfileGeometry.Contour.Points.Add(point);
                        currentPoint = point;
                    }

                    /// Mitte
                    rotPoint = new Vector2D(profileU.S.get_Value(SellaVia.Measurement.Linear.mm) + profileU.R1.get_Value(SellaVia.Measurement.Linear.mm)
                        , profileU.H.get_Value(SellaVia.Measurement.Linear.mm) - (profileU.H.get_Value(SellaVia.Measurement.Linear.mm) - profileU.H1.get_Value(SellaVia.Measurement.Linear.mm)) / 2);

                    currentPoint2 = new Vector2D(profileU.S.get_Value(SellaVia.Measurement.Linear.mm), rotPoint.Y);
                    for (int z = 0; z <= steps; z++)
                    {
                        Vector2D point = new Vector2D(currentPoint2);
                        point.RotateAt(-stepSize * z, rotPoint);
                        uProfileGeometry.Contour.Points.Add(point);
                        currentPoint = point;
                    }

                    currentPoint2 = new Vector2D(profileU.B.get_Value(SellaVia.Measurement.Linear.mm), profileU.H.get_Value(SellaVia.Measurement.Linear.mm));
                    rotPoint = new Vector2D(profileU.B.get_Value(SellaVia.Measurement.Linear.mm) - profileU.R2.get_Value(SellaVia.Measurement.Linear.mm), profileU.H.get_Value(SellaVia.Measurement.Linear.mm));

                    for (int z = 0; z <= steps; z++)
                    {
                        Vector2D point = new Vector2D(currentPoint2);
                        point.RotateAt(-(90 - alfa) + (stepSize * z), rotPoint);
                        uProfileGeometry.Contour.Points.Add(point);
                    }

                    currentPoint = new Vector2D(0, profileU.H.get_Value(SellaVia.Measurement.Linear.mm));
                    uProfileGeometry.Contour.Points.Add(currentPoint);

                    pssh3d.UProfiles.Add(uProfileGeometry);
                }
            }



            if (steelShearhead.ProfilType.Equals(ESteelShearHeadProfileType.HEB))
            {
                // Throws InvalidCastException if profile is not a SteelShearHeadHEBProfileModel.
                SteelShearHeadHEBProfileModel profileHEB = (SteelShearHeadHEBProfileModel)profile;

                for (int i = 0; i < 4; i++)
                {
                    HEBProfileGeometry hEBProfileGeometry = new HEBProfileGeometry();
                    // ProfileValues stores the same five section dimensions that the contour below
                    // is traced from. All four profiles get equal values, because the section is
                    // the same and only its placement differs.
                    hEBProfileGeometry.ProfileValues = new HEBProfileValues()
                    {
                        Height = profileHEB.H.get_Value(SellaVia.Measurement.Linear.mm),
                        Width = profileHEB.B.get_Value(SellaVia.Measurement.Linear.mm),
                        Tg = profileHEB.TG.get_Value(SellaVia.Measurement.Linear.mm),
                        Ts = profileHEB.TS.get_Value(SellaVia.Measurement.Linear.mm),
                        Radius = profileHEB.R.get_Value(SellaVia.Measurement.Linear.mm)
                    };

                    #region direction
                    if (i == 0)
                    {
                        hEBProfileGeometry.Direction = new UnitVector2D(1, 0);
                    }

                    if (i == 1)
                    {
                        hEBProfileGeometry.Direction = new UnitVector2D(0, 1);
                    }

                    if (i == 2)
                    {
                        hEBProfileGeometry.Direction = new UnitVector2D(-1, 0);
                    }

                    if (i == 3)
                    {
                        hEBProfileGeometry.Direction = new UnitVector2D(0, -1);
                    }
                    #endregion

                    double height = profileHEB.H.get_Value(SellaVia.Measurement.Linear.mm);
                    double width = profileHEB.B.get_Value(SellaVia.Measurement.Linear.mm);
                    double radius = profileHEB.R.get_Value(SellaVia.Measurement.Linear.mm);
                    double tG = profileHEB.TG.get_Value(SellaVia.Measurement.Linear.mm);
                    double tS = profileHEB.TS.get_Value(SellaVia.Measurement.Linear.mm);


                    #region InsertPoint

                    // HEB profiles sit on a square of side A - 2 * b_UNP rather than E, and the
                    // corner order matches the U profiles. Example: A 400 and b_UNP 60 give a dist
                    // of 280 and insert points at (-140, -140), (140, -140), (140, 140) and (-140,
                    // 140).
                    double dist = steelShearhead.A.get_Value(SellaVia.Measurement.Linear.mm) - 2 * steelShearhead.b_UNP.get_Value(SellaVia.Measurement.Linear.mm);

                    if (i == 0)
                    {
                        hEBProfileGeometry.InsertPoint = new Vector2D(-dist/2,-dist/2);
                    }

                    if (i == 1)
                    {
                        hEBProfileGeometry.InsertPoint = new Vector2D(dist / 2, -dist / 2);
                    }

                    if (i == 2)
                    {
                        hEBProfileGeometry.InsertPoint = new Vector2D(dist / 2, dist / 2);
                    }

                    if (i == 3)
                    {
                        hEBProfileGeometry.InsertPoint = new Vector2D(-dist / 2, dist / 2);
                    }
                    #endregion

                    // The length is A minus the section width. Example: A 400 and width 200 give
                    // 200.
                    hEBProfileGeometry.Length = steelShearhead.A.get_Value(SellaVia.Measurement.Linear.mm) - width;

                    #region profile contour

                    // The outline runs in local coordinates, X from 0 to width and Y from 0 to
                    // height. It goes across the bottom flange, through a fillet into the web's
                    // right face, through a fillet into the top flange, across the top, then down
                    // the left side through two mirrored fillets. Three straight points, four
                    // fillets of 18 points each and five more straight points make 80 points.
                    Vector2D currentPoint = new Vector2D(0, 0);
                    hEBProfileGeometry.Contour.Points.Add(currentPoint);

                    Vector2D currentPoint2 = new Vector2D(width, 0);
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    currentPoint2 = new Vector2D(width, tG);
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    // ecke
                    currentPoint2 = new Vector2D(width / 2 + tS / 2 + radius, tG);
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    // The first fillet is centred r above its corner on the flange's inner face.
                    // Example: width 200, tS 9, radius 18 and tG 15 give the corner (122.5, 15)
                    // and the centre (122.5, 33).
                    Vector2D rotPoint = new Vector2D(currentPoint2.X, currentPoint2.Y + radius);

                    int steps = 16;
                    // HEB fillets always sweep a full quarter turn, at 90 / 16 = 5.625 per step,
                    // with no alfa term. At z = 0 the angle is zero, so every fillet's first point
                    // repeats the corner point added just before it.
                    double stepSize = 90d / steps;

                    for (int z = 0; z <= steps; z++)
                    {
                        Vector2D point = new Vector2D(currentPoint2);
                        point.RotateAt(-stepSize * z, rotPoint);
                        hEBProfileGeometry.Contour.Points.Add(point);
                        currentPoint = point;
                    }

                    // ecke
                    currentPoint2 = new Vector2D(width / 2 + tS / 2, height - tG - radius);
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    // The second fillet is centred r to the right of its corner at (width/2 +
                    // tS/2, height - tG - radius). With the example values, the corner is (104.5,
                    // 167) and the centre is (122.5, 167).
                    rotPoint = new Vector2D(currentPoint2.X + radius, currentPoint2.Y);

                    for (int z = 0; z <= steps; z++)
                    {
                        Vector2D point = new Vector2D(currentPoint2);
                        point.RotateAt(-stepSize * z, rotPoint);
                        hEBProfileGeometry.Contour.Points.Add(point);
                        currentPoint = point;
                    }


                    // The Y of this point comes from the last point of the fillet just traced, so
                    // the outline steps straight out to X = width from wherever that arc ended.
                    // Changing the fillet's sweep or direction moves this point as well.
                    currentPoint2 = new Vector2D(width, currentPoint.Y);
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    currentPoint2 = new Vector2D(width, height);
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    currentPoint2 = new Vector2D(0, height);
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    currentPoint2 = new Vector2D(0, height - tG);
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);


                    // ecke
                    currentPoint2 = new Vector2D(width / 2 - tS / 2 - radius, height - tG);
                    // The left half mirrors the right about X = width / 2. This corner sits at
                    // (width/2 - tS/2 - radius, height - tG). With the example values, that is
                    // (77.5, 185).
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    // The third fillet is centred r below its corner. With the example values, the
                    // centre is (77.5, 167).
                    rotPoint = new Vector2D(currentPoint2.X, currentPoint2.Y - radius);

                    for (int z = 0; z <= steps; z++)
                    {
                        Vector2D point = new Vector2D(currentPoint2);
                        point.RotateAt(-stepSize * z, rotPoint);
                        hEBProfileGeometry.Contour.Points.Add(point);
                        currentPoint = point;
                    }

                    // ecke
                    currentPoint2 = new Vector2D(currentPoint.X, tG + radius);
                    // The fourth corner takes its X from where the third fillet ended and sits at
                    // Y = tG + radius. The web's left face is therefore placed by that arc's end
                    // point, not computed again from width and tS.
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    // The fourth fillet is centred r to the left of that corner, mirroring the
                    // first fillet about the web's centre line.
                    rotPoint = new Vector2D(currentPoint2.X - radius, currentPoint2.Y);

                    for (int z = 0; z <= steps; z++)
                    {
                        Vector2D point = new Vector2D(currentPoint2);
                        point.RotateAt(-stepSize * z, rotPoint);
                        hEBProfileGeometry.Contour.Points.Add(point);
                        currentPoint = point;
                    }

                    currentPoint2 = new Vector2D(0, tG);
                    // This closing point is on the left edge at flange height. As with the U
                    // contour, the first point (0, 0) is not repeated at the end.
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    #endregion

                    pssh3d.HEBProfiles.Add(hEBProfileGeometry);
                }

            }



            // HSP draws two centred crossing plates for both DURA and Selvizo.
            if (steelShearhead.Type == ESteelShearHeadType.DURA || steelShearhead.Type == ESteelShearHeadType.Selvizo)
            {
                IPolygon polygon1 = new Polygon();
                IPolygon polygon2 = new Polygon();

                Vector2D currentPoint = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0)
                    + new Vector2D(0, -steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2);

                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm)); ;
                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon1.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon1);

                currentPoint = new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2)
                    + new Vector2D(-steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0);


                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm));
                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon2.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon2);
            }


            // SSH plates are the same three rectangles as in CreateSteelShearHeadGeometry_Old.
            // Example: E 240 centres the two X plates at Y -40 and 40, and the Y plate runs from
            // -120 to 120.
            if (steelShearhead.Type == ESteelShearHeadType.SSH)
            {
                IPolygon polygon1 = new Polygon();
                IPolygon polygon2 = new Polygon();
                IPolygon polygon3 = new Polygon();

                Vector2D currentPoint = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0);
                Vector2D potintPos2 = currentPoint
                    + new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2)
                    + new Vector2D(0, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 3)
                    - new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                polygon1.Points.Add(potintPos2);

                currentPoint = potintPos2 + new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm)); ;
                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon1.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon1);




                potintPos2 = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0)
                    + new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2)
                    + new Vector2D(0, 2 * (steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 3))
                    - new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2);

                polygon2.Points.Add(potintPos2);
                currentPoint = potintPos2 + new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm)); ;
                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon2.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon2);



                currentPoint = new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2)
                    + new Vector2D(-steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0);

                polygon3.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon3.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm));
                polygon3.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon3.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon3);
            }



            // WSP plates match the four-plate grid in CreateSteelShearHeadGeometry_Old. Example: E
            // 180 and D1 8 put the X plates' lower edges at -34 and 26, and the Y plates' left
            // edges at the same X values.
            if (steelShearhead.Type == ESteelShearHeadType.WSP)
            {
                IPolygon polygon1 = new Polygon();
                IPolygon polygon2 = new Polygon();
                IPolygon polygon3 = new Polygon();
                IPolygon polygon4 = new Polygon();

                Vector2D currentPoint = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0);
                Vector2D potintPos2 = currentPoint
                    + new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2)
                    + new Vector2D(0, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 3)
                    - new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                polygon1.Points.Add(potintPos2);

                currentPoint = potintPos2 + new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm)); ;
                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon1.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon1);




                potintPos2 = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0)
                    + new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2)
                    + new Vector2D(0, 2 * (steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 3))
                    - new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2);

                polygon2.Points.Add(potintPos2);
                currentPoint = potintPos2 + new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm)); ;
                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon2.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon2);



                Vector2D potintPos3 = new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                currentPoint = potintPos3
                    + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0)
                    + new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 3, 0)
                    - new Vector2D(steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0);

                polygon3.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon3.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm));
                polygon3.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon3.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon3);

                currentPoint = potintPos3
                    + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0)
                    + new Vector2D(2 * (steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 3), 0)
                    - new Vector2D(steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0);
                polygon4.Points.Add(currentPoint);

                currentPoint = currentPoint + new Vector2D(steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon4.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm)); ;
                polygon4.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon4.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon4);
            }

            return pssh3d;

        }

        /// <summary>
        /// Builds the DURA head from the DURA interface with the same steps as
        /// CreateSteelShearHeadGeometry_HSP: slab offset, UNP or HEB profiles chosen by ProfilType,
        /// then cross plates by Type. The only branch that differs from the HSP builder is the
        /// condition for the two centred plates.
        /// </summary>
        private ISteelShearhead3DGeometry CreateSteelShearHeadGeometry_DURA(ISSHProperties_DURA steelShearhead,
            HDBPosition solritoPos,
            ISteelShearHeadProfileModel profile)
        {
            SteelShearhead3DGeometry pssh3d = new SteelShearhead3DGeometry();

            // As in the HSP builder, Height, Height_HT and the offset read three separate inputs:
            // h_UNP, h_HT and h.
            pssh3d.Height = steelShearhead.h_UNP.get_Value(SellaVia.Measurement.Linear.mm);
            pssh3d.Height_HT = steelShearhead.h_HT.get_Value(SellaVia.Measurement.Linear.mm);

            // Top-hung placement in bottom plates and single foundations is h_slab - h - c. Other
            // slab types use c.
            if (solritoPos.Geometry.Slab.SlabType == SlabTyp.BottomPlate || solritoPos.Geometry.Slab.SlabType == SlabTyp.SingleFoundation)
            {
                pssh3d.OffsetZ = solritoPos.Geometry.Slab.h.get_Value(SellaVia.Measurement.Linear.mm) - steelShearhead.h.get_Value(SellaVia.Measurement.Linear.mm) - solritoPos.StealShearHead[SellaVia.Measurement.Linear.mm];
            }
            else
            {
                pssh3d.OffsetZ = solritoPos.StealShearHead[SellaVia.Measurement.Linear.mm];
            }

            if (steelShearhead.ProfilType.Equals(ESteelShearHeadProfileType.UNP))
            {
                // The cast throws InvalidCastException unless profile is the U model. A DURA head
                // with ProfilType UNP must therefore come with a SteelShearHeadUProfileModel.
                SteelShearHeadUProfileModel profileU = (SteelShearHeadUProfileModel)profile;

                for (int i = 0; i < 4; i++)
                {
                    UProfileGeometry uProfileGeometry = new UProfileGeometry();

                    #region direction

                    if (i == 0)
                    {
                        uProfileGeometry.Direction = new UnitVector2D(1, 0);
                    }

                    if (i == 1)
                    {
                        uProfileGeometry.Direction = new UnitVector2D(0, 1);
                    }

                    if (i == 2)
                    {
                        uProfileGeometry.Direction = new UnitVector2D(-1, 0);
                    }

                    if (i == 3)
                    {
                        uProfileGeometry.Direction = new UnitVector2D(0, -1);
                    }
                    #endregion

                    #region InsertPoint

                    // Example for the DURA U corners: E 220 gives insert points (-110, -110),
                    // (110, -110), (110, 110) and (-110, 110). The first profile heads +X from the
                    // first of these.
                    if (i == 0)
                    {
                        uProfileGeometry.InsertPoint = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                    }

                    if (i == 1)
                    {
                        uProfileGeometry.InsertPoint = new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                    }

                    if (i == 2)
                    {
                        uProfileGeometry.InsertPoint = new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                    }

                    if (i == 3)
                    {
                        uProfileGeometry.InsertPoint = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                    }
                    #endregion

                    uProfileGeometry.Length = steelShearhead.A.get_Value(SellaVia.Measurement.Linear.mm) - profileU.B.get_Value(SellaVia.Measurement.Linear.mm);


                    Vector2D currentPoint = new Vector2D(0, 0);
                    uProfileGeometry.Contour.Points.Add(currentPoint);

                    Vector2D currentPoint2 = new Vector2D(profileU.B.get_Value(SellaVia.Measurement.Linear.mm), 0);
                    Vector2D rotPoint = new Vector2D(profileU.B.get_Value(SellaVia.Measurement.Linear.mm) - profileU.R2.get_Value(SellaVia.Measurement.Linear.mm), 0);

                    int steps = 16;
                    double alfa = profileU.Alfa;
                    // Example: alfa 10 gives a stepSize of 5, so each arc's 17 points lie 5 apart
                    // in angle and cover 80 in all.
                    double stepSize = (90 - alfa) / steps;
                    for (int z = 0; z <= steps; z++)
                    {
                        Vector2D point = new Vector2D(currentPoint2);
                        point.RotateAt(stepSize * z, rotPoint);
                        uProfileGeometry.Contour.Points.Add(point);
                    }

                    /// 2. Radius
                    rotPoint = new Vector2D(profileU.S.get_Value(SellaVia.Measurement.Linear.mm) + profileU.R1.get_Value(SellaVia.Measurement.Linear.mm)
                        , (profileU.H.get_Value(SellaVia.Measurement.Linear.mm) - profileU.H1.get_Value(SellaVia.Measurement.Linear.mm)) / 2);

                    currentPoint2 = new Vector2D(rotPoint.X, rotPoint.Y - profileU.R1.get_Value(SellaVia.Measurement.Linear.mm));
                    for (int z = 0; z <= steps; z++)
                    {
                        Vector2D point = new Vector2D(currentPoint2);
                        point.RotateAt(-(alfa + stepSize * z), rotPoint);
                        uProfileGeometry.Contour.Points.Add(point);
                        currentPoint = point;
                    }

                    /// Mitte
                    rotPoint = new Vector2D(profileU.S.get_Value(SellaVia.Measurement.Linear.mm) + profileU.R1.get_Value(SellaVia.Measurement.Linear.mm)
                        , profileU.H.get_Value(SellaVia.Measurement.Linear.mm) - (profileU.H.get_Value(SellaVia.Measurement.Linear.mm) - profileU.H1.get_Value(SellaVia.Measurement.Linear.mm)) / 2);

                    currentPoint2 = new Vector2D(profileU.S.get_Value(SellaVia.Measurement.Linear.mm), rotPoint.Y);
                    for (int z = 0; z <= steps; z++)
                    {
                        Vector2D point = new Vector2D(currentPoint2);
                        point.RotateAt(-stepSize * z, rotPoint);
                        uProfileGeometry.Contour.Points.Add(point);
                        currentPoint = point;
                    }

                    currentPoint2 = new Vector2D(profileU.B.get_Value(SellaVia.Measurement.Linear.mm), profileU.H.get_Value(SellaVia.Measurement.Linear.mm));
                    rotPoint = new Vector2D(profileU.B.get_Value(SellaVia.Measurement.Linear.mm) - profileU.R2.get_Value(SellaVia.Measurement.Linear.mm), profileU.H.get_Value(SellaVia.Measurement.Linear.mm));

                    for (int z = 0; z <= steps; z++)
                    {
                        Vector2D point = new Vector2D(currentPoint2);
                        point.RotateAt(-(90 - alfa) + (stepSize * z), rotPoint);
                        uProfileGeometry.Contour.Points.Add(point);
                    }

                    currentPoint = new Vector2D(0, profileU.H.get_Value(SellaVia.Measurement.Linear.mm));
                    uProfileGeometry.Contour.Points.Add(currentPoint);

                    pssh3d.UProfiles.Add(uProfileGeometry);
                }

            }

            if (steelShearhead.ProfilType.Equals(ESteelShearHeadProfileType.HEB))
            {
                // Throws InvalidCastException unless profile is the HEB model.
                SteelShearHeadHEBProfileModel profileHEB = (SteelShearHeadHEBProfileModel)profile;

                for (int i = 0; i < 4; i++)
                {
                    HEBProfileGeometry hEBProfileGeometry = new HEBProfileGeometry();
                    hEBProfileGeometry.ProfileValues = new HEBProfileValues()
                    {
                        Height = profileHEB.H.get_Value(SellaVia.Measurement.Linear.mm),
                        Width = profileHEB.B.get_Value(SellaVia.Measurement.Linear.mm),
                        Tg = profileHEB.TG.get_Value(SellaVia.Measurement.Linear.mm),
                        Ts = profileHEB.TS.get_Value(SellaVia.Measurement.Linear.mm),
                        Radius = profileHEB.R.get_Value(SellaVia.Measurement.Linear.mm)
                    };

                    #region direction
                    if (i == 0)
                    {
                        hEBProfileGeometry.Direction = new UnitVector2D(1, 0);
                    }

                    if (i == 1)
                    {
                        hEBProfileGeometry.Direction = new UnitVector2D(0, 1);
                    }

                    if (i == 2)
                    {
                        hEBProfileGeometry.Direction = new UnitVector2D(-1, 0);
                    }

                    if (i == 3)
                    {
                        hEBProfileGeometry.Direction = new UnitVector2D(0, -1);
                    }
                    #endregion

                    double height = profileHEB.H.get_Value(SellaVia.Measurement.Linear.mm);
                    double width = profileHEB.B.get_Value(SellaVia.Measurement.Linear.mm);
                    double radius = profileHEB.R.get_Value(SellaVia.Measurement.Linear.mm);
                    double tG = profileHEB.TG.get_Value(SellaVia.Measurement.Linear.mm);
                    double tS = profileHEB.TS.get_Value(SellaVia.Measurement.Linear.mm);


                    #region InsertPoint

                    // Both A and b_UNP come from the DURA properties, not from the profile model,
                    // even in this HEB branch. Example: A 360 and b_UNP 55 give a dist of 250 and
                    // corners at plus or minus 125 on both axes.
                    double dist = steelShearhead.A.get_Value(SellaVia.Measurement.Linear.mm) - 2 * steelShearhead.b_UNP.get_Value(SellaVia.Measurement.Linear.mm);

                    if (i == 0)
                    {
                        hEBProfileGeometry.InsertPoint = new Vector2D(-dist / 2, -dist / 2);
                    }

                    if (i == 1)
                    {
                        hEBProfileGeometry.InsertPoint = new Vector2D(dist / 2, -dist / 2);
                    }

                    if (i == 2)
                    {
                        hEBProfileGeometry.InsertPoint = new Vector2D(dist / 2, dist / 2);
                    }

                    if (i == 3)
                    {
                        hEBProfileGeometry.InsertPoint = new Vector2D(-dist / 2, dist / 2);
                    }
                    #endregion

                    // Example: A 360 and a section width of 160 give a length of 200 for each of
                    // the four profiles.
                    hEBProfileGeometry.Length = steelShearhead.A.get_Value(SellaVia.Measurement.Linear.mm) - width;

                    #region profile contour

                    Vector2D currentPoint = new Vector2D(0, 0);
                    hEBProfileGeometry.Contour.Points.Add(currentPoint);

                    Vector2D currentPoint2 = new Vector2D(width, 0);
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    currentPoint2 = new Vector2D(width, tG);
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    // ecke
                    currentPoint2 = new Vector2D(width / 2 + tS / 2 + radius, tG);
                    // Example with width 160, tS 8, radius 15 and tG 13: this corner is (99, 13),
                    // and the fillet centre lies 15 above it, at (99, 28).
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    Vector2D rotPoint = new Vector2D(currentPoint2.X, currentPoint2.Y + radius);

                    int steps = 16;
                    double stepSize = 90d / steps;

                    for (int z = 0; z <= steps; z++)
                    {
                        Vector2D point = new Vector2D(currentPoint2);
                        point.RotateAt(-stepSize * z, rotPoint);
                        hEBProfileGeometry.Contour.Points.Add(point);
                        currentPoint = point;
                    }

                    // ecke
                    currentPoint2 = new Vector2D(width / 2 + tS / 2, height - tG - radius);
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    rotPoint = new Vector2D(currentPoint2.X + radius, currentPoint2.Y);

                    for (int z = 0; z <= steps; z++)
                    {
                        Vector2D point = new Vector2D(currentPoint2);
                        point.RotateAt(-stepSize * z, rotPoint);
                        hEBProfileGeometry.Contour.Points.Add(point);
                        currentPoint = point;
                    }


                    // As in the HSP builder, this point takes its Y from where the second fillet
                    // ended, then steps out to X = width.
                    currentPoint2 = new Vector2D(width, currentPoint.Y);
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    currentPoint2 = new Vector2D(width, height);
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    currentPoint2 = new Vector2D(0, height);
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    currentPoint2 = new Vector2D(0, height - tG);
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);


                    // ecke
                    currentPoint2 = new Vector2D(width / 2 - tS / 2 - radius, height - tG);
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    rotPoint = new Vector2D(currentPoint2.X, currentPoint2.Y - radius);

                    for (int z = 0; z <= steps; z++)
                    {
                        Vector2D point = new Vector2D(currentPoint2);
                        point.RotateAt(-stepSize * z, rotPoint);
                        hEBProfileGeometry.Contour.Points.Add(point);
                        currentPoint = point;
                    }

                    // ecke
                    currentPoint2 = new Vector2D(currentPoint.X, tG + radius);
                    // As in the HSP builder, the X of this corner comes from the end of the third
                    // fillet, so the web's left face follows that arc.
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    rotPoint = new Vector2D(currentPoint2.X - radius, currentPoint2.Y);

                    for (int z = 0; z <= steps; z++)
                    {
                        Vector2D point = new Vector2D(currentPoint2);
                        point.RotateAt(-stepSize * z, rotPoint);
                        hEBProfileGeometry.Contour.Points.Add(point);
                        currentPoint = point;
                    }

                    currentPoint2 = new Vector2D(0, tG);
                    hEBProfileGeometry.Contour.Points.Add(currentPoint2);

                    #endregion

                    pssh3d.HEBProfiles.Add(hEBProfileGeometry);
                }

            }



            // DURA, Selvizo and SbD_Typ_1 all get the two centred crossing plates here.
            if (steelShearhead.Type == ESteelShearHeadType.DURA || steelShearhead.Type == ESteelShearHeadType.Selvizo || steelShearhead.Type == ESteelShearHeadType.SbD_Typ_1)
            {
                IPolygon polygon1 = new Polygon();
                IPolygon polygon2 = new Polygon();

                Vector2D currentPoint = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0)
                    + new Vector2D(0, -steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2);

                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm)); ;
                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon1.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon1);

                currentPoint = new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2)
                    + new Vector2D(-steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0);


                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm));
                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon2.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon2);
            }


            // SSH plates are the same three rectangles as in the other builders. Example: E 360
            // and D1 12 put the X plates' lower edges at -66 and 54, and the Y plate spans X -6 to
            // 6.
            if (steelShearhead.Type == ESteelShearHeadType.SSH)
            {
                IPolygon polygon1 = new Polygon();
                IPolygon polygon2 = new Polygon();
                IPolygon polygon3 = new Polygon();

                Vector2D currentPoint = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0);
                Vector2D potintPos2 = currentPoint
                    + new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2)
                    + new Vector2D(0, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 3)
                    - new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                polygon1.Points.Add(potintPos2);

                currentPoint = potintPos2 + new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm)); ;
                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon1.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon1);




                potintPos2 = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0)
                    + new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2)
                    + new Vector2D(0, 2 * (steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 3))
                    - new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2);

                polygon2.Points.Add(potintPos2);
                currentPoint = potintPos2 + new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm)); ;
                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon2.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon2);



                currentPoint = new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2)
                    + new Vector2D(-steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0);

                polygon3.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon3.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm));
                polygon3.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon3.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon3);
            }



            // WSP plates are the same four-plate grid as in the other builders. Example: E 120
            // centres the X plates at Y -20 and 20 and the Y plates at X -20 and 20.
            if (steelShearhead.Type == ESteelShearHeadType.WSP)
            {
                IPolygon polygon1 = new Polygon();
                IPolygon polygon2 = new Polygon();
                IPolygon polygon3 = new Polygon();
                IPolygon polygon4 = new Polygon();

                Vector2D currentPoint = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0);
                Vector2D potintPos2 = currentPoint
                    + new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2)
                    + new Vector2D(0, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 3)
                    - new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                polygon1.Points.Add(potintPos2);

                currentPoint = potintPos2 + new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm)); ;
                polygon1.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon1.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon1);




                potintPos2 = new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0)
                    + new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2)
                    + new Vector2D(0, 2 * (steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 3))
                    - new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2);

                polygon2.Points.Add(potintPos2);
                currentPoint = potintPos2 + new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm)); ;
                polygon2.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon2.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon2);



                Vector2D potintPos3 = new Vector2D(0, -steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2);
                currentPoint = potintPos3
                    + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0)
                    + new Vector2D(steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 3, 0)
                    - new Vector2D(steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0);

                polygon3.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon3.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm));
                polygon3.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon3.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon3);

                currentPoint = potintPos3
                    + new Vector2D(-steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0)
                    + new Vector2D(2 * (steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm) / 3), 0)
                    - new Vector2D(steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm) / 2, 0);
                polygon4.Points.Add(currentPoint);

                currentPoint = currentPoint + new Vector2D(steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon4.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(0, steelShearhead.E.get_Value(SellaVia.Measurement.Linear.mm)); ;
                polygon4.Points.Add(currentPoint);
                currentPoint = currentPoint + new Vector2D(-steelShearhead.D1.get_Value(SellaVia.Measurement.Linear.mm), 0);
                polygon4.Points.Add(currentPoint);

                pssh3d.CrossProfiles.Add(polygon4);
            }

            // The object is returned whether or not any profile or plate branch matched. An
            // unknown ProfilType and Type leave only Height, Height_HT and OffsetZ filled.
            return pssh3d;

        }
    }
}
