/*
 * Defines the common base for perimeter strategies. Each derived strategy builds a perimeter from
 * a model and the distance ls. A strategy can use TrimPerimeterOnEdge to clip its sections against
 * a line given by a start point and a direction.
 */
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;

namespace SOLRITO.Perimeter.Calculation
{
    internal abstract class PerimeterStrategy_Base
    {
        public abstract IPerimeter CreatePerimeter(IPerimeterModel model,double ls);

        public PerimeterStrategy_Base()
        {
        }

        /// <summary>
        /// Builds a new Perimeter and leaves the input unchanged. Sections the trim does not touch
        /// are added as the same instances, not as copies.
        /// </summary>
        protected Perimeter TrimPerimeterOnEdge(IPerimeter perimeter, Vector2D trimLineStartVector, Vector2D trimLineDirection)
        {
            Perimeter list = new Perimeter();

            foreach (ISection section in perimeter.Sections)
            {
                if (section is IArcSection)
                {
                    IArcSection arcSection = section as IArcSection;

                    var vevtors = new Vector2D[4] { null, null, null, null };

                    // When the trim applies, an arc can survive as up to two pieces, held as
                    // start/end pairs in slots 0-1 and 2-3. Null pieces are dropped, so an arc
                    // lying wholly on the removed side disappears. When the trim does not apply,
                    // the arc is kept as it is.
                    if (VectorGeo.ArcTrimLeftOrDelete(arcSection.CenterVector, arcSection.StartVector, arcSection.EndVector, trimLineStartVector, trimLineDirection, ref vevtors))
                    {
                        if (vevtors[0] != null && vevtors[1] != null)
                        {
                            list.Sections.Add(new ArcSection(arcSection.CenterVector, vevtors[0], vevtors[1], arcSection.Radius));
                        }
                        if (vevtors[2] != null && vevtors[3] != null)
                        {
                            list.Sections.Add(new ArcSection(arcSection.CenterVector, vevtors[2], vevtors[3], arcSection.Radius));
                        }
                    }
                    else
                    {
                        list.Sections.Add(section);
                    }
                }
                else
                {
                    // Any section that is not an arc is handled as a line, and a line gives at
                    // most one trimmed piece.
                    ILineSection lineSection = section as ILineSection;

                    var vevtors = new Vector2D[2] { null, null };

                    if (VectorGeo.LineTrimLeftOrDelete(lineSection.StartVector, lineSection.EndVector, trimLineStartVector, trimLineDirection, ref vevtors))
                    {
                        if (vevtors[0] != null && vevtors[1] != null)
                            list.Sections.Add(new LineSection(vevtors[0], vevtors[1]));
                    }
                    else
                    {
                        list.Sections.Add(section);
                    }
                }
            }
            return list;
        }
    }
}
