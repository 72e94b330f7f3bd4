/*
 * Writes the current calculation into an XML file with noi-prefixed elements. It either updates a
 * file that already exists or builds a minimal document from a template, and then saves it. Save
 * picks the column or wall whose area contains the model's agent point. It asks XML_Arrangement
 * for the stud-rail XML at that point and puts that XML in place of the agent point's
 * OWNED_BI_ELEMENTS. It also stores a chunked dump of the calculation as string attributes under
 * FREEATTRIBUTES_STYLE. The lookup helpers report their result through the shared m_Node field, so
 * each GetChildNodes call changes what the next step reads.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using System.Windows;
using System.Windows.Controls;
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Contracts.Calculation;
using SOLRITO.Project;
using SellaVia.Common;
using SellaVia.Data;
using SellaVia.Measurement;
using SellaVia.Math;

namespace SOLRITO.AllPlan
{
    /// <summary>
    /// Built from the application service, which supplies the view controller's HDBPosition model
    /// on every Save, and from the model that holds the columns, walls, agent point and FEM mesh.
    /// </summary>
    class AllPlanSaveXML
    {
        /// <summary>
        /// Set to 10 when a loaded file has no MODEL_SECTION under its root element; Save then
        /// returns without writing anything.
        /// </summary>
        int errorID;
        /// <summary>
        /// m_Node is the cursor that GetChildNodes writes, m_SECTION keeps the MODEL_SECTION node,
        /// and m_NodeBuffer holds a node to return to after m_Node has been moved onto one of its
        /// children.
        /// </summary>
        XmlNode m_SECTION, m_Node, m_NodeBuffer;
        AllPlanModel m_model;
        /// <summary>
        /// First column whose area contains the agent point; its centre also becomes the centre of
        /// the punching area in the FEM step.
        /// </summary>
        XML_Column m_decisiveColumn;
        /// <summary>
        /// Only searched for when no column contains the agent point.
        /// </summary>
        XML_Wall m_decisiveWall;
        IApplicationService m_applicationService;

        public AllPlanSaveXML(IApplicationService applicationService, AllPlanModel model)
        {
            m_applicationService = applicationService;
            m_model = model;
        }

        /// <summary>
        /// Looks only at direct children and compares LocalName, so the noi prefix is ignored. The
        /// first match is stored in m_Node and true is returned; otherwise m_Node becomes null.
        /// Callers read m_Node after the call, so a failed lookup also clears the cursor they were
        /// holding.
        /// </summary>
        private Boolean GetChildNodes(XmlNode baseXmlNode, string xpath)
        {
            foreach (XmlNode xmlnodeSub in baseXmlNode.ChildNodes)
            {
                if (xmlnodeSub.LocalName.Equals(xpath))
                {
                    m_Node = xmlnodeSub;
                    return true;
                }
            }
            m_Node = null;
            return false;
        }

        /// <summary>
        /// Uses the same matching as GetChildNodes but collects every direct child with that local
        /// name, in document order, and leaves m_Node untouched; an empty list means there was no
        /// match.
        /// </summary>
        private List<XmlNode> GetChildElements(XmlNode baseXmlNode, string xpath)
        {
            List<XmlNode> nodeList = new List<System.Xml.XmlNode>();
            foreach (XmlNode xmlnodeSub in baseXmlNode.ChildNodes)
            {
                if (xmlnodeSub.LocalName.Equals(xpath))
                {
                    nodeList.Add(xmlnodeSub);
                }
            }
            return nodeList;
        }

        /// <summary>
        /// Null gives default(T). Primitive, decimal, DateTime and string targets go through the
        /// matching Convert method, which parses strings with the current thread culture. Example:
        /// "12.5" as double gives 12.5 under the invariant culture that Save sets.
        /// </summary>
        public static T ToGenericParameter<T>(object Value)
        { 
            if (Value == null)
                return default(T);               // null.. no conversion needed.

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
                // Any other T, such as an enum or a class, is a plain cast, so Value must already
                // be of that type or InvalidCastException is thrown; an attribute string cast to
                // an enum type throws.
                default:
                    return (T)Value;
            }
        }

        /// <summary>
        /// A missing attribute gives default(T), which is null for string, instead of throwing; an
        /// attribute that is present is converted from its text by ToGenericParameter.
        /// </summary>
        private T GetAttributeValue<T>(XmlNode node, string attributeName)
        {
            XmlAttribute Attribute = node.Attributes[attributeName];
            if (Attribute != null)
                return ToGenericParameter<T>(Attribute.Value);
            return default(T);
        }

        #region XML Schema-Information
        /// <summary>
        /// Serialises the calculation into one XML string and cuts it into pieces of at most 7500
        /// characters, returned in order so that joining them gives the whole string back.
        /// </summary>
        private String[] GetXMLSchemaString()
        {
            string xmlEncode;
            List<string> buffer = new List<string>();
            XmlDocument schema = new XmlDocument();
            // The calculation model comes from the view controller service, and its GetXML output
            // forms the body of CALCULATION_LIST.
            HDBPosition baseModel = ((IViewController)m_applicationService.GetService<IViewController>()).Model as HDBPosition;

            // The declaration is added as a processing instruction, so OuterXml starts with it and
            // the encoding label is carried inside the stored text.
            XmlProcessingInstruction omschemaInstruction = schema.CreateProcessingInstruction("xml", "version=\"1.0\" encoding=\"ISO-8859-1\"");
            schema.AppendChild(omschemaInstruction);

            // Neuen Xml-Knoten erzeugen (HDB)
            XmlElement doc_node = schema.CreateElement("DOCUMENT");
            // Inhalt (InnerXML) vom Document-Knoten

            StringBuilder bld = new StringBuilder();
            bld.Append("<HEADER>");
            // GetEntryAssembly returns null when the process was started from unmanaged code;
            // these literals are used in that case.
            string product = "HDB";
            string version = "10.30.0.0";

            if (System.Reflection.Assembly.GetEntryAssembly() != null)
            {
                // Takes the first AssemblyProductAttribute, so the entry assembly must declare one
                // or coll[0] throws IndexOutOfRangeException.
                object[] coll = System.Reflection.Assembly.GetEntryAssembly().GetCustomAttributes(typeof(System.Reflection.AssemblyProductAttribute), false);
                product = ((System.Reflection.AssemblyProductAttribute)coll[0]).Product;
                version = System.Reflection.Assembly.GetEntryAssembly().GetName().Version.ToString();
            }
            bld.Append("<Version " + product + "='" + version + "'/>");
            bld.Append("</HEADER>");
            string templateInfo = bld.ToString();

            templateInfo += "<CALCULATION_LIST>";
            templateInfo += baseModel.GetXML();
            templateInfo += "</CALCULATION_LIST>";

            // Setting InnerXml parses the assembled text, so the model's GetXML output must be
            // well-formed XML for this line to succeed.
            doc_node.InnerXml = templateInfo;
            schema.AppendChild(doc_node);

            // Every double quote becomes a single quote, so the quoted values inside the stored
            // text use apostrophes as delimiters.
            xmlEncode = schema.OuterXml.Replace('"'.ToString(), "'");

            // Maximale Eingabe für die Ankerkarte ist 7500 Zeichen --> Sobald über 7500 abschneiden 
            // und in a 7500er stück malen
            int length = xmlEncode.Length;
            // Example: a string of 16000 characters gives chunks of 7500, 7500 and 1000. Because
            // this is a do-while loop, even an empty string would give one empty chunk.
            do
            {
                buffer.Add(xmlEncode.Substring(0, length > 7500 ? 7500 : length));
                xmlEncode = xmlEncode.Substring(length > 7500 ? 7500 : length);
                length = xmlEncode.Length;
            } while (length != 0);

            return buffer.ToArray();
        }
        #endregion

        /// <summary>
        /// Speichern der Daten im XML-File.
        /// </summary>
        /// <param name="filename">Dateiname/Pfad</param>
        public void Save(string filename)
        {
            // The lower-case m_node is the element being built for insertion, separate from the
            // m_Node cursor field.
            XmlNode m_node = null;
            XmlElement element;
            // Target point for the stud-rail arrangement; in the default-document branch it stays
            // as constructed except that its Z is shifted.
            PointD point = new PointD();
            XmlDocument doc2 = new XmlDocument();

            HDBPosition baseModel = ((IViewController)m_applicationService.GetService<IViewController>()).Model as HDBPosition;
            // The thread culture is set to the invariant culture for the whole save, so numbers
            // written with ToString use a dot as decimal separator. The saved culture is put back
            // at both exits, the early return and the end.
            System.Globalization.CultureInfo bufferCultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture;
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("");

            XmlDocument doc = new XmlDocument();

            // A null or missing filename leaves doc empty, which sends Save down the branch that
            // builds a default document.
            if (filename != null)
            {
                if (System.IO.File.Exists(filename))
                {
                    doc.Load(filename);
                }
            }

            // Document vorhanden --> Wenn das Load_File nicht vorhanden ist wird ein eigenes aufgebaut
            // Bei Nicht vorhanden muss die referenzierte Stelle für das Einsetzen gefunden werden --> Darf auch jedes mal passieren

            if (doc.OuterXml.Length > 0 && m_model != null)
            {
                // For an existing file with a model, MODEL_SECTION must be a direct child of the
                // root element; otherwise the save is abandoned and the file is left as it was.
                GetChildNodes(doc.DocumentElement, "MODEL_SECTION");
                m_SECTION = m_Node;
                if (m_SECTION == null)
                {
                    this.errorID = 10;
                    System.Threading.Thread.CurrentThread.CurrentCulture = bufferCultureInfo;
                    return;
                }

                // Without an ENGINEER_DALNONO_AGENT_POINT in the section, all of the agent-point
                // work below is skipped; the FEM step further down still runs.
                if (GetChildNodes(m_SECTION, "ENGINEER_DALNONO_AGENT_POINT"))
                {
                    // Keeps the agent point node, because the following lookups move m_Node onto
                    // its children.
                    m_NodeBuffer = m_Node;

                    // An existing OWNED_BI_ELEMENTS is removed so that the new stud rails replace
                    // the old ones instead of being added to them.
                    if (GetChildNodes(m_Node, "OWNED_BI_ELEMENTS")) 
                    { 
                        m_Node.ParentNode.RemoveChild(m_Node);
                    }

                    // Created with the noi prefix and the root's namespace URI so that it matches
                    // the elements already in the file.
                    m_node = doc.CreateNode(XmlNodeType.Element, "noi:OWNED_BI_ELEMENTS", doc.DocumentElement.NamespaceURI);

                    // The first column whose area contains the agent point is chosen; later
                    // matches are ignored.
                    foreach (XML_Column column in m_model.Columns)
                    {
                        if (column.Point_In(m_model.AgentPoint))
                        {
                            m_decisiveColumn = column; break;
                        }
                    }

                    if (m_decisiveColumn == null)
                    {
                        foreach (XML_Wall wall in m_model.Walls)
                        {
                            if (wall.Point_In(m_model.AgentPoint))
                            {
                                m_decisiveWall = wall; break;
                            }
                        }
                    }


                    // Column case: the rails are placed at the column centre and turned by the
                    // column's arrangement angle. Z is lowered by the slab's Co value in mm;
                    // example: agent Z 3000 and Co 30 give Z 2970.
                    if (m_model.Columns.Count > 0 && m_decisiveColumn != null)
                    {
                        point.X = m_decisiveColumn.Center.X;
                        point.Y = m_decisiveColumn.Center.Y;
                        point.Z = m_model.AgentPoint.Z - baseModel.Geometry.Slab.Co.get_Value(Linear.mm);

                        XML_Arrangement xml_arrangementz1 = new XML_Arrangement(baseModel.CAD.StudRailList, baseModel.Arrangement.Combinations.Site);
                        doc2.LoadXml(xml_arrangementz1.GetXMLNementschek(point, m_decisiveColumn.ArrangementAngle));

                    }
                    else if (m_model.Walls.Count > 0 && m_decisiveWall != null)
                    {
                        // Wall case: the wall width is set from column dimension a before
                        // SetCenter is called, so the centre used below depends on that width and
                        // on the model's Case.
                        m_decisiveWall.Width = baseModel.Geometry.Column.get_a(Linear.mm);
                        m_decisiveWall.SetCenter(m_model.Case);

                        point.X = m_decisiveWall.Center.X;
                        point.Y = m_decisiveWall.Center.Y;
                        point.Z = m_model.AgentPoint.Z - baseModel.Geometry.Slab.Co.get_Value(Linear.mm);

                        XML_Arrangement xml_arrangementz2 = new XML_Arrangement(baseModel.CAD.StudRailList, baseModel.Arrangement.Combinations.Site);
                        doc2.LoadXml(xml_arrangementz2.GetXMLNementschek(point, m_decisiveWall.ArrangementAngle));
                    }
                    else
                    {
                        // No column or wall holds the agent point, so the rails sit at the agent
                        // point itself with angle 0.
                        point.X = m_model.AgentPoint.X;
                        point.Y = m_model.AgentPoint.Y;
                        point.Z = m_model.AgentPoint.Z;

                        point.Z = point.Z - baseModel.Geometry.Slab.Co.get_Value(Linear.mm);

                        XML_Arrangement xml_arrangementz3 = new XML_Arrangement(baseModel.CAD.StudRailList, baseModel.Arrangement.Combinations.Site);
                        doc2.LoadXml(xml_arrangementz3.GetXMLNementschek(point, 0));
                    }

                    if (doc2.OuterXml.Length > 0)
                    {
                        // Each child of the generated document's first child, its SECTION element,
                        // is deep-copied into doc with ImportNode, because nodes cannot move
                        // between XmlDocument instances. LoadXml does not keep whitespace-only
                        // nodes by default, so the generator's line breaks do not displace
                        // ChildNodes[0].
                        for (int i = 0; i < doc2.DocumentElement.ChildNodes[0].ChildNodes.Count; i++)
                        {
                            XmlNode nodetest = m_node.OwnerDocument.ImportNode(doc2.DocumentElement.ChildNodes[0].ChildNodes[i], true);
                            m_node.AppendChild(nodetest);
                        }

                        // Post-Element
                        m_Node = m_NodeBuffer;
                        // The filled OWNED_BI_ELEMENTS is added as the last child of the agent
                        // point.
                        m_Node.AppendChild(m_node);
                        
                        // Here m_Node is the agent point; after a match it is the old
                        // FREEATTRIBUTES_STYLE, whose parent is the agent point, and removing it
                        // lets the new style take its place.
                        if (GetChildNodes(m_Node, "FREEATTRIBUTES_STYLE"))
                            m_Node.ParentNode.RemoveChild(m_Node);

                        m_node = doc.CreateNode(XmlNodeType.Element, "noi:FREEATTRIBUTES_STYLE", doc.DocumentElement.NamespaceURI);

                        // m_Node now points at the new FREEATTRIBUTES_SET, which receives the
                        // string attributes, while m_node still holds the style element around it.
                        m_Node = m_node.AppendChild(doc.CreateNode(XmlNodeType.Element, "noi:FREEATTRIBUTES_SET", doc.DocumentElement.NamespaceURI));
                        string[] buffer = GetXMLSchemaString();
                        element = null;
                        for (int ii = 0; ii < buffer.Length; ii++)
                        {
                            element = (XmlElement)m_Node.AppendChild(doc.CreateNode(XmlNodeType.Element, "noi:ATTRIBUTE_STRING_TYPE", doc.DocumentElement.NamespaceURI));

                            // Numbering: the first chunk gets nr 1039 and chunk ii gets 1040 + ii,
                            // so the sequence runs 1039, 1041, 1042, 1043, 1044.
                            if (ii == 0)
                                element.SetAttribute("nr", "1039");
                            else
                                element.SetAttribute("nr", (1040 + ii).ToString());

                            element.SetAttribute("value", buffer[ii]);
                            // The loop stops after index 4, so at most five chunks are stored; any
                            // further chunks from GetXMLSchemaString are not written.
                            if (ii > 3) { break; }
                        }

                        // The style is inserted before ENGINEER_DALNONO_AGENT_POINT_STYLE; if the
                        // agent point has no such child, the new style is never attached to the
                        // document.
                        m_Node = m_NodeBuffer;
                        if (GetChildNodes(m_Node, "ENGINEER_DALNONO_AGENT_POINT_STYLE"))
                            m_NodeBuffer.InsertBefore(m_node, m_Node);
                    }
                }

                // The FEM reinforcement update runs only when AllPlanLoadXML.Load_OK[4] is set,
                // whether or not the agent-point branch above ran.
                if (AllPlanLoadXML.Load_OK[4])
                {
                    point = new PointD();
                    double dmin = 0;
                    // Base radius of the punching area. The I_side and L_side cases take half the
                    // larger of get_a and Column[Linear.mm], end columns take half of a, and any
                    // other case leaves 0. Example: 400 and 300 mm in an I_side case give 200.
                    switch (baseModel.Common.UnitCase)
                    {
                        case (int)Appendix.ECalcCase.I_side_via:
                        case (int)Appendix.ECalcCase.I_side_I_shape:
                        case (int)Appendix.ECalcCase.I_side_I_open:
                        case (int)Appendix.ECalcCase.I_side_not_KO:
                        case (int)Appendix.ECalcCase.L_side_via:
                        case (int)Appendix.ECalcCase.L_side_I_shape:
                        case (int)Appendix.ECalcCase.L_side_I_open:
                        case (int)Appendix.ECalcCase.L_side_not_KO:
                            dmin = Math.Max(baseModel.Geometry.Column.get_a(Linear.mm), baseModel.Geometry.Column[Linear.mm]) / 2;
                            break;
                        case (int)Appendix.ECalcCase.End_column:
                        case (int)Appendix.ECalcCase.End_column_I_shape:
                        case (int)Appendix.ECalcCase.End_column_I_open:
                            dmin = baseModel.Geometry.Column.get_a(Linear.mm) / 2;
                            break;
                    }
                    #region compute dmin
                    // ls is used only when Results implements IDefaultStudRailResults; otherwise
                    // it counts as 0.
                    double lsdmin = (baseModel.Results as IDefaultStudRailResults) != null ? (baseModel.Results as IDefaultStudRailResults).ls : 0d;

                    // The design code sets what is added to the base radius. Most codes add ls +
                    // 1.5·dm, DIN adds dm alone, SIA 162 adds ls + 0.5·dm, and POLEN_ZUL, ZUL and
                    // unlisted codes add nothing. Example: base 200, ls 500 and dm 250 under EC2D
                    // give 1075.
                    switch (baseModel.Common.DesignCode)
                    {
                        case ("BEL"):
                        case ("DIN 1045-1"):
                        case ("EC2D"):
                        case ("ESP"):
                        case ("ETA"):
                        case ("ETAA"):
                        case ("ETAD"):
                        case ("ETAPL"):
                        case ("HDB + DIN 1045-1"):
                        case ("PL"):
                            dmin = dmin + lsdmin + 1.5 * baseModel.Geometry.Slab.dm.get_Value(Linear.mm);
                            break;
                        case ("DIN"):
                            dmin = dmin + baseModel.Geometry.Slab.dm.get_Value(Linear.mm);
                            break;
                        case ("HUN"):
                            dmin = dmin + lsdmin + 1.5 * baseModel.Geometry.Slab.dm.get_Value(Linear.mm);
                            break;
                        case ("BS"):
                            dmin = dmin + lsdmin + 1.5 * baseModel.Geometry.Slab.dm.get_Value(Linear.mm);
                            break;
                        case ("SIA 162"):
                            dmin = dmin + lsdmin + 0.5 * baseModel.Geometry.Slab.dm.get_Value(Linear.mm);
                            break;
                        case ("ÖNorm01"):
                            dmin = dmin + lsdmin + 1.5 * baseModel.Geometry.Slab.dm.get_Value(Linear.mm);
                            break;
                        case ("EC2FRA"):
                        case ("ETAFR"):
                            dmin = dmin + lsdmin + 1.5 * baseModel.Geometry.Slab.dm.get_Value(Linear.mm);
                            break;
                        case ("EC2SWE"):
                        case ("ETASWE"):
                        case ("ETANOR"):
                        case ("ETAES"):
                        case ("ETAIT"):
                            dmin = dmin + lsdmin + 1.5 * baseModel.Geometry.Slab.dm.get_Value(Linear.mm);
                            break;
                        case ("SWE"):
                            dmin = dmin + lsdmin + 1.5 * baseModel.Geometry.Slab.dm.get_Value(Linear.mm);
                            break;
                        case ("EC2ITA"):
                            dmin = dmin + lsdmin + 1.5 * baseModel.Geometry.Slab.dm.get_Value(Linear.mm);
                            break;
                        case ("ETANL"):
                            dmin = dmin + lsdmin + 1.5 * baseModel.Geometry.Slab.dm.get_Value(Linear.mm);
                            break;
                        case ("CZ"):
                            dmin = dmin + lsdmin + 1.5 * baseModel.Geometry.Slab.dm.get_Value(Linear.mm);
                            break;
                        case ("POLEN_ZUL"):
                            break;
                        case ("ZUL"):
                            break;
                    }
                    #endregion
                    // The area is centred on the chosen column if there is one, otherwise on the
                    // agent point; a matching wall is not used here.
                    if (m_decisiveColumn != null)
                    {
                        point = m_decisiveColumn.Center;
                    }
                    else
                    {
                        point = m_model.AgentPoint;
                    }

                    #region new reinforcement value
                    // Roh is the level that each FEM value in the area is topped up to; only the
                    // shortfall is written.
                    double Roh = baseModel.Geometry.Slab.RhoProvider.GetRoh() * baseModel.Geometry.Slab.dm.get_Value(Linear.cm);	// Rd * d --> cm
                    #endregion
					
                    // efemID counts matching FEM_AS_VALUE elements in document order and is used
                    // as an index into m_model.Mesh.FEM_Elements. The mesh list must therefore
                    // follow the same order as the file's punching-area values; starting at -1
                    // makes the first match index 0.
                    int efemID = -1;
                    XML_FEM_Element m_FEM_Element;
                    // The second lookup starts from m_Node, which the first one set to FEM_MESH;
                    // short-circuiting keeps it from running when FEM_MESH is absent.
                    if (GetChildNodes(m_SECTION, "FEM_MESH") && GetChildNodes(m_Node, "OWNED_FEM_ELEMENTS"))
                    {
                        foreach (XmlNode node in m_Node.ChildNodes)
                        {
                            if (node.LocalName == "FEM_SLAB_ELEMENT")
                            {
                                // The cursor is moved to the slab element and put back after that
                                // element's children have been scanned.
                                m_NodeBuffer = m_Node;
                                m_Node = node;

                                foreach (XmlNode nodex in node.ChildNodes)
                                {
                                    if (nodex.LocalName == "FEM_SLAB_ELEMENT_STYLE")
                                    {
                                        foreach (XmlElement elementx in nodex.ChildNodes)
                                        {
                                            if (elementx.LocalName == "FEM_AS_VALUES")
                                            {
                                                foreach (XmlElement elementz in elementx.ChildNodes)
                                                {
                                                    // Only FEM_AS_VALUE entries of type
                                                    // e_ADDITIONAL_PUNCHING_AREA are changed, and the
                                                    // break after handling one means each FEM_AS_VALUES
                                                    // block contributes at most one.
                                                    if (elementz.LocalName == "FEM_AS_VALUE" && this.GetAttributeValue<string>(elementz, "type") == "e_ADDITIONAL_PUNCHING_AREA")
                                                    {
                                                        efemID++;

                                                        m_FEM_Element = (XML_FEM_Element)m_model.Mesh.FEM_Elements[efemID];

                                                        // Inside the area, values below Roh receive the
                                                        // missing amount and values already at or above Roh
                                                        // are left as they are; any PosReinforcement other
                                                        // than Top or Bottom changes nothing.
                                                        if (m_FEM_Element.IsMeshInArea(point, dmin))
                                                        {
                                                            switch (m_model.PosReinforcement)
                                                            {
                                                                case AllPlanModel.ePosReinforcement.Top:
                                                                    double mindms;
                                                                    if (Roh > m_model.Mesh.FEM_Elements[efemID].xsiT)
                                                                    {
                                                                        // Example: Roh 12.5 and xsiT 8 write xsiT = 4.5,
                                                                        // formatted with the invariant culture set at the
                                                                        // start of Save.
                                                                        mindms = Roh - m_model.Mesh.FEM_Elements[efemID].xsiT;
                                                                        elementz.SetAttribute("xsiT", mindms.ToString());
                                                                    }
                                                                    
                                                                    if (Roh > m_model.Mesh.FEM_Elements[efemID].etaT)
                                                                    {
                                                                        mindms = Roh - m_model.Mesh.FEM_Elements[efemID].etaT;
                                                                        elementz.SetAttribute("etaT", mindms.ToString());
                                                                    }
                                                                    break;

                                                                case AllPlanModel.ePosReinforcement.Bottom:
                                                                    if (Roh > m_model.Mesh.FEM_Elements[efemID].xsiB)
                                                                    {
                                                                        mindms = Roh - m_model.Mesh.FEM_Elements[efemID].xsiB;
                                                                        elementz.SetAttribute("xsiB", mindms.ToString());
                                                                    }
                                                                    
                                                                    if (Roh > m_model.Mesh.FEM_Elements[efemID].etaB)
                                                                    {
                                                                        mindms = Roh - m_model.Mesh.FEM_Elements[efemID].etaB;
                                                                        elementz.SetAttribute("etaB", mindms.ToString());
                                                                    }
                                                                    break;
                                                            }
                                                        }
                                                        else
                                                        {
                                                            // Outside the area, both values for the chosen face
                                                            // are set to 0.
                                                            switch (m_model.PosReinforcement)
                                                            {
                                                                case AllPlanModel.ePosReinforcement.Top:
                                                                    elementz.SetAttribute("xsiT", "0");
                                                                    elementz.SetAttribute("etaT", "0");
                                                                    break;

                                                                case AllPlanModel.ePosReinforcement.Bottom:
                                                                    elementz.SetAttribute("xsiB", "0");
                                                                    elementz.SetAttribute("etaB", "0");
                                                                    break;
                                                            }
                                                        }
                                                        break;
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                                m_Node = m_NodeBuffer;
                            }
                        }
                    }
                }
            }
            else
            {
                // With no file, an empty file or no model, a minimal document is built from a
                // template. It holds a version element, MODEL_SECTION and one agent point at the
                // origin whose drawingId is a new GUID.
                string defaultxmlModelBuffer = "<noi:VERSION info_1='2011' info_2='2011.0' info_3='' />";
                string defaultxmlModel = "<?xml version='1.0' encoding='ISO-8859-1'?>" +
                                         "<noi:DOCUMENT xmlns:xsi='http://www.w3.org/2001/XMLSchema-instance' xmlns:noi='NOISchema.xsd' xmlns='NOISchema.xsd' xsi:schemaLocation='NOISchema.xsd NOISchema.xsd' >" +

                                         defaultxmlModelBuffer +
                                         "<noi:MODEL_SECTION>" +
                                            "<noi:ENGINEER_DALNONO_AGENT_POINT>" +
                                                "<noi:UUID drawingId='" + Guid.NewGuid().ToString() + "' elementId='0' />" +
                                                "<noi:COMMON_STYLE layerId='0' colorId='1' strokeId='1' penId='1' colorByLayer='false' strokeByLayer='false' penByLayer='false' byLayerAllowed='false' useConstructionLineMode='false' />" +
                                                "<noi:ENGINEER_DALNONO_AGENT_POINT_STYLE>" +
                                                    "<noi:INSERT_POINT x='0' y='0' z='0'/>" +
                                                "</noi:ENGINEER_DALNONO_AGENT_POINT_STYLE>" +
                                            "</noi:ENGINEER_DALNONO_AGENT_POINT>" +
                                         "</noi:MODEL_SECTION>" +

                                         "</noi:DOCUMENT>";
                // Single quotes become double quotes, and a line break follows every '>' so that
                // the saved file has one tag per line.
                defaultxmlModel = defaultxmlModel.Replace("'", '"'.ToString());
                defaultxmlModel = defaultxmlModel.Replace(">", ">\n");

                doc.LoadXml(defaultxmlModel);

                if (doc.OuterXml != "")
                {
                    // point is still the newly constructed PointD; only its Z is lowered by the
                    // slab's Co value before the rails are generated with angle 0.
                    point.Z -= baseModel.Geometry.Slab.Co.get_Value(Linear.mm);

                    XML_Arrangement xml_arrangementz2 = new XML_Arrangement(baseModel.CAD.StudRailList, baseModel.Arrangement.Combinations.Site);
                    doc2.LoadXml(xml_arrangementz2.GetXMLNementschek(point, 0));

                    if (doc2.OuterXml != "")
                    {
                        m_node = doc.CreateNode(XmlNodeType.Element, "noi:OWNED_BI_ELEMENTS", doc.DocumentElement.NamespaceURI);

                        for (int ii = 0; ii < doc2.DocumentElement.ChildNodes[0].ChildNodes.Count; ii++)
                        {
                            XmlNode nodetest = m_node.OwnerDocument.ImportNode(doc2.DocumentElement.ChildNodes[0].ChildNodes[ii], true);
                            m_node.AppendChild(nodetest);
                        }
                    }

                    // The template contains MODEL_SECTION and ENGINEER_DALNONO_AGENT_POINT, so
                    // these lookups set m_SECTION and then leave m_Node on the agent point.
                    if (GetChildNodes(doc.DocumentElement, "MODEL_SECTION"))
                        m_SECTION = m_Node;

                    if (GetChildNodes(m_SECTION, "ENGINEER_DALNONO_AGENT_POINT"))
                        m_Node.AppendChild(m_node);

                    // From here the steps match the update branch: replace FREEATTRIBUTES_STYLE,
                    // write up to five chunks, and insert the style before the agent point's style
                    // element.
                    m_NodeBuffer = m_Node;

                    if (GetChildNodes(m_Node, "FREEATTRIBUTES_STYLE"))
                        m_Node.ParentNode.RemoveChild(m_Node);

                    m_node = doc.CreateNode(XmlNodeType.Element, "noi:FREEATTRIBUTES_STYLE", doc.DocumentElement.NamespaceURI);

                    m_Node = m_node.AppendChild(doc.CreateNode(XmlNodeType.Element, "noi:FREEATTRIBUTES_SET", doc.DocumentElement.NamespaceURI));
                    string[] buffer = GetXMLSchemaString();
                    element = null;
                    for (int ii = 0; ii < buffer.Length; ii++)
                    {
                        element = (XmlElement)m_Node.AppendChild(doc.CreateNode(XmlNodeType.Element, "noi:ATTRIBUTE_STRING_TYPE", doc.DocumentElement.NamespaceURI));

                        if (ii == 0)
                            element.SetAttribute("nr", "1039");
                        else
                            element.SetAttribute("nr", (1040 + ii).ToString());

                        element.SetAttribute("value", buffer[ii]);
                        if (ii > 3) { break; }
                    }

                    m_Node = m_NodeBuffer;
                    if (GetChildNodes(m_Node, "ENGINEER_DALNONO_AGENT_POINT_STYLE"))
                        m_NodeBuffer.InsertBefore(m_node, m_Node);
                }
            }
            // Writes doc to filename, whether it was loaded or built from the template; the
            // culture is restored only afterwards, so every value above was formatted invariantly.
            doc.Save(filename);
            System.Threading.Thread.CurrentThread.CurrentCulture = bufferCultureInfo;
        }
    }
}
