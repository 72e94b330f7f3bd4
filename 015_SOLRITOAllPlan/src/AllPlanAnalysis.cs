/*
 * Builds a calculation XML document from a slab model. Analyze clones the model and runs Init,
 * which picks the column or wall containing the agent point and derives the reinforcement ratio,
 * case number, border code, design load and local opening coordinates. It then joins the strings
 * returned by the section writers into OutXml. Init leaves its choices in decisiveColumn,
 * decisiveWall and innerWallSide, and the section writers read them, so Init has to run first.
 * WallEndEdge and InternalCornerEdge turn a wall's direction into a four-character border code and
 * set its arrangement angle. WallLoad picks the nearest parallel line load, and the load section
 * may raise Requesting so a listener can choose the wall load.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Text;
using System.Windows;
using System.Xml;
using System.Xml.Linq;

using SOLRITO.AllPlan.Contracts;
using SOLRITO.Contracts;

using SellaVia;
using SellaVia.Math;

namespace SOLRITO.AllPlan
{
    /// <summary>
    /// Keeps state across one Analyze call in its fields: the clone, the chosen column or wall and
    /// the output builder. Analyze resets only the three decisive fields before each run.
    /// </summary>
    internal class AllPlanAnalysis : IRequesting
    {
        /// <summary>
        /// Raised from LOADS_getXML for wall cases 8 and 9 when Load_OK[8] is set. A handler may
        /// change the request's Answer and its "Result" parameter, which then become the design
        /// load.
        /// </summary>
        public event IRequesting.RequestingEventHandler Requesting;

        #region private Members

        /// <summary>
        /// Stays null until the first Analyze. Each run replaces it with a new builder, and OutXml
        /// returns an empty string while it is null.
        /// </summary>
        private StringBuilder outXml;
        /// <summary>
        /// Multiplied by the effective depth to give the chosen column's LimitMargin. With Dm = 210
        /// the margin is 5 × 210 = 1050.
        /// </summary>
        private int _marginLimit = 5;

        /// <summary>
        /// The first column in model.Columns whose Point_In accepts the agent point. It is null
        /// when no column matches.
        /// </summary>
        protected XML_Column decisiveColumn = null;
        /// <summary>
        /// Searched only when no column matched, so a column always takes precedence over a wall at
        /// the same point.
        /// </summary>
        protected XML_Wall decisiveWall = null;
        /// <summary>
        /// The other wall that meets the clicked wall at a corner (case 8). Its load fills slot 1
        /// of LineLoadNumber.
        /// </summary>
        protected XML_Wall innerWallSide = null;
        /// <summary>
        /// The reference point for the distance filters and the opening transforms: the column's
        /// Center when a column was chosen, otherwise the agent point.
        /// </summary>
        private PointD bufferPoint = null;

        /// <summary>
        /// The object returned by Clone. Init and the section writers read and write their results
        /// on this object, and the AnalysisModel property exposes it.
        /// </summary>
        private AllPlanModel analysisModel = null;
        private IApplicationService applicationService;

        #endregion

        #region Construction
        /// <summary>
        /// Standardkontruktor
        /// </summary>
        public AllPlanAnalysis() { }

        /// <summary>
        /// Kontruktor für die Analyse ohne den Assistenten
        /// </summary>
        public AllPlanAnalysis(IApplicationService applicationService)
        {
            this.applicationService = applicationService;
        }
        #endregion

        /// <summary>
        /// Returns an empty string before any Analyze, so callers never get null.
        /// </summary>
        public string OutXml
        {
            get
            {
                if (this.outXml == null)
                {
                    return string.Empty;
                }
                else
                {
                    return this.outXml.ToString();
                }
            }
        }
        public AllPlanModel AnalysisModel
        {
            get
            {
                return analysisModel;
            }
        }

        /// <summary>
        /// Die Berechnung
        /// </summary>
        /// <param name="model"></param>
        public bool Analyze(AllPlanModel model)
        {
            // Clones the input and clears the previous run's column and wall choices, so a column
            // found last time cannot leak into a run that clicks a wall. Init must come before the
            // section writers because they read Case, Border, Load and Mue from the clone.
            this.analysisModel = model.Clone() as AllPlanModel;
            this.decisiveColumn = null;
            this.decisiveWall = null;
            this.innerWallSide = null;
            Init(analysisModel);

            // The order of the appends below fixes the element order of the document. HEADER comes
            // first, then one SOLRITO_CALCULATION inside CALCULATION_LIST, then the two trailing
            // blocks.
            this.outXml = new StringBuilder();

            string strDummy = string.Empty;

            outXml.Append("<?xml version='1.0' encoding='ISO-8859-1'?>");
            outXml.Append("<DOCUMENT>");
            outXml.Append(HEADER_getXML());

            outXml.Append("<CALCULATION_LIST>");

            outXml.Append("<SOLRITO_CALCULATION>");

            // The Text element is written with an empty value.
            outXml.Append(XML.ValueString("Text", strDummy));

            // The geometry writers call GetValue_* helpers that write Concrete, Co, Cu and
            // SlabEffectiveHeight back onto the clone. LOADS_getXML may overwrite Load through the
            // Requesting event.
            outXml.Append(COMMON_getXML(analysisModel));
            outXml.Append(GEOMETRY_getXML(analysisModel));
            outXml.Append(LOADS_getXML());
            outXml.Append(LATTICE_BEAM_getXML());
            outXml.Append(STEEL_SHEAR_HEAD_getXML());
            outXml.Append(ARRANGEMENT_getXML());
            outXml.Append(CAD_getXML());

            outXml.Append("</SOLRITO_CALCULATION>");

            outXml.Append("</CALCULATION_LIST>");

            // MOVEX_CONFIG and ORDER_LIST sit outside CALCULATION_LIST but inside the DOCUMENT
            // root.
            outXml.Append(MOVEX_CONFIG_getXML());

            outXml.Append(ORDER_LIST_getXML());

            outXml.Append("</DOCUMENT>");

            // Assigning InnerXml parses the text, so an ill-formed result throws XmlException out
            // of Analyze. The parsed document itself is not kept.
            XmlDocument doc = new XmlDocument();
            doc.InnerXml = this.outXml.ToString();

            // Reaching this point returns true. Failures show up as exceptions rather than as
            // false.
            return true;
        }

        /// <summary>
        /// Initialisierung der Analyse
        /// </summary>
        private void Init(AllPlanModel model)
        {
            // Area1, Area2 and m are reused scratch values. In turn they hold summed top and
            // bottom reinforcement, the nearest corner distance, point-load sums, the contact
            // distance and the wall angle.
            double Area1 = 0d, Area2 = 0d;
            double m, xsi;
            double dmin, mue;
            int j;
            PointD InnenPunkt;
            PointD Output = new PointD();
            PointD CenterOutput = new PointD();
            int NumberOfRows = 0;


            //—————————————————————————————————————- DEFINITION Punkt fuer Randlast oder Stützenabstände——————————————————————————————————-
            if (model.AgentExists)
            {
                //—————————————————————————————— Globale Randlast —————————————————————————————-
                foreach (XML_Column ParamColumn in model.Columns)
                {
                    // The break keeps the first matching column, so overlapping columns resolve by
                    // list order.
                    if (ParamColumn.Point_In(model.AgentPoint))
                    {
                        this.decisiveColumn = ParamColumn;
                        // GetValue_Dm also stores the effective depth on model.SlabEffectiveHeight
                        // as a side effect.
                        ParamColumn.LimitMargin = this._marginLimit * GetValue_Dm(model);

                        break;
                    }
                }
                // Walls are searched only when no column contains the agent point.
                if (this.decisiveColumn == null)
                {
                    foreach (XML_Wall ParamWall in model.Walls)
                    {
                        if (ParamWall.Point_In(model.AgentPoint))
                        {
                            this.decisiveWall = ParamWall;  // Einlesen der angeklickten Wand
                            ParamWall.SetLeftRightSide(model.AgentPoint);  // Festlegen der Wand-Begrenzung
                            break;
                        }
                    }
                }
            }
            //——————————————————————————- Festlegen des Bearbeitungspunkts —————————————————————
            if (this.decisiveColumn != null)
            {
                // A chosen column's Center replaces the agent point, so distance filters measure
                // from the column rather than the clicked spot.
                this.bufferPoint = this.decisiveColumn.Center;
            }
            else
            {
                this.bufferPoint = model.AgentPoint;
            }

            // Minimale Bewehrung 0.15% der Deckenhöhe pro Oberfläche
            xsi = 0;
            m = 0;
            // Only FEM elements whose centers lie closer than 1000 units to bufferPoint count in
            // the sums below. NumberOfRows counts those elements.
            dmin = 1000;
            NumberOfRows = 0;

            // First pass: compares the summed top values (xsiT + etaT) with the summed bottom
            // values near the point to decide which face governs.
            foreach (XML_FEM_Element FemElement in model.Mesh.FEM_Elements)
            {
                if (System.Math.Sqrt(System.Math.Pow((this.bufferPoint.X - FemElement.Center.X), 2)
                + System.Math.Pow((this.bufferPoint.Y - FemElement.Center.Y), 2)) < dmin)
                {
                    Area1 = Area1 + FemElement.xsiT + FemElement.etaT;
                    Area2 = Area2 + FemElement.xsiB + FemElement.etaB;
                }
            }

            // A tie goes to the top face.
            if (Area1 >= Area2)
            {
                foreach (XML_FEM_Element FemElement in model.Mesh.FEM_Elements)
                {
                    if (System.Math.Sqrt(System.Math.Pow((this.bufferPoint.X - FemElement.Center.X), 2)
                        + System.Math.Pow((this.bufferPoint.Y - FemElement.Center.Y), 2)) < dmin)
                    {
                        // Each element adds, per direction, the larger of its own value and its
                        // region's DirXsiT or DirEtaT minimum. ReinforcementRegionNo is 1-based,
                        // hence the -1. For example, xsiT 3 with DirXsiT 5 adds 5, and etaT 6 with
                        // DirEtaT 4 adds 6, so this element contributes 11.
                        if (FemElement.xsiT > model.ReinforcementRegions[(int)(FemElement.ReinforcementRegionNo) - 1].DirXsiT)
                        {
                            xsi = xsi + FemElement.xsiT;
                        }
                        else
                        {
                            xsi = xsi + model.ReinforcementRegions[(int)(FemElement.ReinforcementRegionNo) - 1].DirXsiT;
                        }
                        if (FemElement.etaT > model.ReinforcementRegions[(int)(FemElement.ReinforcementRegionNo) - 1].DirEtaT)
                        {
                            xsi = xsi + FemElement.etaT;
                        }
                        else
                        {
                            xsi = xsi + model.ReinforcementRegions[(int)(FemElement.ReinforcementRegionNo) - 1].DirEtaT;
                        }
                        // Counts contributing elements so the sum can be averaged per element and
                        // direction in the Mue formula.
                        NumberOfRows = NumberOfRows + 1;
                    }
                }
                model.PosReinforcement = AllPlanModel.ePosReinforcement.Top;
            }
            else
            {
                foreach (XML_FEM_Element FemElement in model.Mesh.FEM_Elements)
                {
                    if (System.Math.Sqrt(System.Math.Pow((this.bufferPoint.X - FemElement.Center.X), 2)
                        + System.Math.Pow((this.bufferPoint.Y - FemElement.Center.Y), 2)) < dmin)

                    {
                        // Bottom-face mirror of the top branch, using xsiB/etaB and the region's
                        // DirXsiB/DirEtaB.
                        if (FemElement.xsiB > model.ReinforcementRegions[(int)(FemElement.ReinforcementRegionNo) - 1].DirXsiB)
                        {

                            xsi = xsi + FemElement.xsiB;
                        }
                        else
                        {
                            xsi = xsi + model.ReinforcementRegions[(int)(FemElement.ReinforcementRegionNo) - 1].DirXsiB;
                        }
                        if (FemElement.etaB > model.ReinforcementRegions[(int)(FemElement.ReinforcementRegionNo) - 1].DirEtaB)
                        {

                            xsi = xsi + FemElement.etaB;
                        }
                        else
                        {
                            xsi = xsi + model.ReinforcementRegions[(int)(FemElement.ReinforcementRegionNo) - 1].DirEtaB;
                        }
                        NumberOfRows = NumberOfRows + 1;

                    }
                }
                model.PosReinforcement = AllPlanModel.ePosReinforcement.Bottom;
            }
            // xsi grows only inside the counting loops, so passing this test implies NumberOfRows
            // > 0. Mue = xsi / (2 × Dm × rows) × 10. Two elements summing to 22 with Dm 200 give
            // 22 / 800 × 10 = 0.275. When the test fails, Mue keeps the cloned value and
            // Load_OK[4] is left untouched.
            if (xsi > 0.001)
            {
                AllPlanLoadXML.Load_OK[4] = true; // Alle Mindestbewehrungen 0.15 %
                model.Mue = (1 / (2 * this.GetValue_Dm(model) * NumberOfRows)) * xsi * (100 / 10);
            }
            //—————————————————————————- nur bei angeklickter Stuetze ausführen ——————————————————————————————————
            if (this.decisiveColumn != null)
            {
                //——————————————————————— Randabstand für die Stützen setzen ——————————————————-

                for (j = 0; j < model.SlabPoints.Count - 1; j++)
                {
                    //—————————————————————punkte der Decke
                    InnenPunkt = model.SlabPoints[model.SlabPoints.IndexOf(model.SlabPoints[j]) + 1];
                    
                    // Visits each slab edge from SlabPoints[j] to the following point. The edge
                    // from the last point back to the first is not visited by this loop.
                    switch (this.decisiveColumn.Typ)
                    {
                        case eTypColumn.Rectangle:
                        case eTypColumn.Polygon:
                            PointD nBuff = new PointD();

                            foreach (PointD buffPoint in this.decisiveColumn.Points)
                            {
                                // Finds the column corner nearest to the current edge line. The
                                // first corner seeds Area1, and later corners replace it only when
                                // strictly nearer.
                                m = Geo.Get_MinL_PointLine(model.SlabPoints[j], InnenPunkt, buffPoint, ref Output);

                                if (this.decisiveColumn.Points.IndexOf(buffPoint) == 0)
                                {
                                    Area1 = m;
                                    nBuff = buffPoint;
                                }
                                else
                                {
                                    if (m < Area1)
                                    {
                                        Area1 = m;
                                        nBuff = buffPoint;
                                    }
                                }
                            }

                            // Get_MinL_PointLine writes the foot point on the edge into its ref
                            // argument. CenterOutput receives the foot of the column center, and
                            // Output is recomputed for the chosen corner because the loop left it
                            // holding the last corner's foot.
                            mue = Geo.Get_MinL_PointLine(model.SlabPoints[j], InnenPunkt, this.decisiveColumn.Center, ref CenterOutput);
                            m = Geo.Get_MinL_PointLine(model.SlabPoints[j], InnenPunkt, nBuff, ref Output);
                            this.decisiveColumn.SetMarginRectangle(Output, nBuff, CenterOutput); // Achtung! Output = Punkt darauf nBuff = Einzelpunkt
                            break;

                        case eTypColumn.Circle:
                                // A circular column uses only the foot point of its center on the
                                // edge.
                                m = Geo.Get_MinL_PointLine(model.SlabPoints[j], InnenPunkt, this.decisiveColumn.Center, ref Output);
                                this.decisiveColumn.SetMarginCircle(Output);
                            break;
                    }
                }
                //—————————————————————— Umfang setzen im Uhrzeigersinn ———————————————————

                switch (this.decisiveColumn.Typ)
                {
                    case eTypColumn.Rectangle:
                    case eTypColumn.Polygon:
                        // Border is a four-character code. COLUMN_getXML reads index 0 as left, 1
                        // as right, 2 as top (O) and 3 as bottom (U), with "X" marking an edge.
                        model.Border = this.decisiveColumn.Border;

                        // Rectangles and polygons map inner, border and edge to cases 1, 2 or 3,
                        // and 4. Circles use 5, 6 and 7.
                        switch (this.decisiveColumn.Position)
                        {
                            case eColumnPosition.inner:
                                model.Case = 1;
                                break;
                            case eColumnPosition.border:
                                // An edge at index 2 or 3 gives case 2 with Ry = Rb. Otherwise the
                                // side edge gives case 3 with Rx = Rd. Substring(3, 1) needs a
                                // Border at least four characters long.
                                if (model.Border.Substring(2, 1) == "X" || model.Border.Substring(3, 1) == "X")
                                {
                                    model.Case = 2;
                                    model.Ry = this.decisiveColumn.Rb;
                                }
                                else
                                {
                                    model.Case = 3;
                                    model.Rx = this.decisiveColumn.Rd;
                                }
                                break;
                            case eColumnPosition.edge:
                                model.Case = 4;
                                model.Ry = this.decisiveColumn.Rb;
                                model.Rx = this.decisiveColumn.Rd;
                                break;
                        }
                        break;

                    case eTypColumn.Circle:
                        model.Border = this.decisiveColumn.Border;

                        switch (this.decisiveColumn.Position)
                        {
                            case eColumnPosition.inner:
                                model.Case = 5;
                                break;
                            case eColumnPosition.border:
                                // A circular column on a border is case 6 either way. The edge
                                // position only decides whether Rb or Rd goes into Ry.
                                model.Case = 6;

                                if (model.Border.Substring(2, 1) == "X" || model.Border.Substring(3, 1) == "X")
                                {
                                    model.Ry = this.decisiveColumn.Rb;
                                }
                                else
                                {
                                    model.Ry = this.decisiveColumn.Rd;
                                }
                                break;
                            case eColumnPosition.edge:
                                model.Case = 7;
                                model.Ry = this.decisiveColumn.Rb;
                                model.Rx = this.decisiveColumn.Rd;
                                break;
                        }
                        break;

                    // A column of type Wall becomes case 8 with edges left and top.
                    case eTypColumn.Wall:
                        model.Case = 8;
                        model.Border = "X-X-";
                        break;
                }

                // This branch runs only with a column chosen, so the flag is set to true here.
                AllPlanLoadXML.Load_OK[1] = this.decisiveColumn != null;
                //————————————————————————————————- Bemessungslast ——————————————————————————————-
                Area1 = 0d;
                Area2 = 0d;

                // Sums Max and Min of every point load inside the column. The design load is the
                // larger magnitude: Max 300 and Min -450 give Load 450.
                foreach (XML_PointLoad ParamPointLoad in model.PointLoads)
                {
                    if (this.decisiveColumn.Point_In(ParamPointLoad.Point))
                    {
                        Area1 = Area1 + ParamPointLoad.Max;
                        Area2 = Area2 + ParamPointLoad.Min;
                        AllPlanLoadXML.Load_OK[3] = true;
                    }
                }
                model.Load = System.Math.Max(System.Math.Abs(Area1), System.Math.Abs(Area2));

                //—————————————-Loch Trafo —————————————
                foreach (IXML_Opening buffPara in model.Openings)
                {
                    ((XML_Opening)buffPara).SetLocal(this.decisiveColumn.Center, this.decisiveColumn.RotationAngle);
                }
            }
            else
            //—————————————————————————————- Wand angeklickt ——————————————————————————————
            if (decisiveWall != null)
            {
                // Starts as a wall end (case 9, edge at top). A touching second wall below
                // switches it to case 8.
                model.Case = 9;
                model.Border = "X---";

                foreach (XML_Wall ParamWall in model.Walls)
                {
                    // Reference comparison, so only the clicked wall instance itself is skipped.
                    if (ParamWall != decisiveWall)
                    {
                        //Bestimmung der Kontaktstelle
                        Area1 = System.Math.Min(
                            System.Math.Sqrt(
                                System.Math.Pow((model.AgentPoint.X - ParamWall.StartPoint.X), 2) +
                                System.Math.Pow((model.AgentPoint.Y - ParamWall.StartPoint.Y), 2)),
                                System.Math.Sqrt(
                                System.Math.Pow((model.AgentPoint.X - ParamWall.EndPoint.X), 2) +
                                System.Math.Pow((model.AgentPoint.Y - ParamWall.EndPoint.Y), 2)));

                        // Area1 is the distance from the agent point to the nearer end of the
                        // other wall. Only walls within twice the clicked wall's Height qualify:
                        // Height 250 allows 500.
                        if (Area1 <= 2 * decisiveWall.Height) // berührende Wände
                        {
                            if (decisiveWall.TouchWallToWall(ParamWall)) // berührende Wände
                            {
                                // When Load_OK[0] is set, the clicked wall's width is capped at
                                // twice the slab depth. With depth 180, a 400-wide wall becomes
                                // 360.
                                if (AllPlanLoadXML.Load_OK[0] && decisiveWall.Width > 2 * model.Slab_depth)
                                {
                                    // falls normale Deckenstützung vorliegt und Wandbreite > 2h
                                    decisiveWall.Width = 2 * model.Slab_depth; //
                                }
                                // Angle in degrees between the two wall lines. The three ranges
                                // below decide the same case and border.
                                Area1 = Geo.AngleBetweenTwoLines_DEG(
                                    ParamWall.StartPoint.X, ParamWall.StartPoint.Y, ParamWall.EndPoint.X, ParamWall.EndPoint.Y,
                                    decisiveWall.StartPoint.X, decisiveWall.StartPoint.Y, decisiveWall.EndPoint.X, decisiveWall.EndPoint.Y);

                                if (Math.Abs(Area1 - 90) <= 2.5)
                                {    // innerer Treffer 
                                    model.Case = 8;
                                    model.Border = "X-X-";
                                }
                                else if (Math.Abs(Area1 - 90) <= 10)
                                {    // abgewinkelter Treffer
                                     // genauere Abklärung über die Seiten der Anpralllast nach Richtung (innen|außen)??
                                    model.Case = 8;
                                    model.Border = "X-X-";
                                }
                                else
                                {    // untypischer Treffer
                                    model.Case = 8;
                                    model.Border = "X-X-";
                                }
                                // This holds after any of the three branches above, so each
                                // touching wall runs the corner setup.
                                if (model.Case == 8)
                                {
                                    double CutX = 0d;
                                    double CutY = 0d;
                                    PointD potencialPoint = new PointD();
                                    // Each touching wall overwrites innerWallSide, so the last
                                    // touching wall in model.Walls is the one used for load slot
                                    // 1.
                                    innerWallSide = ParamWall;

                                    // Fills CutX/CutY with the intersection of the two wall lines.
                                    // The return value is not checked here.
                                    Geo.IsCutLines_Vector(
                                        decisiveWall.StartPoint.X,
                                        decisiveWall.StartPoint.Y,
                                        decisiveWall.EndPoint.X,
                                        decisiveWall.EndPoint.Y,
                                        ParamWall.StartPoint.X,
                                        ParamWall.StartPoint.Y,
                                        ParamWall.EndPoint.X,
                                        ParamWall.EndPoint.Y,
                                        ref CutX,
                                        ref CutY);

                                    // potencialPoint is the end of the other wall farther from the
                                    // intersection, i.e. its free end.
                                    if (System.Math.Sqrt(Math.Pow((ParamWall.StartPoint.X - CutX), 2) + Math.Pow((ParamWall.StartPoint.Y - CutY), 2)) >
                                        System.Math.Sqrt(Math.Pow((ParamWall.EndPoint.X - CutX), 2) + Math.Pow((ParamWall.EndPoint.Y - CutY), 2)))
                                    {
                                        potencialPoint = ParamWall.StartPoint;
                                    }
                                    else
                                    {
                                        potencialPoint = ParamWall.EndPoint;
                                    }

                                    // Projects the free end onto the normal (-sin, cos) of the
                                    // clicked wall's rotation. A negative value puts it on the
                                    // right side, which sets InternalCornerside.
                                    if (-System.Math.Sin(decisiveWall.RotationAngle) * (potencialPoint.X - CutX) +
                                        System.Math.Cos(decisiveWall.RotationAngle) * (potencialPoint.Y - CutY) < 0)
                                    {
                                        model.Border = "X--X";
                                        decisiveWall.InternalCornerside = XML_Wall.eSide.right;
                                    }
                                    else
                                    {
                                        decisiveWall.InternalCornerside = XML_Wall.eSide.left;
                                    }

                                    // Replaces the Border set just above, so only
                                    // InternalCornerside survives from the side test.
                                    model.Border = InternalCornerEdge(decisiveWall, ParamWall);
                                }
                            }
                        }
                    }
                }

                // Only a wall with no touching neighbour reaches WallEndEdge. WallEndEdge also
                // sets the wall's ArrangementAngle.
                if (model.Case == 9)
                {
                    model.Border = this.WallEndEdge(model, decisiveWall);
                }

                // Set before WallLoad, which clears it when no parallel line load is found or an
                // exception occurs.
                AllPlanLoadXML.Load_OK[8] = true;

                // Case 8 fills LineLoadNumber slot 0 for the clicked wall and slot 1 for
                // innerWallSide. Case 9 fills only slot 0, matching the sums in the WallLoad_*
                // properties.
                switch (model.Case)
                {
                    case 8:
                        WallLoad(0, model.Walls.IndexOf(decisiveWall), model);
                        WallLoad(1, model.Walls.IndexOf(innerWallSide), model);
                        break;
                    case 9:
                        WallLoad(0, model.Walls.IndexOf(decisiveWall), model);
                        break;
                }

                AllPlanLoadXML.Load_OK[2] = true;

                //—————————————-Loch Trafo —————————————
                foreach (XML_Opening ParamOpening in model.Openings)
                {
                    // Openings are made local to bufferPoint with no rotation. Their midpoints are
                    // then turned by the negated ArrangementAngle from WallEndEdge or
                    // InternalCornerEdge and written back to XM/YM.
                    ParamOpening.SetLocal(this.bufferPoint, 0);
                    PointD p = new PointD(ParamOpening.XM, ParamOpening.YM);
                    Geo.DrivePoint_RAD(p, new PointD(), -this.decisiveWall.ArrangementAngle);
                    ParamOpening.XM = p.X;
                    ParamOpening.YM = p.Y;
                }
            }
            else
            //———————————Nichts angeklickt———————————---
            {
                //———————————Stützungslast———————————————-
                if (model.PointLoads.Count > 0)
                {
                    // With nothing clicked, point loads within 200 units of the agent point are
                    // summed. Loads at distances 150 and 250 contribute only the first.
                    Area1 = 0d;
                    Area2 = 0d;

                    foreach (XML_PointLoad ParamPointLoad in model.PointLoads)
                    {
                        m = System.Math.Sqrt(
                            System.Math.Pow((this.bufferPoint.X - ParamPointLoad.Point.X), 2) +
                            System.Math.Pow((this.bufferPoint.Y - ParamPointLoad.Point.Y), 2));

                        if (m < 200)
                        {
                            Area1 = Area1 + ParamPointLoad.Max;
                            Area2 = Area2 + ParamPointLoad.Min;
                            AllPlanLoadXML.Load_OK[3] = true;
                        }
                    }
                    // The larger magnitude of the Max and Min sums becomes the design load. With
                    // no point loads, Load keeps its cloned value.
                    model.Load = System.Math.Max(System.Math.Abs(Area1), System.Math.Abs(Area2));
                }
                //————————————————————————————————— Lochtransformation ————————————————————————
                foreach (IXML_Opening ParamOpening in model.Openings)
                {
                    ((XML_Opening)ParamOpening).SetLocal(this.bufferPoint, 0);
                }
            }
        }

        /// <summary>
        /// Bestimmung des Randes für eine endenden Wand
        /// </summary>
        /// <param name="model">Das aktuelle Modell</param>
        /// <param name="decisiveWall">Die angeklickte Wand</param>
        /// <returns>den Rand in der Form </returns>
        private string WallEndEdge(AllPlanModel model, XML_Wall decisiveWall)
        {
            // Zuerst die Wandstartpunkt bestimmen.
            // Der Startpunkt wird bestimmt von dem Punkt der am weitesten vom Agentpunkt entfernt ist.
            // Der Endpunkt ist entsprechend der andere Punkt.
            PointD startPoint = new PointD();
            // The wall end nearer the agent point becomes endPoint, so vWall points toward the end
            // that was clicked. Start (0,0), end (1000,0) and agent (950,0) give vWall = (1000,0).
            PointD endPoint = new PointD();
            PointD agentPoint = model.AgentPoint;

            if (Geo.Distance(agentPoint, decisiveWall.StartPoint)> Geo.Distance(agentPoint, decisiveWall.EndPoint))
            {
                // Der Abstand des Agentpunktes von dem Startpunkt ist größer als der Abstand vom Endpunkt.
                // Es wird angenommen das die Wand in dem Agentpunkt endet -> "EndWallPoint"
                startPoint = decisiveWall.StartPoint;
                endPoint = decisiveWall.EndPoint;
            }
            else
            {
                // Der Abstand des Agentpunktes vom Startpunkt ist kleiner als vom Endpunkt.
                // Entsprechend wird angenommen das die Wand im Startpunkt endet --> "Start WallPoint"
                endPoint = decisiveWall.StartPoint;
                startPoint = decisiveWall.EndPoint;
            }

            // Winkel der Wand ermitteln.
            const double EPSILON = 0.0001;
            Vector2D startVector = new Vector2D(startPoint);
            Vector2D vWall = new Vector2D(endPoint) - startVector;

            Vector2D newOriginalVector = new Vector2D(0,0);
            // Each test uses a pair of diagonal bounds spanning a 90° sector. The first is between
            // (1,1) and (-1,1). The bounds are turned by opposite EPSILON so neighbouring sectors
            // overlap slightly on the diagonals, and the first matching sector wins.
            Vector2D rectangleRight = new Vector2D(1,1);
            Vector2D rectangleLeft = new Vector2D(-1,1);

            rectangleRight.Rotate(-EPSILON);
            rectangleLeft.Rotate(EPSILON);

            //Die Wand geht nach rechts -> Die Last kommt von links
            if (VectorGeo.PointOnPlane2D(vWall, newOriginalVector, rectangleRight, rectangleLeft))
            {
                // Angle is in degrees and the result is stored in radians relative to the sector's
                // centre: a vWall at 100° gives (100 - 90) × π/180 ≈ 0.1745.
                decisiveWall.ArrangementAngle = (vWall.Angle - 90.0) * Math.PI / 180.0;
                return "---X";
            }

            // Die Wand geht nach unten -> Die Last kommt von oben
            rectangleRight = new Vector2D(-1, 1);
            // Second sector, between (-1,1) and (-1,-1), centred on 180°.
            rectangleLeft = new Vector2D(-1, -1);
            rectangleRight.Rotate(-EPSILON);
            rectangleLeft.Rotate(EPSILON);
            if (VectorGeo.PointOnPlane2D(vWall, newOriginalVector, rectangleRight, rectangleLeft))
            {
                decisiveWall.ArrangementAngle = (vWall.Angle - 180.0) * Math.PI / 180.0;
                return "-X--";
            }

            // Die Wand geht nach links -> Die Last kommt von rechts
            rectangleRight = new Vector2D(-1, -1);
            // Third sector, between (-1,-1) and (1,-1), centred on 270°.
            rectangleLeft = new Vector2D(1, -1);
            rectangleRight.Rotate(-EPSILON);
            rectangleLeft.Rotate(EPSILON);
            if (VectorGeo.PointOnPlane2D(vWall, newOriginalVector, rectangleRight, rectangleLeft))
            {
                decisiveWall.ArrangementAngle = (vWall.Angle - 270.0) * Math.PI / 180.0;
                return "--X-";
            }

            // Die Wand geht nach oben -> Die Last kommt von unten
            rectangleRight = new Vector2D(1, -1);
            // Fourth sector, between (1,-1) and (1,1), centred on 0°. ArrangementAngle is just the
            // vWall angle in radians.
            rectangleLeft = new Vector2D(1, 1);
            rectangleRight.Rotate(-EPSILON);
            rectangleLeft.Rotate(EPSILON);
            if (VectorGeo.PointOnPlane2D(vWall, newOriginalVector, rectangleRight, rectangleLeft))
            {
                decisiveWall.ArrangementAngle = (vWall.Angle - 0.0) * Math.PI / 180.0;
                return "X---";
            }
            
            // When no sector matches, the top-edge code is returned and ArrangementAngle is left
            // unchanged.
            return "X---";
        }


        /// <summary>
        /// Classifies the corner formed by two walls by the direction of the bisector between their
        /// free ends. It returns one of four two-edge codes and sets decisiveWall.ArrangementAngle
        /// relative to the sector's centre.
        /// </summary>
        private string InternalCornerEdge(XML_Wall decisiveWall, XML_Wall wall)
        {
            double dummyCutX = 0;
            double dummyCutY = 0;

            PointD potentialPointWall1 = new PointD();
            PointD potentialPointWall2 = new PointD();

            // Without an intersection, "X-X-" is returned and ArrangementAngle is not touched.
            if (!Geo.IsCutLines_Vector(
                                decisiveWall.StartPoint.X,
                                decisiveWall.StartPoint.Y,
                                decisiveWall.EndPoint.X,
                                decisiveWall.EndPoint.Y,
                                wall.StartPoint.X,
                                wall.StartPoint.Y,
                                wall.EndPoint.X,
                                wall.EndPoint.Y,
                                ref dummyCutX,
                                ref dummyCutY))
            {
                return "X-X-"; // SOLLTE NIE PASSIEREN*
            }

            PointD cuttingPoint = new PointD(dummyCutX, dummyCutY);

            // 1.: Bestimme die Wandpunkte P1 & P2, welche vom Schnittpunkt S am weitesten entfernt liegen. Also quasi die weiter außen liegenden.
            if (Geo.Distance(cuttingPoint, decisiveWall.StartPoint) > Geo.Distance(cuttingPoint, decisiveWall.EndPoint))
            {
                potentialPointWall1 = decisiveWall.StartPoint;
            }
            else
            {
                potentialPointWall1 = decisiveWall.EndPoint;
            }

            if (Geo.Distance(cuttingPoint, wall.StartPoint) > Geo.Distance(cuttingPoint, wall.EndPoint))
            {
                potentialPointWall2 = wall.StartPoint;
            }
            else
            {
                potentialPointWall2 = wall.EndPoint;
            }

            // 2.: Bestimme den Bisektor dieses Winkels von P1 und P2 mit der aktuellen Wand

            Vector2D vector_WallOrigin = new Vector2D(cuttingPoint);
            Vector2D vector_Wall1 = new Vector2D(potentialPointWall1);
            Vector2D vector_Wall2 = new Vector2D(potentialPointWall2);

            // Both arms are made relative to the intersection, so the bisector points into the
            // corner between the walls.
            vector_Wall1 = vector_Wall1 - vector_WallOrigin;
            vector_Wall2 = vector_Wall2 - vector_WallOrigin;
            Vector2D vector_Bisector = VectorGeo.BisectorsOfAnAngle(vector_Wall1, vector_Wall2);

            // 3.: Bestimme den Winkel des Bisektors und den entsprechenden Prozedur
            const double EPSILON = 0.0001;
            Vector2D originVector = new Vector2D(0, 0);

            // The sectors here are bounded by the axes, starting with 0° to 90°. Arms along +x and
            // +y give a 45° bisector, ArrangementAngle 0 and the code "-XX-".
            Vector2D rectangleRight = new Vector2D(1, 0);
            Vector2D rectangleLeft = new Vector2D(0, 1);

            rectangleRight.Rotate(-EPSILON);
            rectangleLeft.Rotate(EPSILON);

            if (VectorGeo.PointOnPlane2D(vector_Bisector, originVector, rectangleRight, rectangleLeft))
            {
                decisiveWall.ArrangementAngle = (vector_Bisector.Angle - 45) * (Math.PI / 180.0);
                return "-XX-";
            }

            // The 90° to 180° sector is centred on 135° and yields edges left and top.
            rectangleRight = new Vector2D(0, 1);
            rectangleLeft = new Vector2D(-1, 0);

            rectangleRight.Rotate(-EPSILON);
            rectangleLeft.Rotate(EPSILON);

            if (VectorGeo.PointOnPlane2D(vector_Bisector, originVector, rectangleRight, rectangleLeft))
            {
                decisiveWall.ArrangementAngle = (vector_Bisector.Angle - 135) * (Math.PI / 180.0);
                return "X-X-";
            }

            // The 180° to 270° sector is centred on 225° and yields edges left and bottom.
            rectangleRight = new Vector2D(-1, 0);
            rectangleLeft = new Vector2D(0, -1);

            rectangleRight.Rotate(-EPSILON);
            rectangleLeft.Rotate(EPSILON);

            if (VectorGeo.PointOnPlane2D(vector_Bisector, originVector, rectangleRight, rectangleLeft))
            {
                decisiveWall.ArrangementAngle = (vector_Bisector.Angle - 225) * (Math.PI / 180.0);
                return "X--X";
            }

            // The 270° to 360° sector is centred on 315° and yields edges right and bottom.
            rectangleRight = new Vector2D(0, -1);
            rectangleLeft = new Vector2D(1, 0);

            rectangleRight.Rotate(-EPSILON);
            rectangleLeft.Rotate(EPSILON);

            if (VectorGeo.PointOnPlane2D(vector_Bisector, originVector, rectangleRight, rectangleLeft))
            {
                decisiveWall.ArrangementAngle = (vector_Bisector.Angle - 315) * (Math.PI / 180.0);
                return "-X-X";
            }
            // A bisector matching none of the four sectors falls back to "X-X-" with
            // ArrangementAngle unchanged.
            return "X-X-";
        }

        /// <summary>
        /// number selects the LineLoadNumber slot (0 for the clicked wall, 1 for the corner wall).
        /// wallNumber is the wall's index in model.Walls, read before the try block.
        /// </summary>
        private void WallLoad(byte number, int wallNumber, AllPlanModel model)
        {
            double m;
            double dmin = 0d;
            bool found = false;
            PointD OutPut = new PointD();

            IXML_Wall wall = model.Walls[wallNumber];

            try
            {
                foreach (XML_LineLoad ParamLineload in model.LineLoads)
                {
                    // A line load counts as parallel to the wall when the angle between their
                    // lines is under 2 degrees.
                    m = Geo.AngleBetweenTwoLines_DEG(
                        ParamLineload.StartPoint.X,
                        ParamLineload.StartPoint.Y,
                        ParamLineload.EndPoint.X,
                        ParamLineload.EndPoint.Y,
                        wall.StartPoint.X,
                        wall.StartPoint.Y,
                        wall.EndPoint.X,
                        wall.EndPoint.Y);

                    if (m < 2)
                    {
                        // The first parallel load sets the reference distance.
                        if (!found)
                        {
                            found = true;
                            // Takes the smaller of the two endpoint distances to the agent point.
                            // OutPut keeps the nearer endpoint.
                            dmin = Geo.Distance(ParamLineload.StartPoint.X, ParamLineload.StartPoint.Y, model.AgentPoint.X, model.AgentPoint.Y);
                            m = Geo.Distance(ParamLineload.EndPoint.X, ParamLineload.EndPoint.Y, model.AgentPoint.X, model.AgentPoint.Y);

                            if (m < dmin)
                            {
                                dmin = m;
                                OutPut = ParamLineload.EndPoint;
                            }
                            else
                            {
                                OutPut = ParamLineload.StartPoint;
                            }

                            // The slot stores the list position of the chosen load, later read by
                            // LOADS_getXML through the WallLoad_* properties.
                            model.LineLoadNumber[number] = model.LineLoads.IndexOf(ParamLineload);
                        }
                        else
                        {
                            // Later parallel loads replace the choice only when one of their
                            // endpoints is strictly nearer, so ties keep the earlier load.
                            m = Geo.Distance(ParamLineload.StartPoint.X, ParamLineload.StartPoint.Y, model.AgentPoint.X, model.AgentPoint.Y);
                            if (m < dmin)
                            {
                                dmin = m;
                                OutPut = ParamLineload.StartPoint;
                                model.LineLoadNumber[number] = model.LineLoads.IndexOf(ParamLineload);
                            }
                            m = Geo.Distance(ParamLineload.EndPoint.X, ParamLineload.EndPoint.Y, model.AgentPoint.X, model.AgentPoint.Y);
                            if (m < dmin)
                            {
                                dmin = m;
                                OutPut = ParamLineload.EndPoint;
                                model.LineLoadNumber[number] = model.LineLoads.IndexOf(ParamLineload);
                            }
                        }
                    }
                }
                // No parallel load, or an index past the end of LineLoads, leaves no usable load;
                // Load_OK[8] then marks the wall load as missing.
                if (found && model.LineLoadNumber[number] < model.LineLoads.Count)
                {
                    ((XML_LineLoad)model.LineLoads[model.LineLoadNumber[number]]).LoadCalculation(OutPut, this.decisiveWall.Width);
                }
                else
                {
                    AllPlanLoadXML.Load_OK[8] = false;
                }
            }
            catch (System.Exception e)
            {
                // Any exception is shown in a WPF message box and the wall-load flag is cleared.
                // Analyze then carries on, and LOADS_getXML skips the distribution request.
                System.Windows.MessageBox.Show(e.Message);
                AllPlanLoadXML.Load_OK[8] = false;
            }
        }

        /// <summary>
        /// Returns the smallest top tensile distance (xsiT or etaT) over the regions of all FEM
        /// elements and stores it on model.Co. Regions (30, 35) and (25, 40) give 25. Only the
        /// first element's region number is range-checked. With no elements the current model.Co is
        /// returned unchanged.
        /// </summary>
        private double GetValue_co(AllPlanModel model)
        {
            if (model.Mesh.FEM_Elements.Count > 0 && model.Mesh.FEM_Elements[0].ReinforcementRegionNo <= model.ReinforcementRegions.Count && model.Mesh.FEM_Elements[0].ReinforcementRegionNo > 0)
            {
                IXML_ReinforcementRegion cBuff = model.ReinforcementRegions[model.Mesh.FEM_Elements[0].ReinforcementRegionNo - 1];
                model.Co = System.Math.Min(cBuff.DistTensileReinfXsiT, cBuff.DistTensileReinfEtaT);

                for (int i = 1; i < model.Mesh.FEM_Elements.Count; i++)
                {
                    cBuff = model.ReinforcementRegions[model.Mesh.FEM_Elements[i].ReinforcementRegionNo - 1];
                    model.Co = System.Math.Min(model.Co, System.Math.Min(cBuff.DistTensileReinfXsiT, cBuff.DistTensileReinfEtaT));
                }
            }
            return model.Co;
        }
        /// <summary>
        /// Bottom counterpart: the minimum of DistTensileReinfXsiB/EtaB over all elements' regions,
        /// stored on model.Cu. The same first-element check applies.
        /// </summary>
        private double GetValue_cu(AllPlanModel model)
        {
            if (model.Mesh.FEM_Elements.Count > 0 && model.Mesh.FEM_Elements[0].ReinforcementRegionNo <= model.ReinforcementRegions.Count && model.Mesh.FEM_Elements[0].ReinforcementRegionNo > 0)
            {
                IXML_ReinforcementRegion cBuff = model.ReinforcementRegions[model.Mesh.FEM_Elements[0].ReinforcementRegionNo - 1];
                model.Cu = System.Math.Min(cBuff.DistTensileReinfXsiB, cBuff.DistTensileReinfEtaB);

                for (int i = 1; i < model.Mesh.FEM_Elements.Count; i++)
                {
                    cBuff = model.ReinforcementRegions[model.Mesh.FEM_Elements[i].ReinforcementRegionNo - 1];
                    model.Cu = System.Math.Min(model.Cu, System.Math.Min(cBuff.DistTensileReinfXsiB, cBuff.DistTensileReinfEtaB));
                }
            }
            return model.Cu;
        }
        /// <summary>
        /// Inserts a space after the first character of each material name, so "C30/37" becomes "C
        /// 30/37". It keeps the string that sorts first by string.Compare across all elements'
        /// materials.
        /// </summary>
        private string GetValue_Concrete(AllPlanModel model)
        {
            if (model.Mesh.FEM_Elements.Count > 0 && model.Mesh.FEM_Elements[0].MaterialNo <= model.Material.Count && model.Mesh.FEM_Elements[0].MaterialNo > 0)
            {
                IXML_Material mBuff = model.Material[model.Mesh.FEM_Elements[0].MaterialNo - 1];
                model.Concrete = $"{mBuff.Name.Substring(0, 1)} {mBuff.Name.Substring(1)}";

                for (int i = 1; i < model.Mesh.FEM_Elements.Count; i++)
                {
                    mBuff = model.Material[model.Mesh.FEM_Elements[i].MaterialNo - 1];
                    string sBuff = $"{mBuff.Name.Substring(0, 1)} {mBuff.Name.Substring(1)}";
                    if (string.Compare(sBuff, model.Concrete) < 0)
                    {
                        model.Concrete = sBuff;
                    }
                }
            }
            return model.Concrete;
        }
        /// <summary>
        /// Dm = max(0, h - max(cu + 15, 30)). With h = 250 and cu = 25, that is 250 - 40 = 210;
        /// with cu = 10 the 30 floor applies, giving 220. Each call recomputes cu and writes both
        /// Cu and SlabEffectiveHeight.
        /// </summary>
        private double GetValue_Dm(AllPlanModel model)
        {
            model.SlabEffectiveHeight = System.Math.Max(0, (model.Slab_depth - (System.Math.Max(GetValue_cu(model) + 15, 30))));
            return (model.SlabEffectiveHeight);
        }


        /// <summary>
        /// Erzeugen der Xml-Datei im InnerXml-Property
        /// </summary>
        public string HEADER_getXML()
        {
            // Each section writer builds its own local builder, which shadows the outXml field.
            // The field is touched only by Analyze.
            StringBuilder outXml = new StringBuilder();

            string Pr_00 = string.Empty;
            string Pr_01 = string.Empty;
            string Pr_02 = string.Empty;
            string Ad_01 = string.Empty;
            string Ad_02 = string.Empty;
            string Pr_Nr = string.Empty;

            outXml.Append("<HEADER>");

            // GetEntryAssembly is null when the process was entered from unmanaged code. The
            // executing assembly's version is used instead.
            if (Assembly.GetEntryAssembly() != null)
            {
                outXml.Append("<Version HDB='" + Assembly.GetEntryAssembly().GetName().Version.ToString() + "'/>");
            }
            else
            {
                outXml.Append("<Version HDB='" + Assembly.GetExecutingAssembly().GetName().Version.ToString() + "'/>");
            }

            outXml.Append("<Project>");

            // All project and address fields are written with empty values.
            outXml.Append(XML.ValueString("BP_0", Pr_00));
            outXml.Append(XML.ValueString("BP_1", Pr_01));
            outXml.Append(XML.ValueString("BP_2", Pr_02));
            outXml.Append(XML.ValueString("Adr_0", Ad_01));
            outXml.Append(XML.ValueString("Adr_1", Ad_02));
            outXml.Append(XML.ValueString("PrNr", Pr_Nr));

            outXml.Append("</Project>");

            outXml.Append("</HEADER>");

            return outXml.ToString();
        }

        /// <summary>
        /// DesignCode is written only for a non-empty Norm, and the case number only when Init
        /// assigned a positive Case. Count is the fixed text "1".
        /// </summary>
        public string COMMON_getXML(AllPlanModel model)
        {
            StringBuilder outXml = new StringBuilder();

            string strComment = string.Empty;
            string strCount = "1";

            outXml.Append("<Common>");

            outXml.Append(XML.ValueString("Comment", strComment));

            if (model.Norm != null)
            {
                if (model.Norm.Length > 0)
                {
                    outXml.Append(XML.ValueString("DesignCode", model.Norm));
                }
            }

            outXml.Append(XML.ValueString("Count", strCount));

            if (model.Case > 0)
            {
                outXml.Append(XML.ValueString("UnitCase ", model.Case.ToString()));
            }

            outXml.Append("</Common>");

            return outXml.ToString();
        }

        /// <summary>
        /// The slab, column and openings parts appear in that order inside Geometry.
        /// </summary>
        public string GEOMETRY_getXML(AllPlanModel model)
        {
            StringBuilder outXml = new StringBuilder();

            outXml.Append("<Geometry>");

            outXml.Append(SLAB_getXML(model));
            outXml.Append(COLUMN_getXML(model));
            outXml.Append(OPENINGS_getXML(model));

            outXml.Append("</Geometry>");

            return outXml.ToString();
        }

        public string SLAB_getXML(AllPlanModel model)
        {
            StringBuilder outXml = new StringBuilder();

            // Stores the chosen concrete on the model before the slab values are written.
            model.Concrete = this.GetValue_Concrete(model);

            if (model.Concrete == null)
            {
                model.Concrete = model.Concrete;
            }

            outXml.Append("<Slab>");

            // Each numeric value is written only above 0.001, so zero or negative values are left
            // out rather than emitted as zero.
            if (model.Slab_depth > 0.001)
            {
                outXml.Append(XML.ValueString("h", model.Slab_depth.ToString()));
            }

            double strDummy = GetValue_co(model);

            if (strDummy > 0.001)
            {
                outXml.Append(XML.ValueString("co", strDummy.ToString()));
            }

            strDummy = GetValue_cu(model);

            if (strDummy > 0.001)
            {
                outXml.Append(XML.ValueString("cu", strDummy.ToString()));
            }

            string strBuff = null;
            // Recomputed here, giving the same result as above for an unchanged model.
            strBuff = GetValue_Concrete(model);

            if (strBuff != null)
            {
                if (strBuff.Length > 0)
                {
                    outXml.Append(XML.ValueString("Concrete", strBuff));
                }
            }

            // GetValue_Dm is evaluated three times, each recomputing Cu and SlabEffectiveHeight.
            // Dm and DmY carry the same value.
            if (GetValue_Dm(model) > 0.001)
            {
                outXml.Append(XML.ValueString("Dm", GetValue_Dm(model).ToString()));
                outXml.Append(XML.ValueString("DmY", GetValue_Dm(model).ToString()));
            }

            outXml.Append("<Reinf_rho>");

            // Mue comes from Init's reinforcement averaging and is written only when above 0.001.
            if (model.Mue > 0.001)
            {
                outXml.Append(XML.ValueString("Rho", model.Mue.ToString()));
            }

            outXml.Append("</Reinf_rho>");

            // The area and bar containers are written empty.
            outXml.Append("<ReinfArea>");
            outXml.Append("</ReinfArea>");

            outXml.Append("<ReinfBarCountAndDiameter>");
            outXml.Append("</ReinfBarCountAndDiameter>");

            outXml.Append("<ReinfBarDistanceAndDiameter>");
            outXml.Append("</ReinfBarDistanceAndDiameter>");

            outXml.Append("</Slab>");

            return outXml.ToString();
        }

        /// <summary>Erzeugt den Stützen-Abschnitt für die angeklickte Stütze oder Wand.</summary>
        /// <param name="model">Das aktuelle Modell</param>
        /// <returns>Das gesammte XML List zurück</returns>
        public string COLUMN_getXML(AllPlanModel model)
        {
            // Init sets decisiveWall only when no column was found, so at most one of the two
            // branches below writes elements in a run.
            StringBuilder outXml = new StringBuilder();

            outXml.Append("<Column>");
            
            // Es gibt eine angeklickte Stütze
            if (this.decisiveColumn != null)
            {
                // A circular column writes its diameter (2 × Radius) as both a and b. Other column
                // types write Width and Height.
                if (this.decisiveColumn.Typ == eTypColumn.Circle)
                {
                    outXml.Append(XML.ValueString("a", (this.decisiveColumn.Radius * 2).ToString()));
                    outXml.Append(XML.ValueString("b", (this.decisiveColumn.Radius * 2).ToString()));
                }
                else
                {
                    outXml.Append(XML.ValueString("a", this.decisiveColumn.Width.ToString()));
                    outXml.Append(XML.ValueString("b", this.decisiveColumn.Height.ToString()));
                }

                // Rx and Ry are set by Init only for border and edge cases; otherwise they keep
                // the cloned values.
                outXml.Append(XML.ValueString("c", model.Rx.ToString()));
                outXml.Append(XML.ValueString("e", model.Ry.ToString()));

                // Each edge flag is the text of a bool ("True"/"False") read from one Border
                // character: index 2 for O, 3 for U, 0 for L and 1 for R.
                outXml.Append(XML.ValueString("isEdO", this.decisiveColumn.Border.Substring(2, 1).Equals("X").ToString()));
                outXml.Append(XML.ValueString("isEdU", this.decisiveColumn.Border.Substring(3, 1).Equals("X").ToString()));
                outXml.Append(XML.ValueString("isEdL", this.decisiveColumn.Border.Substring(0, 1).Equals("X").ToString()));
                outXml.Append(XML.ValueString("isEdR", this.decisiveColumn.Border.Substring(1, 1).Equals("X").ToString()));
            }

            // Es wurde eine Wand angeklickt
            if (this.decisiveWall != null)
            {
                // Die Werte müssen bei Typ9 vertauscht werden, da Typ9 entgegengesetzt zur Definition verläuft!?
                if (model.Case == 9)
                {
                    outXml.Append(XML.ValueString("a", this.decisiveWall.Height.ToString()));
                    outXml.Append(XML.ValueString("b", this.decisiveWall.Width.ToString()));
                }
                else
                {
                    outXml.Append(XML.ValueString("a", this.decisiveWall.Width.ToString()));
                    outXml.Append(XML.ValueString("b", this.decisiveWall.Height.ToString()));
                }
                // For walls the flags come from model.Border, the code produced by WallEndEdge or
                // InternalCornerEdge, not from the wall object.
                outXml.Append(XML.ValueString("isEdO", model.Border.Substring(2, 1).Equals("X").ToString()));
                outXml.Append(XML.ValueString("isEdU", model.Border.Substring(3, 1).Equals("X").ToString()));
                outXml.Append(XML.ValueString("isEdL", model.Border.Substring(0, 1).Equals("X").ToString()));
                outXml.Append(XML.ValueString("isEdR", model.Border.Substring(1, 1).Equals("X").ToString()));
            }

            outXml.Append("</Column>");

            return outXml.ToString();
        }

        public string OPENINGS_getXML(AllPlanModel model)
        {
            StringBuilder outXml = new StringBuilder();

            outXml.Append("<Openings>");

            outXml.Append("<OpeningList>");

            // XM and YM hold the local coordinates set by Init's opening transform. DX and DY are
            // written as stored.
            foreach (XML_Opening bPar in model.Openings)
            {
                outXml.Append("<Opening>");
                outXml.Append(XML.ValueString("xs", bPar.XM.ToString()));
                outXml.Append(XML.ValueString("ys", bPar.YM.ToString()));
                outXml.Append(XML.ValueString("dx", bPar.DX.ToString()));
                outXml.Append(XML.ValueString("dy", bPar.DY.ToString()));
                outXml.Append("</Opening>");
            }

            outXml.Append("</OpeningList>");

            outXml.Append("</Openings>");
            return outXml.ToString();
        }

        /// <summary>
        /// Die "riesen Summen der Lasten" für die Aufständerung
        /// </summary>
        /// 
        private double WallLoad_MAX
        {
            get
            {
                // Adds the loads held in LineLoadNumber slots 0 and 1 for case 8, uses slot 0 for
                // case 9, and gives 0 for other cases. The slots are filled by WallLoad during
                // Init.
                switch (this.analysisModel.Case)
                {
                    // Case = "8": Wandwandanprall
                    case 8:
                        return analysisModel.LineLoads[analysisModel.LineLoadNumber[0]].AbsValue_Max + 
                            analysisModel.LineLoads[analysisModel.LineLoadNumber[1]].AbsValue_Max;
                    // Case ="9": Endanprall - nur die erste Lastverteilung
                    case 9:
                        return analysisModel.LineLoads[analysisModel.LineLoadNumber[0]].AbsValue_Max;
                    default:
                        return 0;
                }
            }
        }
        private double WallLoad_Averange
        {
            get
            {
                // Same slot selection as WallLoad_MAX, using AbsValue_Averange.
                switch (this.analysisModel.Case)
                {
                    // Case = "8": Wandwandanprall
                    case 8:
                        return analysisModel.LineLoads[analysisModel.LineLoadNumber[0]].AbsValue_Averange +
                            analysisModel.LineLoads[analysisModel.LineLoadNumber[1]].AbsValue_Averange;
                    // Case ="9": Endanprall - nur die erste Lastverteilung
                    case 9:
                        return analysisModel.LineLoads[analysisModel.LineLoadNumber[0]].AbsValue_Averange;
                    default:
                        return 0;
                }
            }
        }
        private double WallLoad_Triangle
        {
            get
            {
                // Same slot selection as WallLoad_MAX, using AbsValue_Triangle.
                switch (this.analysisModel.Case)
                {
                    // Case = "8": Wandwandanprall
                    case 8:
                        return analysisModel.LineLoads[analysisModel.LineLoadNumber[0]].AbsValue_Triangle + 
                            analysisModel.LineLoads[analysisModel.LineLoadNumber[1]].AbsValue_Triangle;
                    // Case ="9": Endanprall - nur die erste Lastverteilung
                    case 9:
                        return analysisModel.LineLoads[analysisModel.LineLoadNumber[0]].AbsValue_Triangle;
                    default:
                        return 0;
                }
            }
        }

        public string LOADS_getXML()
        {
            StringBuilder outXml = new StringBuilder();

            outXml.Append("<Loads>");

            outXml.Append("<Static>");

            // Wall cases 8 and 9 may replace Load with a listener's choice before VEd is written.
            // The column and no-click cases write the Load that Init computed.
            switch (this.analysisModel.Case)
            {
                case 8:
                case 9:
                    if (AllPlanLoadXML.Load_OK[8])
                    {
                        // The request offers the case and three computed distributions, and starts
                        // with Ok as its answer and Result 0. The listener is expected to fill
                        // Result.
                        ParameterRequest<OkCancelRequest> pamReQ = new ParameterRequest<OkCancelRequest>(eRequesting.whatDistributionLoad.ToString(), OkCancelRequest.Ok,
                            new KeyValuePair<string, double>("UnitCase", this.analysisModel.Case),
                            new KeyValuePair<string, double>("MaximumValue", WallLoad_MAX),
                            new KeyValuePair<string, double>("Averange", WallLoad_Averange),
                            new KeyValuePair<string, double>("TriangleDistribution", WallLoad_Triangle),
                            new KeyValuePair<string, double>("FreeInput", 0),
                            new KeyValuePair<string, double>("Result", 0));

                        fireRequesting(this, pamReQ);

                        if (pamReQ.Answer == OkCancelRequest.Ok)
                        {
                            // Only an Ok answer copies Result into the design load. Otherwise the
                            // Load from Init stays.
                            analysisModel.Load = pamReQ.Params["Result"];
                        }
                    }

                    // VEd is omitted when the load is 0.001 or less.
                    if (analysisModel.Load > 0.001)
                    {
                        outXml.Append(XML.ValueString("VEd", analysisModel.Load.ToString()));
                    }
                    break;

                default:
                    if (analysisModel.Load > 0.001)
                    {
                        outXml.Append(XML.ValueString("VEd", analysisModel.Load.ToString()));
                    }
                    break;
            }

            // CalcOptions and the Dynamic block are written empty.
            outXml.Append("<CalcOptions>");

            outXml.Append("</CalcOptions>");

            outXml.Append("</Static>");

            outXml.Append("<Dynamic>");

            outXml.Append("</Dynamic>");

            outXml.Append("</Loads>");

            return outXml.ToString();
        }

        /// <summary>
        /// Writes a fixed empty lattice-beam skeleton that does not depend on the model.
        /// </summary>
        public string LATTICE_BEAM_getXML()
        {
            StringBuilder outXml = new StringBuilder();

            outXml.Append("<LatticeBeam>");

            outXml.Append("<LatticeGriderServiceability>");

            outXml.Append("</LatticeGriderServiceability>");

            outXml.Append("<LatticeGriderAgainstShear>");
            outXml.Append("</LatticeGriderAgainstShear>");

            outXml.Append("</LatticeBeam>");

            return outXml.ToString();
        }

        /// <summary>
        /// Writes a fixed empty steel shear head element.
        /// </summary>
        public string STEEL_SHEAR_HEAD_getXML()
        {
            StringBuilder outXml = new StringBuilder();

            outXml.Append("<SteelShearHead>");
            outXml.Append("</SteelShearHead>");
            return outXml.ToString();
        }

        /// <summary>
        /// Writes fixed empty combination and designation containers.
        /// </summary>
        public string ARRANGEMENT_getXML()
        {
            StringBuilder outXml = new StringBuilder();

            outXml.Append("<Arrangement>");

            outXml.Append("<Combinations>");
            outXml.Append("</Combinations>");

            outXml.Append("<Designation>");
            outXml.Append("</Designation>");

            outXml.Append("</Arrangement>");

            return outXml.ToString();
        }

        /// <summary>
        /// Writes an empty stud rail list inside CAD.
        /// </summary>
        public string CAD_getXML()
        {
            StringBuilder outXml = new StringBuilder();

            outXml.Append("<CAD>");
            outXml.Append("<StudRailList>");
            outXml.Append("</StudRailList>");
            outXml.Append("</CAD>");

            return outXml.ToString();
        }

        /// <summary>
        /// Writes an empty POSITION block, placed outside CALCULATION_LIST by Analyze.
        /// </summary>
        public string MOVEX_CONFIG_getXML()
        {
            StringBuilder outXml = new StringBuilder();

            outXml.Append("<MOVEX_CONFIG>");
            outXml.Append("<POSITION>");
            outXml.Append("</POSITION>");
            outXml.Append("</MOVEX_CONFIG>");

            return outXml.ToString();
        }

        /// <summary>
        /// Writes an order list with an empty HEADER of its own, separate from the document's
        /// HEADER.
        /// </summary>
        public string ORDER_LIST_getXML()
        {
            StringBuilder outXml = new StringBuilder();

            outXml.Append("<ORDER_LIST>");
            outXml.Append("<HEADER>");
            outXml.Append("</HEADER>");
            outXml.Append("</ORDER_LIST>");

            return outXml.ToString();
        }

        #region Event
        /// <summary>
        /// Handlers run synchronously, so any change they make to the request is visible when
        /// LOADS_getXML reads Answer right after the call. Nothing happens when no handler is
        /// attached.
        /// </summary>
        private void fireRequesting(object sender, IRequest request)
        {
            if (this.Requesting != null)
            {
                Requesting(sender, new RequestEventArgs(request));
            }
        }
        #endregion
    }
}
