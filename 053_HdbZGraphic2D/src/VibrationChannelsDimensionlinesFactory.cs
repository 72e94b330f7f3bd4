/*
 * Builds dimension lines for a viewport drawing from the motion corridors of an arrangement's
 * elements, with a different layout for each unit case of the position. The entry method switches
 * on the position's unit case and hands the same four arguments to one of six case methods. Each
 * case method walks the rings, builds a padded bounding box from that ring's corridors, scales it
 * down by ten and adds two dimension lines to one picture: one spanning the box's width and one
 * spanning its height. Cases 2, 3 and 6 also trim the padding on one side and move or shorten the
 * lines, based on the column's edge flags and its e or c angle.
 */
using System;
using System.Linq;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Measurement;
using SellaVia.ViewGraphic;

namespace HdbZ.Graphic2D {
    internal static class VibrationChannelsDimensionlinesFactory {

        /// <summary>
        /// Returns a new picture owned by the given viewport. The offset is added in corridor
        /// coordinates, before the scaling by ten inside each case method.
        /// </summary>
        public static vp_PartPicture CreateDimensionlines( HDBPosition position , vp_Viewport viewport , Contracts.IHDBZArrangement arrangement , double offset ) {

            switch ( (EUnitCase)position.Common.UnitCase ) {
                case EUnitCase.Typ_1:
                    return CreateDimensionlines_Case1( position , viewport , arrangement , offset );
                case EUnitCase.Typ_2:
                    return CreateDimensionlines_Case2( position , viewport , arrangement , offset );
                case EUnitCase.Typ_3:
                    return CreateDimensionlines_Case3( position , viewport , arrangement , offset );
                case EUnitCase.Typ_5:
                    return CreateDimensionlines_Case5( position , viewport , arrangement , offset );
                case EUnitCase.Typ_6:
                    return CreateDimensionlines_Case6( position , viewport , arrangement , offset );
                case EUnitCase.Typ_10:
                    return CreateDimensionlines_Case10( position , viewport , arrangement , offset );

            }

            // Any unit case not matched above, including a value outside the enum, gets an empty
            // picture with no lines.
            var dimensionlines = new vp_PartPicture( viewport );
            

            return dimensionlines;
        }

        /// <summary>
        /// Draws a width line and a height line for each ring, using translate corridors only. A
        /// ring whose corridors are all rotate corridors adds nothing here.
        /// </summary>
        static vp_PartPicture CreateDimensionlines_Case1( HDBPosition position , vp_Viewport viewport , Contracts.IHDBZArrangement arrangement , double offset ) {

            var dimensionlines = new vp_PartPicture( viewport );

            // Rings are visited from 1 up to the largest ring number, so elements with ring 0 or a
            // negative ring are never drawn. Ring numbers with no element are skipped.
            var ringMax = arrangement.Elements.Max( n => n.RingNumber );
            for ( int i = 1; i <= ringMax; i++ ) {

                // Only the first element with a given ring number counts; any later element in the
                // same ring is ignored.
                var node = arrangement.Elements.Where( n => n.RingNumber == i ).FirstOrDefault();
                if ( node == null ) {
                    continue;
                }

                var corridors = node.MotionCorridors;
                if ( corridors?.CorridorList == null || corridors == null || corridors.CorridorList.Count <= 0 ) {
                    continue;
                }

                // Where is lazy, so Count() and each Min and Max below walk the filtered list
                // again.
                var translateCorridors = corridors.CorridorList.Where( n => n is ITranslateCorridor );
                if ( translateCorridors.Count() == 0 ) {
                    continue;
                }

                var p1 = new SellaVia.Math.Vector2D();
                var p2 = new SellaVia.Math.Vector2D();

                // The box covers both the start and end point of every translate corridor, padded
                // by offset on all sides. Example: corridors (0,0)→(100,0) and (20,-30)→(20,50)
                // with offset 10 give p1 = (-10,-40) and p2 = (110,60).
                p1.X = translateCorridors.Min( n => Math.Min( n.StartVec.X , n.EndVec.X ) ) - offset;
                p1.Y = translateCorridors.Min( n => Math.Min( n.StartVec.Y , n.EndVec.Y ) ) - offset;

                p2.X = translateCorridors.Max( n => Math.Max( n.StartVec.X , n.EndVec.X ) ) + offset;
                p2.Y = translateCorridors.Max( n => Math.Max( n.StartVec.Y , n.EndVec.Y ) ) + offset;

                // Scales both corners by a factor of ten. The example above becomes p1 = (-1,-4)
                // and p2 = (11,6).
                p1 /= 10;
                p2 /= 10;

                vp_Dimensional_Line dimensionline = new vp_Dimensional_Line( ref viewport );
                dimensionlines.Add( dimensionline );
                // Width line along the lower Y bound, from min X to max X; in the example it spans
                // 12.
                dimensionline.SetValue( p1.X , p1.Y , p2.X , p1.Y , string.Empty );

                dimensionline = new vp_Dimensional_Line( ref viewport );
                dimensionlines.Add( dimensionline );
                // Height line at max X, from the lower to the upper Y bound; in the example it
                // spans 10.
                dimensionline.SetValue( p2.X , p1.Y , p2.X , p2.Y , string.Empty );

            }

            return dimensionlines;
        }

        /// <summary>
        /// Same box as case 1, but the padding is removed on the column's up or down edge, and the
        /// height line's side and length depend on the e angle.
        /// </summary>
        static vp_PartPicture CreateDimensionlines_Case2( HDBPosition position , vp_Viewport viewport , Contracts.IHDBZArrangement arrangement , double offset ) {
            
            vp_PartPicture dimensionlines = new vp_PartPicture( viewport );

            var ringMax = arrangement.Elements.Max( n => n.RingNumber );
            for ( int i = 1; i <= ringMax; i++ ) {

                var node = arrangement.Elements.Where( n => n.RingNumber == i ).FirstOrDefault();
                if ( node == null ) {
                    continue;
                }

                var corridors = node.MotionCorridors;
                if ( corridors?.CorridorList == null || corridors == null || corridors.CorridorList.Count <= 0 ) {
                    continue;
                }

                var translateCorridors = corridors.CorridorList.Where( n => n is ITranslateCorridor );
                if ( translateCorridors.Count() == 0 ) {
                    continue;
                }

                var p1 = new SellaVia.Math.Vector2D();
                var p2 = new SellaVia.Math.Vector2D();

                p1.X = translateCorridors.Min( n => Math.Min( n.StartVec.X , n.EndVec.X ) ) - offset;
                p1.Y = translateCorridors.Min( n => Math.Min( n.StartVec.Y , n.EndVec.Y ) ) - offset;

                p2.X = translateCorridors.Max( n => Math.Max( n.StartVec.X , n.EndVec.X ) ) + offset;
                p2.Y = translateCorridors.Max( n => Math.Max( n.StartVec.Y , n.EndVec.Y ) ) + offset;

                // On an up edge the upper bound goes back to the corridors' max Y; otherwise the
                // lower bound goes back to their min Y. Example: max Y 50 with offset 10 gives 60,
                // then 50 again on an up edge.
                if ( position.Geometry.Column.IsEdgeUp ) {
                    p2.Y -= offset;
                }
                else {
                    p1.Y += offset;
                }

                p1 /= 10;
                p2 /= 10;

                vp_Dimensional_Line dimensionline = new vp_Dimensional_Line( ref viewport );
                dimensionlines.Add( dimensionline );
                // On a down edge the width line sits on the upper Y bound and runs from max X to
                // min X. Otherwise it sits on the lower bound and runs left to right.
                if ( position.Geometry.Column.IsEdgeDown ) {
                    dimensionline.SetValue( p2.X , p2.Y , p1.X , p2.Y , string.Empty );
                }
                else {
                    dimensionline.SetValue( p1.X , p1.Y , p2.X , p1.Y , string.Empty );
                }

                dimensionline = new vp_Dimensional_Line( ref viewport );
                dimensionlines.Add( dimensionline );

                // The shortening is |tan(e angle) × offset|, divided by ten to match the scaled
                // points. Example: e = 45° and offset 10 give 1; e = 0 gives 0.
                double offset_adjust = Math.Abs( Math.Tan( position.Geometry.Column.get_e_Angle(Degree.RAD) ) * offset ) / 10;

                // Because && binds tighter than ||, this reads (e ≥ 0 and up edge) or (e ≤ 0 and
                // down edge). Then the height line goes at max X from bottom to top; otherwise at
                // min X from top to bottom. On an up edge the upper end is lowered by
                // offset_adjust, and on a down edge the lower end is raised by it.
                if ( position.Geometry.Column.get_e_Angle(Degree.DEG) >= 0 && position.Geometry.Column.IsEdgeUp || position.Geometry.Column.get_e_Angle(Degree.DEG) <= 0 && position.Geometry.Column.IsEdgeDown ) {
                    dimensionline.SetValue( p2.X , p1.Y + ( position.Geometry.Column.IsEdgeDown ? offset_adjust : 0 ) , p2.X , p2.Y + ( position.Geometry.Column.IsEdgeUp ? -offset_adjust : 0 ) , string.Empty );
                }
                else {
                    dimensionline.SetValue( p1.X , p2.Y + ( position.Geometry.Column.IsEdgeUp ? -offset_adjust : 0 ) , p1.X , p1.Y + ( position.Geometry.Column.IsEdgeDown ? offset_adjust : 0 ) , string.Empty );
                }

            }

            return dimensionlines;
        }

        /// <summary>
        /// Mirrors case 2 for the left and right edges and the c angle. The padding trim, the
        /// shortening and the choice of side move from Y to X.
        /// </summary>
        static vp_PartPicture CreateDimensionlines_Case3( HDBPosition position , vp_Viewport viewport , Contracts.IHDBZArrangement arrangement , double offset ) {
            
            vp_PartPicture dimensionlines = new vp_PartPicture( viewport );

            var ringMax = arrangement.Elements.Max( n => n.RingNumber );
            for ( int i = 1; i <= ringMax; i++ ) {

                var node = arrangement.Elements.Where( n => n.RingNumber == i ).FirstOrDefault();
                if ( node == null ) {
                    continue;
                }

                var corridors = node.MotionCorridors;
                if ( corridors?.CorridorList == null || corridors == null || corridors.CorridorList.Count <= 0 ) {
                    continue;
                }

                var translateCorridors = corridors.CorridorList.Where( n => n is ITranslateCorridor );
                if ( translateCorridors.Count() == 0 ) {
                    continue;
                }

                var p1 = new SellaVia.Math.Vector2D();
                var p2 = new SellaVia.Math.Vector2D();

                p1.X = translateCorridors.Min( n => Math.Min( n.StartVec.X , n.EndVec.X ) ) - offset;
                p1.Y = translateCorridors.Min( n => Math.Min( n.StartVec.Y , n.EndVec.Y ) ) - offset;

                p2.X = translateCorridors.Max( n => Math.Max( n.StartVec.X , n.EndVec.X ) ) + offset;
                p2.Y = translateCorridors.Max( n => Math.Max( n.StartVec.Y , n.EndVec.Y ) ) + offset;

                // On a left edge min X goes back to the unpadded corridor value; otherwise max X
                // does.
                if ( position.Geometry.Column.IsEdgeLeft ) {
                    p1.X += offset;
                }
                else {
                    p2.X -= offset;
                }

                p1 /= 10;
                p2 /= 10;

                vp_Dimensional_Line dimensionline = new vp_Dimensional_Line( ref viewport );
                dimensionlines.Add( dimensionline );

                // Same formula as in case 2, using the c angle instead of the e angle.
                double offset_adjust = Math.Abs( Math.Tan( position.Geometry.Column.get_c_Angle(Degree.RAD) ) * offset ) / 10;

                // When (c ≥ 0 and right edge) or (c ≤ 0 and left edge), the width line runs along
                // the lower Y bound from left to right; otherwise along the upper bound from right
                // to left. On a left edge the left end is moved right by offset_adjust, and on a
                // right edge the right end is moved left.
                if ( position.Geometry.Column.get_c_Angle(Degree.DEG) >= 0 && position.Geometry.Column.IsEdgeRight || position.Geometry.Column.get_c_Angle(Degree.DEG) <= 0 && position.Geometry.Column.IsEdgeLeft ) {
                    dimensionline.SetValue( p1.X + ( position.Geometry.Column.IsEdgeLeft ? offset_adjust : 0 ) , p1.Y , p2.X + ( position.Geometry.Column.IsEdgeRight ? -offset_adjust : 0 ) , p1.Y , string.Empty );
                }
                else {
                    dimensionline.SetValue( p2.X + ( position.Geometry.Column.IsEdgeRight ? -offset_adjust : 0 ) , p2.Y , p1.X + ( position.Geometry.Column.IsEdgeLeft ? offset_adjust : 0 ) , p2.Y , string.Empty );
                }

                dimensionline = new vp_Dimensional_Line( ref viewport );
                dimensionlines.Add( dimensionline );
                // On a left edge the height line is at max X, drawn bottom to top; otherwise it is
                // at min X, drawn top to bottom.
                if ( position.Geometry.Column.IsEdgeLeft ) {
                    dimensionline.SetValue( p2.X , p1.Y , p2.X , p2.Y , string.Empty );
                }
                else {
                    dimensionline.SetValue( p1.X , p2.Y , p1.X , p1.Y , string.Empty );
                }

            }

            return dimensionlines;
        }

        /// <summary>
        /// Like case 1, but a ring with no translate corridors falls back to its rotate corridors.
        /// A ring with neither kind is skipped.
        /// </summary>
        static vp_PartPicture CreateDimensionlines_Case5( HDBPosition position , vp_Viewport viewport , Contracts.IHDBZArrangement arrangement , double offset ) {
            
            vp_PartPicture dimensionlines = new vp_PartPicture( viewport );

            var ringMax = arrangement.Elements.Max( n => n.RingNumber );
            for ( int i = 1; i <= ringMax; i++ ) {

                var node = arrangement.Elements.Where( n => n.RingNumber == i ).FirstOrDefault();
                if ( node == null ) {
                    continue;
                }

                var corridors = node.MotionCorridors;
                if ( corridors?.CorridorList == null || corridors == null || corridors.CorridorList.Count <= 0 ) {
                    continue;
                }

                var p1 = new SellaVia.Math.Vector2D();
                var p2 = new SellaVia.Math.Vector2D();

                var translateCorridors = corridors.CorridorList.Where( n => n is ITranslateCorridor );
                if ( translateCorridors.Count() > 0 ) {

                    p1.X = translateCorridors.Min( n => Math.Min( n.StartVec.X , n.EndVec.X ) ) - offset;
                    p1.Y = translateCorridors.Min( n => Math.Min( n.StartVec.Y , n.EndVec.Y ) ) - offset;

                    p2.X = translateCorridors.Max( n => Math.Max( n.StartVec.X , n.EndVec.X ) ) + offset;
                    p2.Y = translateCorridors.Max( n => Math.Max( n.StartVec.Y , n.EndVec.Y ) ) + offset;

                }
                else {

                    // Reached only when the ring has no translate corridors at all. Translate
                    // corridors take priority whenever any exist.
                    var rotateCorridors = corridors.CorridorList.Where( n => n is IRotateCorridor );
                    if ( rotateCorridors.Count() == 0 ) {
                        continue;
                    }
                    // Only the largest radius is used, so the box is a square centred on the
                    // origin whatever the corridors' own positions. Example: radius 25 and offset
                    // 10 give (-35,-35) to (35,35), or (-3.5,-3.5) to (3.5,3.5) after scaling.
                    var radius = rotateCorridors.OfType<IRotateCorridor>().Max( n => n.Radius );

                    p1.X = -radius - offset;
                    p1.Y = -radius - offset;

                    p2.X = radius + offset;
                    p2.Y = radius + offset;

                }

                p1 /= 10;
                p2 /= 10;

                vp_Dimensional_Line dimensionline = new vp_Dimensional_Line( ref viewport );
                dimensionlines.Add( dimensionline );
                dimensionline.SetValue( p1.X , p1.Y , p2.X , p1.Y , string.Empty );

                dimensionline = new vp_Dimensional_Line( ref viewport );
                dimensionlines.Add( dimensionline );
                dimensionline.SetValue( p2.X , p1.Y , p2.X , p2.Y , string.Empty );

            }

            return dimensionlines;
        }

        /// <summary>
        /// Combines case 5's choice of corridors with case 2's edge and angle handling. When a ring
        /// has both kinds of corridor, the largest radius also widens the box on one Y side.
        /// </summary>
        static vp_PartPicture CreateDimensionlines_Case6( HDBPosition position , vp_Viewport viewport , Contracts.IHDBZArrangement arrangement , double offset ) {
            
            vp_PartPicture dimensionlines = new vp_PartPicture( viewport );

            var ringMax = arrangement.Elements.Max( n => n.RingNumber );
            for ( int i = 1; i <= ringMax; i++ ) {

                var node = arrangement.Elements.Where( n => n.RingNumber == i ).FirstOrDefault();
                if ( node == null ) {
                    continue;
                }

                var corridors = node.MotionCorridors;
                if ( corridors?.CorridorList == null || corridors == null || corridors.CorridorList.Count <= 0 ) {
                    continue;
                }

                var translateCorridors = corridors.CorridorList.Where( n => n is ITranslateCorridor );
                var rotateCorridors = corridors.CorridorList.Where( n => n is IRotateCorridor );

                // A ring is skipped only when it has neither kind of corridor.
                if ( translateCorridors.Count() == 0 && rotateCorridors.Count() == 0 ) {
                    continue;
                }

                var p1 = new SellaVia.Math.Vector2D();
                var p2 = new SellaVia.Math.Vector2D();

                // If translate corridors exist, their padded box is used. Otherwise the padded
                // square around the origin from the largest radius is used.
                if ( translateCorridors.Count() > 0 ) {
                    p1.X = translateCorridors.Min( n => Math.Min( n.StartVec.X , n.EndVec.X ) ) - offset;
                    p1.Y = translateCorridors.Min( n => Math.Min( n.StartVec.Y , n.EndVec.Y ) ) - offset;

                    p2.X = translateCorridors.Max( n => Math.Max( n.StartVec.X , n.EndVec.X ) ) + offset;
                    p2.Y = translateCorridors.Max( n => Math.Max( n.StartVec.Y , n.EndVec.Y ) ) + offset;
                }
                else {
                    var radius = rotateCorridors.OfType<IRotateCorridor>().Max( n => n.Radius );

                    p1.X = -radius - offset;
                    p1.Y = -radius - offset;

                    p2.X = radius + offset;
                    p2.Y = radius + offset;
                }

                // With both kinds present, an up edge extends the lower Y bound by the radius;
                // otherwise the upper bound is extended.
                if ( translateCorridors.Count() > 0 && rotateCorridors.Count() > 0 ) {
                    var radius = rotateCorridors.OfType<IRotateCorridor>().Max( n => n.Radius );
                    if ( position.Geometry.Column.IsEdgeUp ) {
                        p1.Y -= radius;
                    }
                    else {
                        p2.Y += radius;
                    }
                }

                // The padding trim comes after the radius extension and works on the opposite
                // side. Example: Y range 0..50, radius 20, offset 10, up edge: p1.Y = -10 - 20 =
                // -30 and p2.Y = 60 - 10 = 50.
                if ( position.Geometry.Column.IsEdgeUp ) {
                    p2.Y -= offset;
                }
                else {
                    p1.Y += offset;
                }

                p1 /= 10;
                p2 /= 10;

                vp_Dimensional_Line dimensionline = new vp_Dimensional_Line( ref viewport );
                dimensionlines.Add( dimensionline );
                // Width line placement follows case 2: the upper bound drawn right to left on a
                // down edge, otherwise the lower bound drawn left to right.
                if ( position.Geometry.Column.IsEdgeDown ) {
                    dimensionline.SetValue( p2.X , p2.Y , p1.X , p2.Y , string.Empty );
                }
                else {
                    dimensionline.SetValue( p1.X , p1.Y , p2.X , p1.Y , string.Empty );
                }

                dimensionline = new vp_Dimensional_Line( ref viewport );
                dimensionlines.Add( dimensionline );

                // Same e angle shortening as case 2, scaled by ten.
                double offset_adjust = Math.Abs( Math.Tan( position.Geometry.Column.get_e_Angle(Degree.RAD) ) * offset ) / 10;

                // Same side choice and end shortening as in case 2.
                if ( position.Geometry.Column.get_e_Angle(Degree.DEG) >= 0 && position.Geometry.Column.IsEdgeUp || position.Geometry.Column.get_e_Angle(Degree.DEG) <= 0 && position.Geometry.Column.IsEdgeDown ) {
                    dimensionline.SetValue( p2.X , p1.Y + ( position.Geometry.Column.IsEdgeDown ? offset_adjust : 0 ) , p2.X , p2.Y + ( position.Geometry.Column.IsEdgeUp ? -offset_adjust : 0 ) , string.Empty );
                }
                else {
                    dimensionline.SetValue( p1.X , p2.Y + ( position.Geometry.Column.IsEdgeUp ? -offset_adjust : 0 ) , p1.X , p1.Y + ( position.Geometry.Column.IsEdgeDown ? offset_adjust : 0 ) , string.Empty );
                }

            }

            return dimensionlines;
        }

        /// <summary>
        /// Chooses the box like case 6, but with both corridor kinds it widens the box on both
        /// sides of one axis. It then draws the same two lines as case 1, without edge or angle
        /// changes.
        /// </summary>
        static vp_PartPicture CreateDimensionlines_Case10( HDBPosition position , vp_Viewport viewport , Contracts.IHDBZArrangement arrangement , double offset ) {

            vp_PartPicture dimensionlines = new vp_PartPicture( viewport );

            var ringMax = arrangement.Elements.Max( n => n.RingNumber );
            for ( int i = 1; i <= ringMax; i++ ) {

                var node = arrangement.Elements.Where( n => n.RingNumber == i ).FirstOrDefault();
                if ( node == null ) {
                    continue;
                }

                var corridors = node.MotionCorridors;
                if ( corridors?.CorridorList == null || corridors == null || corridors.CorridorList.Count <= 0 ) {
                    continue;
                }

                var p1 = new SellaVia.Math.Vector2D();
                var p2 = new SellaVia.Math.Vector2D();

                var translateCorridors = corridors.CorridorList.Where( n => n is ITranslateCorridor );
                var rotateCorridors = corridors.CorridorList.Where( n => n is IRotateCorridor );

                // Rings with neither corridor kind fall through and add no lines.
                if ( translateCorridors.Count() != 0 || rotateCorridors.Count() != 0 ) {

                    // Rotate corridors only: a padded square around the origin from the largest
                    // radius.
                    if ( translateCorridors.Count() == 0 && rotateCorridors.Count() > 0 ) {
                        var radius = rotateCorridors.OfType<IRotateCorridor>().Max( n => n.Radius );

                        p1.X = -radius - offset;
                        p1.Y = -radius - offset;

                        p2.X = radius + offset;
                        p2.Y = radius + offset;
                    }
                    else if ( translateCorridors.Count() > 0 && rotateCorridors.Count() == 0 ) {
                        p1.X = translateCorridors.Min( n => Math.Min( n.StartVec.X , n.EndVec.X ) ) - offset;
                        p1.Y = translateCorridors.Min( n => Math.Min( n.StartVec.Y , n.EndVec.Y ) ) - offset;

                        p2.X = translateCorridors.Max( n => Math.Max( n.StartVec.X , n.EndVec.X ) ) + offset;
                        p2.Y = translateCorridors.Max( n => Math.Max( n.StartVec.Y , n.EndVec.Y ) ) + offset;
                    }
                    else {
                        p1.X = translateCorridors.Min( n => Math.Min( n.StartVec.X , n.EndVec.X ) ) - offset;
                        p1.Y = translateCorridors.Min( n => Math.Min( n.StartVec.Y , n.EndVec.Y ) ) - offset;

                        p2.X = translateCorridors.Max( n => Math.Max( n.StartVec.X , n.EndVec.X ) ) + offset;
                        p2.Y = translateCorridors.Max( n => Math.Max( n.StartVec.Y , n.EndVec.Y ) ) + offset;

                        var radius = rotateCorridors.OfType<IRotateCorridor>().Max( n => n.Radius );

                        // With both kinds present, the radius is added to both ends of X when the
                        // column's a value in mm is greater than what the Column indexer returns
                        // for Linear.mm; otherwise it is added to both ends of Y. Example: X range
                        // 0..100, radius 20, offset 10 gives -30 to 130.
                        if ( position.Geometry.Column.get_a(Linear.mm) > position.Geometry.Column[Linear.mm] ) {
                            p1.X -= radius;
                            p2.X += radius;
                        }
                        else {
                            p1.Y -= radius;
                            p2.Y += radius;
                        }

                    }

                    // Scaling by ten happens only inside the branch, so skipped rings never touch
                    // p1 or p2.
                    p1 /= 10;
                    p2 /= 10;

                    vp_Dimensional_Line dimensionline = new vp_Dimensional_Line( ref viewport );
                    dimensionlines.Add( dimensionline );
                    // Width line along the lower Y bound, from min X to max X.
                    dimensionline.SetValue( p1.X , p1.Y , p2.X , p1.Y , string.Empty );

                    dimensionline = new vp_Dimensional_Line( ref viewport );
                    dimensionlines.Add( dimensionline );
                    // Height line at max X, from the lower to the upper Y bound.
                    dimensionline.SetValue( p2.X , p1.Y , p2.X , p2.Y , string.Empty );

                }

            }

            // The picture is empty if no ring had any corridors of either kind.
            return dimensionlines;
        }

    }

}
