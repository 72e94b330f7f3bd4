/*
 * Reads a structural model from an XML file into an AllPlanModel: the slab outline and depth,
 * openings, columns, beams, walls, FEM slab elements, point and line supports with their
 * reactions, design norm, reinforcement cover and materials. Navigation uses one shared cursor,
 * m_Node. GetChildNodes sets it to the first direct child of a given name, or to null, so calls
 * chained with && each step one level down, and the buffer fields save and restore the cursor
 * between sibling lookups. Load calls Clear first, parses numbers under the invariant culture and
 * restores the caller's culture before it returns. Order matters: the ARCH_SLAB depth is merged
 * with FEM element depths read later, and the FEM mesh supplies openings and the slab outline only
 * when the ARCH_SLAB gave none. The static Load_OK flags, shared by all instances, record which
 * design values were found.
 */
using SOLRITO.AllPlan.Contracts;
using SellaVia.Math;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml;

namespace SOLRITO.AllPlan
{
    /// <summary>
    /// AllPlanの加工モデルを取り扱うOBJクラス
    /// </summary>
    internal class AllPlanLoadXML
    {
        /// <summary>
        /// Set to 10 when the document has no MODEL_SECTION child, and reset to 0 by Clear; no
        /// other value is assigned in this class.
        /// </summary>
        private int errorID; //エラーのＩＤ
        /// <summary>
        /// The MODEL_SECTION node. Every top-level lookup in Load starts again from it, so it stays
        /// fixed once found, while m_Node wanders.
        /// </summary>
        private XmlNode m_SECTION;
        /// <summary>
        /// Cursor shared by all lookups. GetChildNodes overwrites it with the match or with null,
        /// so in GetChildNodes(m_Node, "A") &amp;&amp; GetChildNodes(m_Node, "B") the second call
        /// already searches inside A.
        /// </summary>
        private XmlNode m_Node;
        /// <summary>
        /// Saved cursor position. It is copied back into m_Node before each sibling lookup, so that
        /// a failed or deeper lookup does not leave m_Node null or one level too low.
        /// </summary>
        private XmlNode m_NodeBuffer;
        /// <summary>
        /// Second save slot for nested walks, used while m_NodeBuffer still holds the outer
        /// position.
        /// </summary>
        private XmlNode m_NodeBuffer2;

        /// <summary>
        /// Set to true only after Load has walked the whole MODEL_SECTION. It stays false after
        /// Clear, after the early return for a missing section, and for an empty document.
        /// </summary>
        private bool m_IsLoadFile;
        private bool m_LastData;

        /// <summary>
        /// Text built from the agent point's free attributes; stays empty when the agent point or
        /// its attribute set is absent.
        /// </summary>
        public string LastData { get; private set; }

        /// <summary>
        /// One flag per eXML_LoadList member, indexed by the enum value. The array is sized from
        /// the last member, so a member added after load_WALLLOAD also needs the size expression
        /// changed. It is static, so every instance shares it and Clear on any instance resets it.
        /// Load sets only the slab-depth, cover, concrete and norm flags.
        /// </summary>
        public  static bool[] Load_OK = new bool[(int)eXML_LoadList.load_WALLLOAD + 1];

        /// <summary>
        /// Model under construction; Load creates and returns it, Clear sets it to null.
        /// </summary>
        private AllPlanModel model;
        public AllPlanLoadXML()
        {
        }
        /// <summary>
        /// Names the positions in Load_OK; the numeric value of each member is its array index.
        /// </summary>
        public enum eXML_LoadList
        {
            load_SLABDEPTH,
            load_COLUMN,
            load_WALL,
            load_LOAD,
            load_RATIO,
            load_COVER,
            load_CONCRETE,
            load_NORM,
            load_WALLLOAD,
        }

        /// <summary>
        /// Looks only at direct children of baseXmlNode and compares the local name exactly and
        /// case-sensitively, so a namespace prefix is ignored; xpath is a plain name, not an XPath
        /// expression. The first match becomes m_Node and the method returns true. With no match
        /// m_Node is set to null, which is why callers restore m_Node from a buffer before the next
        /// lookup.
        /// </summary>
        private bool GetChildNodes(XmlNode baseXmlNode, string xpath)
        {
            foreach (XmlNode node in baseXmlNode.ChildNodes)
            {

                if (node.LocalName.Equals(xpath))
                {
                    m_Node = node;
                    return true;
                }
            }
            m_Node = null;
            return false;
        }

        /// <summary>
        /// Returns every direct child with the given local name in document order, or an empty
        /// list. Unlike GetChildNodes it leaves m_Node untouched, so a loop over its result is not
        /// disturbed by cursor moves inside the loop.
        /// </summary>
        private List<XmlNode> GetChildElements(XmlNode baseXmlNode, string xpath)
        {
            List<XmlNode> xmlNodes = new List<XmlNode>();
            foreach (XmlNode node in baseXmlNode.ChildNodes)
            {
                if (node.LocalName.Equals(xpath))
                    xmlNodes.Add(node);
            }
            return xmlNodes;
        }

        /// <summary>
        /// Converts according to the type code of T using the Convert class, which parses strings
        /// with the current thread culture; Load switches that culture to invariant, so "0.25"
        /// reads as a quarter. A null value gives default(T). Types without a listed code, such as
        /// nullable types, fall to a direct cast that only succeeds when Value already is a T. A
        /// Boolean string must be "true" or "false" in any letter case; other text throws
        /// FormatException.
        /// </summary>
        public static T ToGenericParameter<T>(object Value)
        {
            if (Value != null)
            {
                switch (Type.GetTypeCode(typeof(T)))
                {

                    case TypeCode.Boolean:
                        return (T)(object)Convert.ToBoolean(Value);
                    case TypeCode.Char:
                        return (T)(object)Convert.ToChar(Value);
                    case TypeCode.SByte:
                        return (T)(object)Convert.ToSByte(Value);
                    case TypeCode.Byte:
                        return (T)(object)Convert.ToByte(Value);

                    case TypeCode.Int16:
                        return (T)(object)Convert.ToInt16(Value);
                    case TypeCode.UInt16:
                        return (T)(object)Convert.ToUInt16(Value);

                    case TypeCode.Int32:
                        return (T)(object)Convert.ToInt32(Value);
                    case TypeCode.UInt32:
                        return (T)(object)Convert.ToUInt32(Value);

                    case TypeCode.Int64:
                        return (T)(object)Convert.ToInt64(Value);
                    case TypeCode.UInt64:
                        return (T)(object)Convert.ToUInt64(Value);

                    case TypeCode.Single:
                        return (T)(object)Convert.ToSingle(Value);
                    case TypeCode.Double:
                        return (T)(object)Convert.ToDouble(Value);
                    case TypeCode.Decimal:
                        return (T)(object)Convert.ToDecimal(Value);
                    case TypeCode.DateTime:
                        return (T)(object)Convert.ToDateTime(Value);

                    case TypeCode.String:
                        return (T)(object)Convert.ToString(Value);
                    default:
                        return (T)Value;
                }
            }
            return default(T);
        }

        /// <summary>
        /// A missing attribute gives default(T): 0 for numbers, false for bool, null for string. An
        /// attribute that is present but not convertible throws from Convert. Example: x="1.5" read
        /// as double gives 1.5, and no x attribute gives 0.
        /// </summary>
        private T GetAttributeValue<T>(System.Xml.XmlNode node, string attributeName)
        {
            System.Xml.XmlAttribute att = node.Attributes[attributeName];
            if (att != null) return ToGenericParameter<T>(att.Value);
            return default(T);
        }

        /// <summary>
        /// Puts the loader back to its starting state before each Load. Because Load_OK is static,
        /// this also clears the flags seen by every other instance.
        /// </summary>
        public void Clear()
        {
            errorID = 0;
            m_IsLoadFile = false;
            model = null;
            LastData = string.Empty;
            for (int i = 0; i <= AllPlanLoadXML.Load_OK.GetUpperBound(0); i++)
            {
                AllPlanLoadXML.Load_OK[i] = false;
            }
        }

        /// <summary>
        /// 加工されたXMLファイルを読み込みんで解析する
        /// </summary>
        public AllPlanModel Load(string filename)
        {
            // Keeps the caller's culture; it is put back before both return statements.
            CultureInfo currentDi=System.Threading.Thread.CurrentThread.CurrentCulture;
            // An empty culture name gives the invariant culture, so numeric attributes parse with
            // a dot as the decimal separator whatever the machine's locale. Under a comma-decimal
            // locale, "0.25" would otherwise be read as 25.
            System.Threading.Thread.CurrentThread.CurrentCulture=new CultureInfo("");

            // Runs before parsing, so the model is null and every flag is false if the document
            // turns out to be empty.
            Clear();

            XmlDocument doc = new XmlDocument();
            doc.Load(filename);

            // An empty document skips all parsing and falls through to return the null model left
            // by Clear.
            if (doc.OuterXml.Length > 0)
            {
                model = new AllPlanModel();

                // Each attribute of the VERSION node is appended as name="value" followed by a
                // space. For example, major="1" minor="2" adds the text major="1" minor="2" with a
                // trailing space.
                if (GetChildNodes(doc.DocumentElement, "VERSION"))
                {
                    foreach (XmlAttribute attr in m_Node.Attributes)
                    {
                        model.Version += $"{attr.Name}=\"{attr.Value}\" ";
                    }
                }

                // Everything below is read from MODEL_SECTION. Without it, Load records errorID
                // 10, restores the culture and returns null, discarding the model it just created.
                GetChildNodes(doc.DocumentElement, "MODEL_SECTION");
                m_SECTION = m_Node;
                if (m_SECTION == null)
                {
                    errorID = 10;
                    System.Threading.Thread.CurrentThread.CurrentCulture = currentDi;
                    return null;
                }

                // The agent point and its free attributes are optional. Without this node,
                // AgentExists is not set here and LastData stays empty.
                if (GetChildNodes(m_SECTION, "ENGINEER_DALNONO_AGENT_POINT"))
                {
                    // Saves the agent point node, because the insert-point chain moves m_Node two
                    // levels down, or to null on a miss, before the free attributes are looked up
                    // beside it.
                    m_NodeBuffer = m_Node;
                    // Both lookups must succeed in order. The second one searches inside the style
                    // node, so INSERT_POINT is read as a child of
                    // ENGINEER_DALNONO_AGENT_POINT_STYLE.
                    if (GetChildNodes(m_Node, "ENGINEER_DALNONO_AGENT_POINT_STYLE") && GetChildNodes(m_Node, "INSERT_POINT"))
                    {

                        model.AgentPoint.X = GetAttributeValue<double>(m_Node, "x");
                        model.AgentPoint.Y = GetAttributeValue<double>(m_Node, "y");
                        model.AgentPoint.Z = GetAttributeValue<double>(m_Node, "z");

                        // Set only when the whole style and insert-point chain was found.
                        model.AgentExists = true;
                    }

                    // Back to the agent point node, so FREEATTRIBUTES_STYLE is searched beside the
                    // style node and FREEATTRIBUTES_SET inside FREEATTRIBUTES_STYLE.
                    m_Node = m_NodeBuffer;
                    if (GetChildNodes(m_Node, "FREEATTRIBUTES_STYLE") && GetChildNodes(m_Node, "FREEATTRIBUTES_SET"))
                    {
                        StringBuilder sb = new StringBuilder();
                        // Only direct children of FREEATTRIBUTES_SET are scanned; attributes of
                        // other kinds or other numbers are skipped.
                        foreach (XmlNode node in m_Node.ChildNodes)
                        {
                            if (node.LocalName == "ATTRIBUTE_STRING_TYPE")
                            {
                                var numberAtt = GetAttributeValue<string>(node, "nr");
                                if (numberAtt == "1039" || numberAtt == "1041" || numberAtt == "1042" || numberAtt == "1043")
                                {
                                    sb.Append(GetAttributeValue<string>(node, "value"));
                                }
                            }

                        }
                        // Joins the values of string attributes 1039, 1041, 1042 and 1043 in
                        // document order, then turns single quotes into double quotes and the text
                        // "&lt"/"&gt" (without a semicolon) into angle brackets. The result is
                        // left in LastData, which Clear resets to empty.
                        LastData = sb.ToString().Replace("'", "\"").Replace("&lt", "<").Replace("&gt", ">");
                    }

                }

                // Only the first ARCH_SLAB child is read, since GetChildNodes stops at the first
                // match.
                if (GetChildNodes(m_SECTION, "ARCH_SLAB")) //厚さ
                {
                    m_NodeBuffer = m_Node;
                    if (GetChildNodes(m_Node, "GEO_GROUNDPLAN") && GetChildNodes(m_Node, "GEO_POINT_LIST_2D"))
                    {
                        // Every child of the point list becomes a point, whatever its name; a
                        // missing x or y reads as 0.
                        foreach (XmlNode node in m_Node.ChildNodes)
                        {
                            PointD pnt = new PointD();
                            pnt.X = GetAttributeValue<double>(node, "x");
                            pnt.Y = GetAttributeValue<double>(node, "y");
                            model.SlabPoints.Add(pnt);

                        }
                    }

                    m_Node = m_NodeBuffer;
                    // Slab depth is the top offset minus the bottom offset, each read from the
                    // RELATION_TO_PLANE of its level; a missing level counts as 0.
                    if (GetChildNodes(m_Node, "HEIGHTDEFINITION_STYLE"))
                    {
                        // m_NodeBuffer now holds the height-definition node instead of the slab
                        // node, since nothing later in this block needs the slab node again.
                        m_NodeBuffer = m_Node;

                        double top = 0;
                        if (GetChildNodes(m_Node, "HEIGHTDEFINITION_TOP_LEVEL") && GetChildNodes(m_Node, "RELATION_TO_PLANE"))
                        {
                            top = GetAttributeValue<double>(m_Node, "offsetValue");
                        }

                        m_Node = m_NodeBuffer;
                        double bot = 0;
                        if (GetChildNodes(m_Node, "HEIGHTDEFINITION_BOTTOM_LEVEL") && GetChildNodes(m_Node, "RELATION_TO_PLANE"))
                        {
                            bot = GetAttributeValue<double>(m_Node, "offsetValue");
                        }

                        m_Node = m_NodeBuffer;
                        model.Slab_depth = top - bot;
                        // The depth counts as found only when its magnitude exceeds 0.1. Top 0.30
                        // and bottom 0.05 give 0.25 and set the flag. Top 0.05 and bottom 0 give
                        // 0.05 and leave it clear, so the first FEM element depth read later
                        // replaces that value.
                        if (Math.Abs(model.Slab_depth) > 0.1)
                        {
                            Load_OK[(int)eXML_LoadList.load_SLABDEPTH] = true;
                        }
                    }
                }

                // ARCH_SLAB is looked up again from the section because m_Node may still sit
                // inside the slab after the depth block; openings are read from its OWNED_OBJECTS
                // child.
                if (GetChildNodes(m_SECTION, "ARCH_SLAB") && GetChildNodes(m_Node, "OWNED_OBJECTS")) //開口部
                {
                    m_NodeBuffer = m_Node;
                    foreach (XmlNode xObj in m_Node.ChildNodes)
                    {
                        if (xObj.LocalName.Equals("ARCH_SLABOPENING"))
                        {
                            XML_Opening opening = new XML_Opening();
                            // The opening is added to the model only when it has a GEO_GROUNDPLAN
                            // child, and its GEOMETRY is read after it has been added.
                            if (GetChildNodes(xObj, "GEO_GROUNDPLAN"))
                            {
                                // Searches inside GEO_GROUNDPLAN, which the previous call made the
                                // cursor.
                                if (GetChildNodes(m_Node, "GEO_POINT_LIST_2D"))
                                {
                                    foreach (XmlNode node in m_Node.ChildNodes)
                                    {
                                        PointD pnt = new PointD();
                                        pnt.X = GetAttributeValue<double>(node, "x");
                                        pnt.Y = GetAttributeValue<double>(node, "y");
                                        opening.Points.Add(pnt);
                                    }
                                }
                                model.Openings.Add(opening);
                            }
                            m_Node = m_NodeBuffer;
                            if (GetChildNodes(xObj, "GEOMETRY"))
                            {
                                // The shape is chosen by the local name of the first child of
                                // GEOMETRY; any other name leaves the opening's shape fields
                                // unset. For the rectangle, circle and regular polygon, the centre
                                // is the first child of the shape node.
                                switch (m_Node.ChildNodes[0].LocalName)
                                {
                                    case "GEO_RECTANGLE2D":
                                        opening.Typ = eTypColumn.Rectangle;
                                        opening.Height = GetAttributeValue<double>(m_Node.ChildNodes[0], "height");
                                        opening.Width = GetAttributeValue<double>(m_Node.ChildNodes[0], "width");
                                        opening.RotationAngle = GetAttributeValue<double>(m_Node.ChildNodes[0], "rotationAngle");
                                        opening.Center.X = GetAttributeValue<double>(
                                            m_Node.ChildNodes[0].ChildNodes[0],
                                            "x");
                                        opening.Center.Y = GetAttributeValue<double>(
                                            m_Node.ChildNodes[0].ChildNodes[0],
                                            "y");
                                        break;
                                    case "GEO_CIRCLE2D":
                                        opening.Typ = eTypColumn.Circle;
                                        opening.Radius = GetAttributeValue<double>(m_Node.ChildNodes[0], "radius");
                                        opening.Center.X = GetAttributeValue<double>(
                                            m_Node.ChildNodes[0].ChildNodes[0],
                                            "x");
                                        opening.Center.Y = GetAttributeValue<double>(
                                            m_Node.ChildNodes[0].ChildNodes[0],
                                            "y");
                                        break;
                                    // Here the centre comes from a child named CENTER at any
                                    // position, not from the first child.
                                    case "GEO_POLYGON2D":
                                        foreach (XmlNode node in m_Node.ChildNodes[0].ChildNodes)
                                        {
                                            if (node.LocalName.Equals("CENTER"))
                                            {
                                                opening.Center.X = GetAttributeValue<double>(node, "x");
                                                opening.Center.Y = GetAttributeValue<double>(node, "y");
                                            }
                                        }
                                        opening.SetPolygonBounds();
                                        break;
                                    case "GEO_REGULAR_POLYGON_WITH_N_EDGES2D":
                                        opening.Radius = GetAttributeValue<double>(m_Node.ChildNodes[0], "radius");
                                        opening.RotationAngle = GetAttributeValue<double>(m_Node.ChildNodes[0], "rotationAngle");
                                        opening.EdgesCount = GetAttributeValue<int>(m_Node.ChildNodes[0], "countOfEdges");
                                        opening.TangentEdges = GetAttributeValue<bool>(m_Node.ChildNodes[0], "tangentEdges");
                                        opening.Center.X = GetAttributeValue<double>(
                                            m_Node.ChildNodes[0].ChildNodes[0],
                                            "x");
                                        opening.Center.Y = GetAttributeValue<double>(
                                            m_Node.ChildNodes[0].ChildNodes[0],
                                            "y");
                                        opening.SetPolygonBounds();
                                        break;
                                }
                            }
                        }
                        // Reset after every child of OWNED_OBJECTS, whether it was an opening or
                        // not.
                        m_Node = m_NodeBuffer;
                    }
                }

                // FEM mesh openings are a fallback, read only when the ARCH_SLAB gave none. Each
                // FEM_MESH_OPENING is added even when its outline chain is missing, and then it
                // has no points.
                if (model.Openings.Count == 0 && GetChildNodes(m_SECTION, "FEM_MESH") && GetChildNodes(m_Node, "OWNED_FEM_MESH_OPENINGS"))
                {
                    m_NodeBuffer = m_Node;
                    foreach (XmlNode xObj in m_Node.ChildNodes)
                    {
                        if (xObj.LocalName == "FEM_MESH_OPENING")
                        {
                            XML_Opening opening = new XML_Opening();

                            // The cursor moves to the opening itself, so the three-step chain
                            // descends through GEOMETRY, GEO_POLYLINE2D and GEO_POINT_LIST_2D.
                            m_Node = xObj;
                            if (GetChildNodes(m_Node, "GEOMETRY") && GetChildNodes(m_Node, "GEO_POLYLINE2D") &&
                                GetChildNodes(m_Node, "GEO_POINT_LIST_2D"))
                            {
                                foreach (XmlNode node in m_Node.ChildNodes)
                                {
                                    opening.Points.Add(new PointD(
                                        GetAttributeValue<double>(node, "x"),
                                        GetAttributeValue<double>(node, "y"))
                                        );
                                }
                            }
                            model.Openings.Add(opening);
                        }
                        m_Node = m_NodeBuffer;
                    }
                }

                // Every ARCH_COLUMN child is read, and each column is added to the model before
                // its fields are filled in.
                foreach (XmlNode xColumn in GetChildElements(m_SECTION, "ARCH_COLUMN")) //柱
                {
                    m_Node = xColumn;
                    XML_Column column = new XML_Column();
                    model.Columns.Add(column);

                    m_NodeBuffer = m_Node;
                    if (GetChildNodes(m_Node, "GEO_GROUNDPLAN") && GetChildNodes(m_Node, "GEO_POINT_LIST_2D"))
                    {
                        foreach (XmlNode node in m_Node.ChildNodes)
                        {
                            PointD pnt = new PointD();
                            pnt.X = GetAttributeValue<double>(node, "x");
                            pnt.Y = GetAttributeValue<double>(node, "y");
                            column.Points.Add(pnt);

                        }
                    }

                    m_Node = m_NodeBuffer;
                    // The four shape lookups are independent, and each starts again from GEOMETRY
                    // saved in m_NodeBuffer. If more than one shape is present, the last one found
                    // sets Typ and overwrites the shared fields.
                    if (GetChildNodes(m_Node, "GEOMETRY"))
                    {
                        m_NodeBuffer = m_Node;
                        if (GetChildNodes(m_Node, "GEO_RECTANGLE2D"))
                        {
                            column.Typ = eTypColumn.Rectangle;
                            column.Height = GetAttributeValue<double>(m_Node, "height");
                            column.Width = GetAttributeValue<double>(m_Node, "width");
                            column.RotationAngle = GetAttributeValue<double>(m_Node, "rotationAngle");
                            // The rectangle's centre is its first child node.
                            column.Center.X = GetAttributeValue<double>(m_Node.ChildNodes[0], "x");
                            column.Center.Y = GetAttributeValue<double>(m_Node.ChildNodes[0], "y");
                        }

                        m_Node = m_NodeBuffer;
                        if (GetChildNodes(m_Node, "GEO_CIRCLE2D"))
                        {
                            column.Typ = eTypColumn.Circle;
                            column.Radius = GetAttributeValue<double>(m_Node, "radius");
                            column.Center.X = GetAttributeValue<double>(m_Node.ChildNodes[0], "x");
                            column.Center.Y = GetAttributeValue<double>(m_Node.ChildNodes[0], "y");
                        }

                        m_Node = m_NodeBuffer;
                        if (GetChildNodes(m_Node, "GEO_POLYGON2D"))
                        {
                            // The polygon size comes from the ground-plan outline. With at least
                            // 8 points, height is the shorter of edges 3→4 and 6→7, width the
                            // shorter of edges 1→2 and 2→3, and the rotation is the direction of
                            // edge 1→2; a shorter outline, e.g. a triangle, takes the size of its
                            // bounding box. The centre is the second child of the polygon node.
                            column.Typ = eTypColumn.Polygon;
                            if (column.Points.Count < 8)
                            {
                                column.SetPolygonHeightWidth();
                            }
                            else
                            {
                                column.Height = Math.Min(
                                    Math.Sqrt(Math.Pow((column.Points[4].X - column.Points[3].X), 2d) +
                                              Math.Pow((column.Points[4].Y - column.Points[3].Y), 2d)),
                                    Math.Sqrt(Math.Pow((column.Points[7].X - column.Points[6].X), 2d) +
                                              Math.Pow((column.Points[7].Y - column.Points[6].Y), 2d))
                                    );
                                column.Width = Math.Min(
                                    Math.Sqrt(Math.Pow((column.Points[2].X - column.Points[1].X), 2d) +
                                              Math.Pow((column.Points[2].Y - column.Points[1].Y), 2d)),
                                    Math.Sqrt(Math.Pow((column.Points[3].X - column.Points[2].X), 2d) +
                                              Math.Pow((column.Points[3].Y - column.Points[2].Y), 2d))
                                    );

                                // Atan2 gives an angle in −π..π, which the fold after the shape
                                // lookups narrows further.
                                column.RotationAngle = Math.Atan2(column.Points[2].Y - column.Points[1].Y,
                                                                  column.Points[2].X - column.Points[1].X);
                            }

                            column.Center.X = GetAttributeValue<double>(m_Node.ChildNodes[1], "x");
                            column.Center.Y = GetAttributeValue<double>(m_Node.ChildNodes[1], "y");
                        }

                        m_Node = m_NodeBuffer;
                        if (GetChildNodes(m_Node, "GEO_REGULAR_POLYGON_WITH_N_EDGES2D"))
                        {
                            column.Typ = eTypColumn.RegularPolygon;
                            column.Radius = GetAttributeValue<double>(m_Node, "radius");
                            column.CountOfEdges = GetAttributeValue<int>(m_Node, "countOfEdges");
                            column.TangentEdges = GetAttributeValue<bool>(m_Node, "tangentEdges");
                            column.RotationAngle = GetAttributeValue<double>(m_Node, "rotationAngle");
                            // Unlike the free polygon, the regular polygon's centre is its first
                            // child node.
                            column.Center.X = GetAttributeValue<double>(m_Node.ChildNodes[0], "x");
                            column.Center.Y = GetAttributeValue<double>(m_Node.ChildNodes[0], "y");
                            column.SetPolygonHeightWidth();
                        }
                    }
                    // Folds every column rotation into the open range (−π/2, π/2), so a direction
                    // and its opposite become equal. For example, 3π/4 has tangent −1 and becomes
                    // −π/4, and π becomes about 0. This runs even when no GEOMETRY was found.
                    column.RotationAngle = Math.Atan(Math.Tan(column.RotationAngle));
                }

                // Beams are found by scanning the section's children directly. Every ARCH_BEAM is
                // added, with no points when its outline chain is missing; only ground-plan points
                // are read for beams.
                foreach (XmlNode xBeam in m_SECTION.ChildNodes) //梁
                {
                    if (xBeam.LocalName == "ARCH_BEAM")
                    {
                        m_Node = xBeam;
                        XML_Beam beam = new XML_Beam();

                        if (GetChildNodes(m_Node, "GEO_GROUNDPLAN") && GetChildNodes(m_Node, "GEO_POINT_LIST_2D"))
                        {
                            foreach (XmlNode node in m_Node.ChildNodes)
                            {
                                beam.Points.Add(new PointD(
                                    GetAttributeValue<double>(node, "x"),
                                    GetAttributeValue<double>(node, "y"))
                                    );
                            }
                        }
                        model.Beams.Add(beam);
                    }
                }

                // Each ARCH_WALL is added after its outline, axis line and axis direction have
                // been read; each of these parts is optional.
                foreach (XmlNode xWall in GetChildElements(m_SECTION, "ARCH_WALL")) //壁
                {
                    XML_Wall wall = new XML_Wall();
                    m_Node = xWall;

                    m_NodeBuffer = m_Node;
                    if (GetChildNodes(m_Node, "GEO_GROUNDPLAN") && GetChildNodes(m_Node, "GEO_POINT_LIST_2D"))
                    {
                        foreach (XmlNode node in m_Node.ChildNodes)
                        {
                            PointD pnt = new PointD();
                            pnt.X = GetAttributeValue<double>(node, "x");
                            pnt.Y = GetAttributeValue<double>(node, "y");
                            wall.Points.Add(pnt);
                        }
                    }

                    m_Node = m_NodeBuffer;
                    // The axis line's first child is the start point and its second child the end
                    // point.
                    if (GetChildNodes(m_Node, "ARCH_AXIS") && GetChildNodes(m_Node, "GEOMETRY") &&
                        GetChildNodes(m_Node, "GEO_LINE2D"))
                    {
                        wall.StartPoint.X = GetAttributeValue<double>(m_Node.ChildNodes[0], "x");
                        wall.StartPoint.Y = GetAttributeValue<double>(m_Node.ChildNodes[0], "y");
                        wall.EndPoint.X = GetAttributeValue<double>(m_Node.ChildNodes[1], "x");
                        wall.EndPoint.Y = GetAttributeValue<double>(m_Node.ChildNodes[1], "y");
                        // The rotation is Atan2 of end minus start, kept in −π..π and not folded
                        // as column rotations are. Start (0,0) with end (0,5) gives π/2, and with
                        // end (−5,0) gives π.
                        wall.RotationAngle = Math.Atan2(wall.EndPoint.Y - wall.StartPoint.Y, wall.EndPoint.X - wall.StartPoint.X);
                        wall.SetWidthHeight();
                    }

                    m_Node = m_NodeBuffer;
                    if (GetChildNodes(m_Node, "ARCH_AXIS") && GetChildNodes(m_Node, "ARCH_AXIS_STYLE"))
                    {
                        wall.Axis = GetAttributeValue<string>(m_Node, "axisDirection");
                    }

                    model.Walls.Add(wall);
                }

                // m_Node is now FEM_MESH; the outline fallback below restores it before
                // OWNED_FEM_ELEMENTS is searched.
                if (GetChildNodes(m_SECTION, "FEM_MESH"))
                {
                    // The mesh outline becomes the slab outline only when no ARCH_SLAB ground-plan
                    // points were read.
                    if (model.SlabPoints.Count == 0)
                    {
                        m_NodeBuffer = m_Node;
                        if (GetChildNodes(m_Node, "GEOMETRY") && GetChildNodes(m_Node, "GEO_POLYLINE2D") && GetChildNodes(m_Node, "GEO_POINT_LIST_2D"))
                        {
                            foreach (XmlNode node in m_Node.ChildNodes)
                            {
                                PointD pnt = new PointD();
                                pnt.X = GetAttributeValue<double>(node, "x");
                                pnt.Y = GetAttributeValue<double>(node, "y");
                                model.SlabPoints.Add(pnt);
                            }
                        }
                        m_Node = m_NodeBuffer;
                    }

                    if (GetChildNodes(m_Node, "OWNED_FEM_ELEMENTS"))
                    {
                        m_NodeBuffer = m_Node;

                        // m_NodeBuffer holds OWNED_FEM_ELEMENTS and m_NodeBuffer2 holds each
                        // element, so the inner chains can move the cursor freely.
                        foreach (XmlNode femNode in GetChildElements(m_Node, "FEM_SLAB_ELEMENT"))
                        {
                            XML_FEM_Element element = new XML_FEM_Element();
                            m_Node = femNode;
                            m_NodeBuffer2 = m_Node;
                            if (GetChildNodes(m_Node, "GEOMETRY") && GetChildNodes(m_Node, "GEO_POLYLINE2D") && GetChildNodes(m_Node, "GEO_POINT_LIST_2D"))
                            {
                                foreach (XmlNode node in m_Node.ChildNodes)
                                {
                                    PointD pnt = new PointD();
                                    pnt.X = GetAttributeValue<double>(node, "x");
                                    pnt.Y = GetAttributeValue<double>(node, "y");
                                    element.Points.Add(pnt);
                                }
                                // The centre is computed only when the element has an outline.
                                element.GetCenter();
                            }

                            m_Node = m_NodeBuffer2;
                            if (GetChildNodes(m_Node, "FEM_SLAB_ELEMENT_STYLE"))
                            {
                                double depth = GetAttributeValue<double>(m_Node, "depth");
                                // Element depths merge with the ARCH_SLAB depth into the smallest
                                // value: a flagged slab depth of 0.30 with elements of 0.25 and
                                // 0.28 ends at 0.25. When no slab depth was flagged, the first
                                // element's depth replaces Slab_depth outright and sets the flag,
                                // whatever its value, and later elements can only lower it.
                                if (Load_OK[(int)eXML_LoadList.load_SLABDEPTH])
                                {
                                    if (depth < model.Slab_depth)
                                    {
                                        model.Slab_depth = depth;
                                    }
                                }
                                else
                                {
                                    model.Slab_depth = depth;
                                    Load_OK[(int)eXML_LoadList.load_SLABDEPTH] = true;
                                }

                                element.ReinforcementRegionNo = GetAttributeValue<int>(m_Node, "reinfRegionNr");
                                // Among the FEM_AS_VALUES children only those of type e_BASIC are
                                // used, and if several exist the last one wins. Each child is
                                // expected to carry a type attribute, since Equals is called on
                                // the string read for it.
                                foreach (XmlNode childNode in m_Node.ChildNodes)
                                {
                                    if (childNode.LocalName.Equals("FEM_AS_VALUES"))
                                    {
                                        foreach (XmlNode subNode in childNode.ChildNodes)
                                        {
                                            if (GetAttributeValue<string>(subNode, "type").Equals("e_BASIC"))
                                            {
                                                element.xsiT = GetAttributeValue<double>(subNode, "xsiT");
                                                element.xsiB = GetAttributeValue<double>(subNode, "xsiB");
                                                element.etaT = GetAttributeValue<double>(subNode, "etaT");
                                                element.etaB = GetAttributeValue<double>(subNode, "etaB");
                                            }
                                        }
                                    }
                                }

                                // FEM_ELEMENT_STYLE is searched inside FEM_SLAB_ELEMENT_STYLE,
                                // which is the current cursor.
                                if (GetChildNodes(m_Node, "FEM_ELEMENT_STYLE"))
                                {
                                    element.MaterialNo = GetAttributeValue<int>(m_Node, "materialNr");
                                }
                            }

                            // Each FEM_SLAB_ELEMENT is added whether or not its outline or style
                            // was found.
                            model.Mesh.FEM_Elements.Add(element);
                        }

                        m_Node = m_NodeBuffer;

                    }
                }

                // Each FEM_POINT_SUPPORT directly under OWNED_FEM_SUPPORTS becomes a point load.
                // The list of supports is taken once, so cursor moves inside the loop do not
                // change which supports are visited.
                if (GetChildNodes(m_SECTION, "FEM_MESH") && GetChildNodes(m_Node, "OWNED_FEM_SUPPORTS"))
                {
                    foreach (XmlNode femNode in GetChildElements(m_Node, "FEM_POINT_SUPPORT"))
                    {
                        XML_PointLoad ptLoad = new XML_PointLoad();
                        // m_NodeBuffer keeps OWNED_FEM_SUPPORTS and is put back at the end of
                        // every pass.
                        m_NodeBuffer = m_Node;
                        if (GetChildNodes(femNode, "INSERT_POINT"))
                        {
                            ptLoad.Point.X = GetAttributeValue<double>(m_Node, "x");
                            ptLoad.Point.Y = GetAttributeValue<double>(m_Node, "y");
                        }

                        // Steps from INSERT_POINT back up to the support. This relies on
                        // INSERT_POINT being present: a miss leaves m_Node null, and reading
                        // ParentNode then throws.
                        m_Node = m_Node.ParentNode;
                        if (GetChildNodes(femNode, "FEM_SPRING"))
                        {
                            // The spring's parent, that is the support, is kept and restored after
                            // the style lookup.
                            m_NodeBuffer2 = m_Node.ParentNode;
                            if (GetChildNodes(m_Node, "FEM_SPRING_STYLE"))
                            {
                                var springTypeAtt = GetAttributeValue<string>(m_Node, "springType");
                                if (springTypeAtt.Equals("e_TRANSLATION_SPRING"))
                                {
                                    // Each FEM_REACTION under the style adds one load: its value,
                                    // plus the load case number and type taken from its first
                                    // child node. Other spring types add nothing.
                                    foreach (XmlNode nodeChild in GetChildElements(m_Node, "FEM_REACTION"))
                                    {
                                        ptLoad.AddLoad(
                                            GetAttributeValue<double>(nodeChild, "value"),
                                            GetAttributeValue<string>(nodeChild.ChildNodes[0], "loadCaseNr"),
                                            GetAttributeValue<string>(nodeChild.ChildNodes[0], "type")
                                        );
                                    }
                                }
                            }

                            m_Node = m_NodeBuffer2;
                        }

                        // The support is added even when it has no spring or no reactions.
                        model.PointLoads.Add(ptLoad);

                        m_Node = m_NodeBuffer;
                    }
                }

                // MaxPointLoad is the largest AbsMax over all point supports, so values 3, 7 and 5
                // give 7. With no point supports it is not assigned here.
                foreach (var ptLoad in model.PointLoads)
                {
                    if (model.PointLoads.IndexOf(ptLoad) == 0)
                        model.MaxPointLoad = ptLoad.AbsMax;
                    else if (model.MaxPointLoad < ptLoad.AbsMax)
                        model.MaxPointLoad = ptLoad.AbsMax;
                }

                // The same support container is searched again, this time for FEM_LINE_SUPPORT,
                // whose point supports sit under OWNED_FEM_POINT_SUPPORTS.
                if (GetChildNodes(m_SECTION, "FEM_MESH") && GetChildNodes(m_Node, "OWNED_FEM_SUPPORTS"))
                {
                    foreach (XmlNode femNode in GetChildElements(m_Node, "FEM_LINE_SUPPORT"))
                    {
                        XML_LineLoad lnLoad = new XML_LineLoad();
                        m_NodeBuffer = m_Node;

                        m_Node = femNode;
                        // Only the first two nodes of the point list are used, as start and end;
                        // any further points are ignored.
                        if (GetChildNodes(m_Node, "GEOMETRY") && GetChildNodes(m_Node, "GEO_POLYLINE2D") &&
                            GetChildNodes(m_Node, "GEO_POINT_LIST_2D"))
                        {
                            lnLoad.StartPoint.X = GetAttributeValue<double>(m_Node.ChildNodes[0], "x");
                            lnLoad.StartPoint.Y = GetAttributeValue<double>(m_Node.ChildNodes[0], "y");
                            lnLoad.EndPoint.X = GetAttributeValue<double>(m_Node.ChildNodes[1], "x");
                            lnLoad.EndPoint.Y = GetAttributeValue<double>(m_Node.ChildNodes[1], "y");
                        }

                        // The cursor goes back to the line support, since the geometry chain left
                        // it deeper or null.
                        m_Node = femNode;
                        if (GetChildNodes(m_Node, "OWNED_FEM_POINT_SUPPORTS"))
                        {
                            // m_NodeBuffer2 holds OWNED_FEM_POINT_SUPPORTS and is restored after
                            // each nested support.
                            m_NodeBuffer2 = m_Node;
                            foreach (XmlNode femPtNode in GetChildElements(m_Node, "FEM_POINT_SUPPORT"))
                            {
                                XML_PointLoad ptLoad = new XML_PointLoad();
                                m_Node = femPtNode;
                                if (GetChildNodes(m_Node, "INSERT_POINT"))
                                {
                                    ptLoad.Point.X = GetAttributeValue<double>(m_Node, "x");
                                    ptLoad.Point.Y = GetAttributeValue<double>(m_Node, "y");
                                }

                                // Back up from INSERT_POINT to the nested support; as with
                                // standalone supports, INSERT_POINT has to be present for
                                // ParentNode to be reachable.
                                m_Node = m_Node.ParentNode;
                                // Here the spring and its style are found in one chain, with the
                                // same translation-spring filter and reaction reading as for
                                // standalone point supports.
                                if (GetChildNodes(m_Node, "FEM_SPRING") && GetChildNodes(m_Node, "FEM_SPRING_STYLE"))
                                {
                                    if (GetAttributeValue<string>(m_Node, "springType").Equals("e_TRANSLATION_SPRING"))
                                    {
                                        foreach (XmlNode spNode in GetChildElements(m_Node, "FEM_REACTION"))
                                        {
                                            ptLoad.AddLoad(GetAttributeValue<double>(spNode, "value"),
                                                GetAttributeValue<string>(spNode.ChildNodes[0], "loadCaseNr"),
                                                GetAttributeValue<string>(spNode.ChildNodes[0], "type"));
                                        }
                                    }
                                }
                                lnLoad.PointLoads.Add(ptLoad);

                                m_Node = m_NodeBuffer2;
                            }

                        }

                        // The line support is added with its nested point loads, then m_NodeBuffer
                        // returns the cursor to OWNED_FEM_SUPPORTS.
                        model.LineLoads.Add(lnLoad);

                        m_Node = m_NodeBuffer;
                    }
                }

                // MaxLineLoad is seeded from the first point of the first line support, then every
                // point of every line support, the first one's included, is scanned.
                foreach (var ptLoad in model.LineLoads)
                {
                    // Example: point loads with AbsMax 2 and 6 on the first support and 4 on the
                    // second seed 2 and end at 6. A first support without points seeds 0, and with
                    // no line supports MaxLineLoad is not assigned here.
                    if (model.LineLoads.IndexOf(ptLoad) == 0)
                    {
                        if (ptLoad.PointLoads.Count>0)
                            model.MaxLineLoad = ptLoad.PointLoads[0].AbsMax;
                        else
                            model.MaxLineLoad=0;
                    }
                    {
                        foreach (var ptLoad2 in ptLoad.PointLoads)
                        {
                            if (model.MaxLineLoad < ptLoad2.AbsMax)
                                model.MaxLineLoad = ptLoad2.AbsMax;
                        }
                    }
                }

                // The mesh style's norm attribute picks the norm label. Recognised values also set
                // the norm flag. Anything else, including a missing attribute (a null string goes
                // to default), gets the same label as the DIN case but leaves the flag clear.
                if (GetChildNodes(m_SECTION, "FEM_MESH") && GetChildNodes(m_Node, "FEM_MESH_STYLE"))
                {
                    var normAtt = GetAttributeValue<string>(m_Node, "norm");

                    switch (normAtt)
                    {
                        case "eNORM_EC2":
                        case "eNORM_OEN_B4700":
                            model.Norm = "ÖNorm01";
                            Load_OK[(int)eXML_LoadList.load_NORM] = true;
                            break;
                        case "eNORM_BS_8110":
                            model.Norm = "BS";
                            Load_OK[(int)eXML_LoadList.load_NORM] = true;
                            break;
                        case "eNORM_AS_3600":
                        case "eNORM_DIN_1045_1":
                            model.Norm = "HDB + DIN 1045-1";
                            Load_OK[(int)eXML_LoadList.load_NORM] = true;
                            break;
                        default:
                            model.Norm = "HDB + DIN 1045-1";
                            break;
                    }

                    foreach (XmlNode femNode in m_Node.ChildNodes)
                    {
                        // Each FEM_REINFORCEMENT_SETTINGS child of the mesh style becomes one
                        // reinforcement region.
                        if (femNode.LocalName.Equals("FEM_REINFORCEMENT_SETTINGS"))
                        {
                            XML_ReinforcementRegion region = new XML_ReinforcementRegion();
                            region.Nr = GetAttributeValue<int>(femNode, "reinfRegionNr");
                            region.isCompressionReinf = GetAttributeValue<bool>(femNode, "isCompressionReinf");
                            region.DistTensileReinfXsiT = GetAttributeValue<double>(femNode, "distTensileReinfXsiT");
                            region.DistTensileReinfXsiB = GetAttributeValue<double>(femNode, "distTensileReinfXsiB");
                            region.DistTensileReinfEtaT = GetAttributeValue<double>(femNode, "distTensileReinfEtaT");
                            region.DistTensileReinfEtaB = GetAttributeValue<double>(femNode, "distTensileReinfEtaB");
                            region.DistCompressionReinfXsiT = GetAttributeValue<double>(femNode, "distCompressionReinfXsiT");
                            region.DistCompressionReinfXsiB = GetAttributeValue<double>(femNode, "distCompressionReinfXsiB");
                            region.DistCompressionReinfEtaT = GetAttributeValue<double>(femNode, "distCompressionReinfEtaT");
                            region.DistCompressionReinfEtaB = GetAttributeValue<double>(femNode, "distCompressionReinfEtaB");
                            region.DirXsiT = GetAttributeValue<double>(femNode, "dirXsiT");
                            region.DirXsiB = GetAttributeValue<double>(femNode, "dirXsiB");
                            region.DirEtaT = GetAttributeValue<double>(femNode, "dirEtaT");
                            region.DirEtaB = GetAttributeValue<double>(femNode, "dirEtaB");
                            model.ReinforcementRegions.Add(region);
                            // Co is the smallest top tensile distance (xsiT or etaT) over all
                            // regions, and Cu the smallest bottom one. Regions with top distances
                            // 0.04/0.05 and 0.03/0.06 give Co 0.03. The first region seeds both
                            // values, and the cover flag is set once any region is read.
                            if (model.ReinforcementRegions.IndexOf(region) == 0)
                            {
                                model.Co = Math.Min(region.DistTensileReinfXsiT, region.DistTensileReinfEtaT);
                                model.Cu = Math.Min(region.DistTensileReinfXsiB, region.DistTensileReinfEtaB);
                            }
                            else
                            {
                                model.Co = Math.Min(model.Co, Math.Min(region.DistTensileReinfXsiT, region.DistTensileReinfEtaT));
                                model.Cu = Math.Min(model.Cu, Math.Min(region.DistTensileReinfXsiB, region.DistTensileReinfEtaB));
                            }
                            Load_OK[(int)eXML_LoadList.load_COVER] = true;
                        }
                    }
                }

                if (GetChildNodes(m_SECTION, "FEM_MESH") && GetChildNodes(m_Node, "FEM_MESH_STYLE"))
                {
                    var list = GetChildElements(m_Node, "FEM_MATERIAL_SETTINGS");
                    foreach (XmlNode femNode in m_Node.ChildNodes)
                    {
                        // Every FEM_MATERIAL_SETTINGS child becomes a material. Concrete is
                        // rewritten for each one, so it reflects the last material.
                        if (femNode.LocalName.Equals("FEM_MATERIAL_SETTINGS"))
                        {
                            XML_Material material = new XML_Material();
                            material.Nr = GetAttributeValue<int>(femNode, "materialNr");
                            // The name attribute must be present and non-empty: a null name fails
                            // in TrimEnd, and an empty one fails at Name[0].
                            material.Name = GetAttributeValue<string>(femNode, "name");
                            material.Name = material.Name.TrimEnd(new char[] { ' ' });
                            material.AlphaT = GetAttributeValue<double>(femNode, "alphaT");
                            material.e = GetAttributeValue<double>(femNode, "e");
                            material.Gamma = GetAttributeValue<double>(femNode, "gamma");
                            material.Mi = GetAttributeValue<double>(femNode, "mi");
                            

                            // Splits off the first character of the trimmed name with a space:
                            // "C30/37  " becomes "C30/37" and then "C 30/37".
                            model.Concrete = $"{material.Name[0]} {material.Name.Substring(1).TrimEnd(new char[] { ' ' })}";
                            Load_OK[(int)eXML_LoadList.load_CONCRETE] = true;
                            model.Material.Add(material);

                        }
                    }
                }
                // Reached only after the whole section has been walked.
                m_IsLoadFile = true;
            }
            // The caller's culture is restored; the returned model is null if the document was
            // empty.
            System.Threading.Thread.CurrentThread.CurrentCulture = currentDi;
            return model;
        }
    }
}
