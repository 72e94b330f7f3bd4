/*
 * Loads steel shear head catalogs from three XML files and, for the current position, picks the
 * heads whose geometry and resistance cover the design load. Refresh runs from the constructor. It
 * fills the AN, HN and DN lists from one file, and the HSP and DURA lists from one file each,
 * parsing every file under the invariant culture. Selection reads the column sides, the increased
 * load, slab values and opening flags from the view controller's model. It then dispatches by
 * arrangement to one of three filters, each of which rebuilds the shared allowable list and
 * reports whether that list is non-empty. Handlers on the calculation service copy the chosen
 * head's name into the position's marking and blank it when results are cleared.
 * OnApplicationServiceLoadFinished must run before Selection, because it supplies the view
 * controller.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.Contracts.EnumDictionary;
using System.Xml;
using System.IO;
using System.Globalization;
using System.Threading;
using ASFrame.Extensions;
using SellaVia.Common;
using IService = SOLRITO.Contracts.IService;
using SellaVia.Measurement;
using SOLRITO.Contracts.Calculation;

namespace SOLRITO.SteelShearHead
{
    internal class SteelShearHeadService : ISteelShearHeadService, IService
    {
        #region Membervariablen

        /// <summary>
        /// Holds a document only while a Refresh_ method runs. The Load_ methods read it from this
        /// field, and it is set to null once loading ends.
        /// </summary>
        private XmlDocument m_XMLDoc;
        /// <summary>
        /// Catalog lists for the "AN", "HN" and "DN" groups of DataSSH.xml, in that order.
        /// LoadSub_Europilz clears a list before refilling it, so a reload replaces its entries
        /// rather than appending.
        /// </summary>
        private List<ISSHProperties> m_AN = new List<ISSHProperties>();
        private List<ISSHProperties> m_HN = new List<ISSHProperties>();
        private List<ISSHProperties> m_DN = new List<ISSHProperties>();
        /// <summary>
        /// Result of the last selection run. The property hands out this same list object, so a
        /// caller holding it sees its contents replaced when Selection runs again.
        /// </summary>
        private List<ISSHProperties> m_AllowableSteelShearHeads = new List<ISSHProperties>();

        /// <summary>
        /// Opening flags copied in by Selection_Europilz for its width and height checks, and set
        /// back to false before it returns.
        /// </summary>
        private bool m_Opening_Top;
        private bool m_Opening_Bottom;
        private bool m_Opening_Left;
        private bool m_Opening_Right;
        /// <summary>
        /// Number of opening flags set in the last Europilz run, from 0 to 4. It chooses the
        /// catalog list when no head type is given.
        /// </summary>
        private int m_OpeningCount;
        /// <summary>
        /// Slab value c from the last run. It is compared with 0.2 · dm and subtracted in the
        /// height and extent limits of all three filters.
        /// </summary>
        private double m_c;
        private ICalculationService m_Calculation;
        private IViewController m_ViewController;
        private IPlusService plusService;

        #endregion

        /// <summary>
        /// Loads every catalog at construction, so the lists are filled before any selection. The
        /// service fields stay null until OnApplicationServiceLoadFinished runs.
        /// </summary>
        public SteelShearHeadService()
        {
            Refresh();
        }

        #region IService Member

        public string Name
        {
            get { return GetType().FullName; }
        }

        /// <summary>
        /// Both services come from the sender's service provider. The calculation events are
        /// subscribed only when that service exists. Selection and both handlers dereference
        /// m_ViewController, so this method must have run first.
        /// </summary>
        void IService.OnApplicationServiceLoadFinished(IApplicationService sender)
        {
            m_ViewController = ((IServiceProvider)sender).GetService<IViewController>();
            m_Calculation = ((IServiceProvider)sender).GetService<ICalculationService>();
            if (m_Calculation != null)
            {
                m_Calculation.Cleared += new EventHandler(m_Calculation_Cleared);
                m_Calculation.Calculated += new ICalculationService.CalculatedEventHandler(m_Calculation_Calculated);
            }
            plusService = ApplicationServices.GetInstance().GetService(typeof(IPlusService)) as IPlusService;
        }

        /// <summary>
        /// Removing a freshly built delegate works because delegates compare equal when their
        /// target and method match. This undoes the subscriptions made at load time.
        /// </summary>
        public void Dispose()
        {
            if (m_Calculation == null)
                return;
            m_Calculation.Cleared -= new EventHandler(m_Calculation_Cleared);
            m_Calculation.Calculated -= new ICalculationService.CalculatedEventHandler(m_Calculation_Calculated);
        }
        #endregion

        #region ISteelShearHeadService Member
        public List<ISSHProperties> AllowableSteelShearHeads
        {
            get { return m_AllowableSteelShearHeads; }
        }
        public List<ISSHProperties> AN
        {
            get { return m_AN; }
        }
        public List<ISSHProperties> HN
        {
            get { return m_HN; }
        }
        public List<ISSHProperties> DN
        {
            get { return m_DN; }
        }

        #region Halfenpilz
        /// <summary>
        /// Created once and refilled in place by the Halfenpilz and Durapilz loaders.
        /// </summary>
        public List<ISSHProperties_HSP> HSP { get; private set; } =
            new List<ISSHProperties_HSP>();
        public List<ISSHProperties_DURA> DURA { get; private set; } =
            new List<ISSHProperties_DURA>();
        #endregion

        /// <summary>
        /// False when no plus service was found. While it is true, every filter also applies the
        /// extent limit and honours the position's Ignored flags that waive the other limits.
        /// </summary>
        public bool IsPlusActivated
        {
            get
            {
                if (plusService != null && plusService.Enabled) return true;
                return false;
            }
        }

        /// <summary>
        /// Returns false, and leaves the allowable list as it was, when the unit case is not 1, 5
        /// or 10 or when the arrangement has no filter.
        /// </summary>
        public bool Selection()
        {
            // This is a direct cast, so a model of another type throws InvalidCastException
            // instead of returning false.
            HDBPosition position = (HDBPosition)m_ViewController.Model;

            double Col_a = 0;
            double Col_b = 0;
            #region Spaltengeometrie
            // Unit cases 1 and 10 take a and the indexed value of the column as its two sides.
            // Case 5 uses a for both sides, so minCol later equals a.
            switch (position.Common.UnitCase)
            {
                case 1:
                case 10:
                    Col_a = position.Geometry.Column.get_a(Linear.mm);
                    Col_b = position.Geometry.Column[Linear.mm];
                    break;
                case 5:
                    Col_a = position.Geometry.Column.get_a(Linear.mm);
                    Col_b = position.Geometry.Column.get_a(Linear.mm);
                    break;
                default:
                    return false;
            }
            #endregion

            switch (position.Arrangement.Art)
            {
                case HDBArt.Europilz:
                    {
                        // The depth handed on is the mean of dm and DmY; for example, dm = 180 and
                        // DmY = 200 give 190 mm. The same argument list goes to all three filters.
                        return Selection_Europilz(position, position.Loads.StaticLoad.get_VEd(Pointload.kN) * (1 + position.Loads.StaticLoad.LoadIncreasePercent / 100), Col_a, Col_b, position.Geometry.Slab.h[Linear.mm],
                            (position.Geometry.Slab.dm[Linear.mm] + position.Geometry.Slab.DmY[Linear.mm]) / 2d, position.StealShearHead[Linear.mm], position.StealShearHead.IsOpeningLeft, position.StealShearHead.IsOpeningRight, position.StealShearHead.IsOpeningTop,
                            position.StealShearHead.IsOpeningBottom, position.StealShearHead.Type);
                    }
                case HDBArt.Halfenpilz:
                    {
                        return Selection_Halfenpilz(position, position.Loads.StaticLoad.get_VEd(Pointload.kN) * (1 + position.Loads.StaticLoad.LoadIncreasePercent / 100), Col_a, Col_b, position.Geometry.Slab.h[Linear.mm],
                            (position.Geometry.Slab.dm[Linear.mm] + position.Geometry.Slab.DmY[Linear.mm]) / 2d, position.StealShearHead[Linear.mm], position.StealShearHead.IsOpeningLeft, position.StealShearHead.IsOpeningRight, position.StealShearHead.IsOpeningTop,
                            position.StealShearHead.IsOpeningBottom, position.StealShearHead.Type);
                    }
                case HDBArt.DURASteelShearHead:
                    {
                        // The DURA steel shear head raises the load by the percentage. Example: VEd = 500 kN
                        // at 10 % gives 550 kN.
                        return Selection_Durapilz(position, position.Loads.StaticLoad.get_VEd(Pointload.kN) * (1 + position.Loads.StaticLoad.LoadIncreasePercent / 100), Col_a, Col_b, position.Geometry.Slab.h[Linear.mm],
                            (position.Geometry.Slab.dm[Linear.mm] + position.Geometry.Slab.DmY[Linear.mm]) / 2d, position.StealShearHead[Linear.mm], position.StealShearHead.IsOpeningLeft, position.StealShearHead.IsOpeningRight, position.StealShearHead.IsOpeningTop,
                            position.StealShearHead.IsOpeningBottom, position.StealShearHead.Type);
                    }
                default: return false;
            }

        }

        /// <summary>
        /// Searches AN, HN, DN, HSP and DURA in that order and returns the first head whose name
        /// matches exactly. A name present in two lists therefore resolves to the earlier list, and
        /// null comes back when nothing matches.
        /// </summary>
        public ISSHProperties GetSteelShearHead(string name)
        {
            List<ISSHProperties> All = new List<ISSHProperties>();

            All.AddRange(m_AN);
            All.AddRange(m_HN);
            All.AddRange(m_DN);
            All.AddRange(HSP);
            All.AddRange(DURA);

            return All.Where(n => n.Name == name).FirstOrDefault();
        }
        #endregion

        /// <summary>
        /// When the status is OK and the results carry a steel shear head, that head's name becomes
        /// the position's marking. A status that is not OK leaves the marking unchanged.
        /// </summary>
        private void m_Calculation_Calculated(object sender, EventArgs e)
        {
            HDBPosition position = m_ViewController.Model as HDBPosition;
            if (m_Calculation.Status.OK)
            {
                ISteelShearHeadResults results = position.Results as ISteelShearHeadResults;
                if ((results != null) && (results.SteelShearHead != null))
                {
                    position.StealShearHead.Marking = results.SteelShearHead.Name;
                }
            }
        }

        /// <summary>
        /// Blanks the marking when results are cleared, except while the view controller is writing
        /// data back; during that write the marking is kept.
        /// </summary>
        private void m_Calculation_Cleared(object sender, EventArgs e)
        {
            HDBPosition position = m_ViewController.Model as HDBPosition;
            if (!m_ViewController.IsDataWritingBack)
            {
                position.StealShearHead.Marking = string.Empty;
            }
        }

        #region Funktionen allgemein

        /// <summary>
        /// Empties only the allowable list. Each filter calls this first so that heads from an
        /// earlier run never mix in, and the catalog lists are left untouched.
        /// </summary>
        private void Clear()
        {
            m_AllowableSteelShearHeads.Clear();
        }

        /// <summary>
        /// Reloads the three catalogs in turn. A loader replaces its lists only when its file is
        /// found and has text; otherwise those lists keep their previous contents.
        /// </summary>
        public void Refresh()
        {
            #region Europilz einlesen

            Refresh_Europilz();

            #endregion

            #region Halfenpilz einlesen

            Refresh_Halfenpilz();

            #endregion

            #region Durapilz einlesen

            Refresh_Durapilz();

            #endregion
        }

        #endregion

        #region SteelShearHead

        /// <summary>
        /// Treats two heads as equal when their names are equal.
        /// </summary>
        protected class SSHPropertiesComparer : IEqualityComparer<ISSHProperties>
        {
            public bool Equals(ISSHProperties x, ISSHProperties y)
            {
                return x.Name.Equals(y.Name);
            }

            public int GetHashCode(ISSHProperties obj)
            {
                return obj.GetHashCode();
            }
        }
        #endregion

        #region Europilz

        #region Funktionen für Europilz

        /// <summary>
        /// Looks for DataSSH.xml under the user's local application data folder first, then falls
        /// back to the folder of this assembly. XmlDocument.Load throws on malformed XML; nothing
        /// here catches that, so the exception leaves Refresh and, at startup, the constructor.
        /// </summary>
        private void Refresh_Europilz()
        {
            string FileName = null;

            m_XMLDoc = new XmlDocument();
            FileName = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                "SOLRITO", "SteelShearHead", "DataSSH.xml");
            if (!File.Exists(FileName))
            {
                FileName = Path.Combine(new FileInfo(typeof(SteelShearHeadService).Assembly.Location).DirectoryName, "DataSSH.xml");
            }

            if (File.Exists(FileName))
            {
                m_XMLDoc.Load(FileName);
                // A document with no text content is loaded but not parsed, so the lists keep
                // their earlier entries.
                if (m_XMLDoc.InnerText.Length > 0)
                    Load_Europilz();
            }

            m_XMLDoc = null;
        }

        private void Load_Europilz()
        {
            int i;
            ESteelShearHeadType Type = ESteelShearHeadType.Undefiened;
            List<ISSHProperties> Coll = null;
            CultureInfo Lang = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;

            // Each child of the root is one catalog group, and the value of its first attribute
            // picks the type and the target list. Coll stays null until a child matches, so
            // children that come before the first match are skipped.
            for (i = 0; i <= m_XMLDoc.DocumentElement.ChildNodes.Count - 1; i++)
            {
                switch (m_XMLDoc.DocumentElement.ChildNodes[i].Attributes[0].Value)
                {
                    case "AN":
                        Type = ESteelShearHeadType.hdbAN;
                        Coll = m_AN;
                        break;
                    case "HN":
                        Type = ESteelShearHeadType.hdbHN;
                        Coll = m_HN;
                        break;
                    case "DN":
                        Type = ESteelShearHeadType.hdbDN;
                        Coll = m_DN;
                        break;
                }
                if (Coll != null)
                {
                    LoadSub_Europilz(m_XMLDoc.DocumentElement.ChildNodes[i], Coll, Type);
                }
            }

            Thread.CurrentThread.CurrentCulture = Lang;
        }

        /// <summary>
        /// Each child element becomes one head, with its first attribute as the name. Its own child
        /// elements are matched by element name: lengths are stored in mm, Rd in kN and PF as a
        /// plain number. Unknown names are ignored, and absent ones keep the SSHProperties
        /// defaults.
        /// </summary>
        private void LoadSub_Europilz(XmlNode XMLElement, List<ISSHProperties> Coll, ESteelShearHeadType type)
        {
            int i;
            int j;
            Coll.Clear();
            SSHProperties S_Hd_P;
            XmlAttribute XMLAttr = null;

            for (i = 0; i <= XMLElement.ChildNodes.Count - 1; i++)
            {
                S_Hd_P = new SSHProperties();
                // The head is added to the list before its values are read, so entries appear in
                // file order.
                Coll.Add(S_Hd_P);
                XMLAttr = XMLElement.ChildNodes[i].Attributes[0];
                S_Hd_P.Name = XMLAttr.Value;
                S_Hd_P.Type = type;
                for (j = 0; j <= XMLElement.ChildNodes[i].ChildNodes.Count - 1; j++)
                {
                    switch (XMLElement.ChildNodes[i].ChildNodes[j].Name)
                    {
                        case "A":
                            S_Hd_P.A.set_Value(Linear.mm, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            break;
                        case "E":
                            S_Hd_P.E.set_Value(Linear.mm, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            break;
                        case "B":
                            S_Hd_P.B.set_Value(Linear.mm, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            break;
                        case "bUNP":
                            S_Hd_P.bUNP.set_Value(Linear.mm, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            break;
                        case "h":
                            S_Hd_P.h.set_Value(Linear.mm, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            break;
                        case "minCol":
                            S_Hd_P.minCol.set_Value(Linear.mm, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            break;
                        case "Rd":
                            S_Hd_P.Rd.set_Value(Pointload.kN, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            break;
                        case "X":
                            S_Hd_P.X.set_Value(Linear.mm, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            break;
                        case "PF":
                            S_Hd_P.PF = Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value);
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Chooses one catalog list, then keeps each head that passes the c, height, extent,
        /// column-size and resistance checks. It removes duplicates by name and returns whether any
        /// head remains.
        /// </summary>
        private bool Selection_Europilz(HDBPosition position, double VEd, double Col_a, double Col_b, double h, double dm, double c, bool OpeningLeft, bool OpeningRight, bool OpeningTop, bool OpeningBottom, ESteelShearHeadType steelShearHeadType)
        {
            List<ISSHProperties> Coll = null;
            double minCol = 0;

            Clear();
            // A head's minCol must not exceed the smaller column side; a 300 × 400 column gives
            // 300.
            minCol = Math.Min(Col_a, Col_b);
            this.m_OpeningCount = 0;

            if (OpeningLeft) { this.m_OpeningCount++; }
            if (OpeningRight) { this.m_OpeningCount++; }
            if (OpeningTop) { this.m_OpeningCount++; }
            if (OpeningBottom) { this.m_OpeningCount++; }

            this.m_Opening_Left = OpeningLeft;
            this.m_Opening_Right = OpeningRight;
            this.m_Opening_Top = OpeningTop;
            this.m_Opening_Bottom = OpeningBottom;
            this.m_c = c;

            // With no type given, the list follows the openings. No opening selects AN, one
            // selects HN, and two on opposite sides (left and right, or top and bottom) also
            // select HN. Two adjacent openings, three or four select DN. An explicit AN, HN or DN
            // type overrides this, and any other type throws ArgumentOutOfRangeException.
            switch (steelShearHeadType)
            {
                case ESteelShearHeadType.Undefiened:
                    {
                        switch (this.m_OpeningCount)
                        {
                            case 0:
                                {
                                    Coll = m_AN;
                                    break;
                                }
                            case 1:
                                {
                                    Coll = m_HN;
                                    break;
                                }
                            case 2:
                                {
                                    if ((OpeningLeft & OpeningRight) | (OpeningTop & OpeningBottom))
                                    {
                                        Coll = m_HN;
                                    }
                                    else
                                    {
                                        Coll = m_DN;
                                    }
                                    break;
                                }
                            case 3:
                            case 4:
                                {
                                    Coll = m_DN;
                                    break;
                                }
                        }

                        break;
                    }
                case ESteelShearHeadType.hdbAN:
                    {
                        Coll = m_AN;
                        break;
                    }
                case ESteelShearHeadType.hdbDN:
                    {
                        Coll = m_DN;
                        break;
                    }
                case ESteelShearHeadType.hdbHN:
                    {
                        Coll = m_HN;
                        break;
                    }
                default:
                    throw new ArgumentOutOfRangeException(nameof(steelShearHeadType));

            }

            ISSHProperties SSHP = null;

            // No head is checked unless c ≤ 0.2 · dm; for example, dm = 190 allows c up to 38 mm.
            // With plus active, the position may waive this. If the check fails, the list stays
            // empty and the method returns false.
            if (m_c <= 0.2 * dm || IsPlusActivated && position.StealShearHead.IsLimitcPilzIgnored)
            {
                for (int i = 0; i <= Coll.Count - 1; i++)
                {
                    SSHP = Coll[i];
                    // The head height must leave room for c plus 80 mm within the slab. For
                    // example, h = 300 and c = 30 allow heads up to 190 mm, and the added 0.001
                    // absorbs rounding in the stored values.
                    if (SSHP.h.get_Value(Linear.mm) <= h - m_c - 80 + 0.001 || IsPlusActivated && position.StealShearHead.IsMaxHIgnored)
                    {
                        // Without plus, this check always passes. With plus, four times A must not
                        // exceed 12 · (dm − c); dm = 190 and c = 30 give 1920, so A may be up to
                        // 480 mm.
                        if (!IsPlusActivated || SSHP.A.get_Value(Linear.mm) * 4 <= 12 * (dm - m_c) || IsPlusActivated && position.StealShearHead.IsLimitExtentIgnored)
                        {

                            if (SSHP.minCol.get_Value(Linear.mm) <= minCol || IsPlusActivated && position.StealShearHead.IsMinColumSizeIgnored)
                            {
                                // Without openings, only the resistance has to cover VEd.
                                if (m_OpeningCount == 0)
                                {
                                    if (SSHP.Rd.get_Value(Pointload.kN) >= VEd)
                                    {
                                        m_AllowableSteelShearHeads.Add(SSHP);
                                    }
                                }
                                else
                                {
                                    double WidthVEd = 0;
                                    double HeightVEd = 0;

                                    WidthVEd = 0;
                                    HeightVEd = 0;
                                    // An opening on the left or right requires E ≥ Col_a + 2·B,
                                    // and an opening on top or bottom requires E ≥ Col_b + 2·B. A
                                    // direction with no opening keeps its requirement at 0. For
                                    // example, Col_a = 300 and B = 100 need E ≥ 500 mm.
                                    if (m_Opening_Left | m_Opening_Right)
                                    { WidthVEd = Col_a + 2 * SSHP.B.get_Value(Linear.mm); }
                                    if (m_Opening_Top | m_Opening_Bottom)
                                    { HeightVEd = Col_b + 2 * SSHP.B.get_Value(Linear.mm); }

                                    if (SSHP.E.get_Value(Linear.mm) >= WidthVEd & SSHP.E.get_Value(Linear.mm) >= HeightVEd & SSHP.Rd.get_Value(Pointload.kN) >= VEd)
                                    {
                                        m_AllowableSteelShearHeads.Add(SSHP);
                                    }
                                }
                            }
                        }
                    }
                }
            }

            // Writes this run's opening flags onto every kept head.
            for (int i = 0; i <= m_AllowableSteelShearHeads.Count - 1; i++)
            {
                SSHP = (m_AllowableSteelShearHeads)[i];
                SSHP.Opening_Left = OpeningLeft;
                SSHP.Opening_Right = OpeningRight;
                SSHP.Opening_Top = OpeningTop;
                SSHP.Opening_Bottom = OpeningBottom;
            }

            // GroupBy keeps names in the order they first appear, so the result follows catalog
            // order. A group with more than one entry is reduced to the first element after
            // sorting by the keys shown, and a single entry is kept as it is.
            var items = m_AllowableSteelShearHeads.GroupBy(n => n.Name).ToList();

            m_AllowableSteelShearHeads.Clear();

            foreach (var item in items)
            {
                if (item.Count() > 1)
                {
                    m_AllowableSteelShearHeads.Add(
                        item.OrderByDescending(n => n.Rd).OrderByDescending(n => n.minCol).First()
                        );
                }
                else
                {
                    m_AllowableSteelShearHeads.Add(item.First());
                }
            }

            // Resets the opening fields so that no opening state carries over between runs; the
            // flags remain available on the kept heads.
            m_Opening_Top = false;
            m_Opening_Bottom = false;
            m_Opening_Left = false;
            m_Opening_Right = false;

            return (m_AllowableSteelShearHeads.Count > 0);
        }

        #endregion

        #endregion

        #region Halfenpilz

        #region Funktionen für Halfenpilz

        /// <summary>
        /// Uses the same lookup order as the Europilz catalog, but for DataHSP.xml. This file fills
        /// only the HSP list.
        /// </summary>
        private void Refresh_Halfenpilz()
        {
            string FileName = null;

            m_XMLDoc = new XmlDocument();
            FileName = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                "SOLRITO", "SteelShearHead", "DataHSP.xml");
            if (!File.Exists(FileName))
            {
                FileName = Path.Combine(new FileInfo(typeof(SteelShearHeadService).Assembly.Location).DirectoryName, "DataHSP.xml");
            }

            if (File.Exists(FileName))
            {
                m_XMLDoc.Load(FileName);
                if (m_XMLDoc.InnerText.Length > 0)
                    Load_Halfenpilz();
            }

            m_XMLDoc = null;
        }

        private void Load_Halfenpilz()
        {
            // Values are parsed with the invariant culture so that a decimal point reads the same
            // on every system locale. The caller's culture is restored afterwards. The Europilz and
            // Durapilz loaders do the same.
            CultureInfo Lang = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;

            // Only the first child of the root is read; any further children are ignored.
            ESteelShearHeadType Type = ESteelShearHeadType.HSP;
            List<ISSHProperties_HSP> Coll = HSP;

            LoadSub_Halfenpilz(m_XMLDoc.DocumentElement.ChildNodes[0], Coll, Type);

            Thread.CurrentThread.CurrentCulture = Lang;
        }

        /// <summary>
        /// Builds HSP heads the same way LoadSub_Europilz does, but also reads the nested Profil
        /// and Mainbeam groups and a VRds_List. Profil types other than "UNP" and "HEB" leave
        /// ProfilType unchanged.
        /// </summary>
        private void LoadSub_Halfenpilz(XmlNode XMLElement, List<ISSHProperties_HSP> Coll, ESteelShearHeadType type)
        {
            int i;
            int j = 0;
            Coll.Clear();
            SSHProperties_HSP S_Hd_P;
            XmlAttribute XMLAttr = null;
            string bezeich;
            for (i = 0; i <= XMLElement.ChildNodes.Count - 1; i++)
            {
                S_Hd_P = new SSHProperties_HSP();
                Coll.Add(S_Hd_P);
                XMLAttr = XMLElement.ChildNodes[i].Attributes[0];
                S_Hd_P.Name = XMLAttr.Value;
                S_Hd_P.Type = type;
                for (j = 0; j <= XMLElement.ChildNodes[i].ChildNodes.Count - 1; j++)
                {
                    switch (XMLElement.ChildNodes[i].ChildNodes[j].Name)
                    {
                        case "Profil":
                            {
                                XmlNode NodeProfil = XMLElement.ChildNodes[i].ChildNodes[j];

                                for (int ii = 0; ii < NodeProfil.ChildNodes.Count; ii++)
                                {
                                    bezeich = NodeProfil.ChildNodes[ii].Name;
                                    switch (bezeich)
                                    {
                                        case "Type":
                                            switch (NodeProfil.ChildNodes[ii].FirstChild.Value)
                                            {
                                                case "UNP":
                                                    S_Hd_P.ProfilType = ESteelShearHeadProfileType.UNP;
                                                    break;
                                                case "HEB":
                                                    S_Hd_P.ProfilType = ESteelShearHeadProfileType.HEB;
                                                    break;
                                            }
                                            break;
                                        case "b_UNP":
                                            S_Hd_P.b_UNP.set_Value(Linear.mm, Convert.ToDouble(NodeProfil.ChildNodes[ii].FirstChild.Value));
                                            break;
                                        case "h_UNP":
                                            S_Hd_P.h_UNP.set_Value(Linear.mm, Convert.ToDouble(NodeProfil.ChildNodes[ii].FirstChild.Value));
                                            break;
                                        case "L_UNP":
                                            S_Hd_P.L_UNP.set_Value(Linear.mm, Convert.ToDouble(NodeProfil.ChildNodes[ii].FirstChild.Value));
                                            break;
                                        case "t_w":
                                            S_Hd_P.t_w.set_Value(Linear.mm, Convert.ToDouble(NodeProfil.ChildNodes[ii].FirstChild.Value));
                                            break;
                                    }
                                }

                                break;
                            }
                        case "A":
                            S_Hd_P.A.set_Value(Linear.mm, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            break;
                        case "E":
                            S_Hd_P.E.set_Value(Linear.mm, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            break;
                        case "B":
                            // A B element sets B to 0 whatever its content.
                            S_Hd_P.B.set_Value(Linear.mm, 0);
                            break;
                        case "X":
                            S_Hd_P.X.set_Value(Linear.mm, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            break;
                        case "Mainbeam":
                            {
                                XmlNode NodeMainbeam = XMLElement.ChildNodes[i].ChildNodes[j];

                                for (int ii = 0; ii < NodeMainbeam.ChildNodes.Count; ii++)
                                {
                                    bezeich = NodeMainbeam.ChildNodes[ii].Name;
                                    switch (bezeich)
                                    {
                                        case "h_HT":
                                            S_Hd_P.h_HT.set_Value(Linear.mm, Convert.ToDouble(NodeMainbeam.ChildNodes[ii].FirstChild.Value));
                                            break;
                                        case "t_HT":
                                            S_Hd_P.t_HT.set_Value(Linear.mm, Convert.ToDouble(NodeMainbeam.ChildNodes[ii].FirstChild.Value));
                                            break;
                                    }
                                }

                                break;
                            }
                        case "minCol":
                            S_Hd_P.minCol.set_Value(Linear.mm, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            break;
                        case "PF":
                            S_Hd_P.PF = Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value);
                            break;
                        case "Rd":
                            S_Hd_P.Rd.set_Value(Pointload.kN, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            break;
                        case "VRds_List":
                            {
                                for (int ii = 0; ii < XMLElement.ChildNodes[i].ChildNodes[j].ChildNodes.Count; ii++)
                                {
                                    // Each list entry holds an integer key in its first attribute
                                    // and a resistance in kN in its second. Selection_Halfenpilz
                                    // picks one of these by column size.
                                    S_Hd_P.VRds.Add(Convert.ToInt32(XMLElement.ChildNodes[i].ChildNodes[j].ChildNodes[ii].Attributes[0].Value), Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].ChildNodes[ii].Attributes[1].Value));
                                }
                                break;
                            }
                    }
                }
            }
        }

        /// <summary>
        /// Scans the whole HSP list. A head's resistance is looked up in its VRds table by column
        /// size instead of being taken from Rd.
        /// </summary>
        private bool Selection_Halfenpilz(HDBPosition position, double VEd, double Col_a, double Col_b, double h, double dm, double c, bool OpeningLeft, bool OpeningRight, bool OpeningTop, bool OpeningBottom, ESteelShearHeadType steelShearHeadType)
        {
            List<ISSHProperties_HSP> HSPL = null;
            double minCol = 0;

            Clear();
            minCol = Math.Min(Col_a, Col_b);
            m_c = c;

            HSPL = HSP;

            ISSHProperties_HSP SSHP;
            if (m_c <= 0.2 * dm || IsPlusActivated && position.StealShearHead.IsLimitcPilzIgnored)
            {
                for (int i = 0; i <= HSPL.Count - 1; i++)
                {
                    SSHP = HSPL[i];
                    // The taller of h_UNP and h_HT must fit within h − c − 80, with the same 0.001
                    // tolerance as the Europilz check.
                    if (Math.Max(SSHP.h_UNP.get_Value(Linear.mm), SSHP.h_HT.get_Value(Linear.mm)) <= h - m_c - 80 + 0.001 || IsPlusActivated && position.StealShearHead.IsMaxHIgnored)
                    {
                        if (!IsPlusActivated || SSHP.A.get_Value(Linear.mm) * 4 <= 12 * (dm - m_c) || IsPlusActivated && position.StealShearHead.IsLimitExtentIgnored)
                        {
                            if (SSHP.minCol.get_Value(Linear.mm) <= minCol || IsPlusActivated && position.StealShearHead.IsMinColumSizeIgnored)
                            {
                                // Columns wider than 400 mm use the entry at key 400; otherwise
                                // the largest key not above minCol is used. For example, keys 200,
                                // 250, 300 and 400 with minCol = 280 pick 250. When no key is that
                                // small, Max throws InvalidOperationException.
                                double VRds = minCol > 400 ? SSHP.VRds[400] : SSHP.VRds[SSHP.VRds.Keys.Where(n => n <= minCol + 0.0001).Max()];
                                if (VRds >= VEd)
                                {
                                    // The looked-up value is written into the head's Rd, so a
                                    // listed head reports the resistance that passed for this
                                    // column. The next run overwrites it.
                                    SSHP.Rd.set_Value(Pointload.kN, VRds);
                                    m_AllowableSteelShearHeads.Add(SSHP);
                                }
                            }
                        }
                    }
                }
            }

            // Removes duplicates by name in the same way as the Europilz filter.
            var items = m_AllowableSteelShearHeads.GroupBy(n => n.Name).ToList();

            m_AllowableSteelShearHeads.Clear();

            foreach (var item in items)
            {
                if (item.Count() > 1)
                {
                    m_AllowableSteelShearHeads.Add(
                        item.OrderByDescending(n => n.Rd).OrderByDescending(n => n.minCol).First()
                        );
                }
                else
                {
                    m_AllowableSteelShearHeads.Add(item.First());
                }
            }

            return (m_AllowableSteelShearHeads.Count > 0);
        }

        #endregion

        #endregion

        #region Durapilz

        #region Funktionen für Durapilz

        /// <summary>
        /// Uses the same lookup order for DataDURA.xml, and fills only the DURA list.
        /// </summary>
        private void Refresh_Durapilz()
        {
            string FileName = null;

            m_XMLDoc = new XmlDocument();
            FileName = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                "SOLRITO", "SteelShearHead", "DataDURA.xml");
            if (!File.Exists(FileName))
            {
                FileName = Path.Combine(new FileInfo(typeof(SteelShearHeadService).Assembly.Location).DirectoryName, "DataDURA.xml");
            }

            if (File.Exists(FileName))
            {
                m_XMLDoc.Load(FileName);
                if (m_XMLDoc.InnerText.Length > 0)
                    Load_Durapilz();
            }

            m_XMLDoc = null;
        }

        private void Load_Durapilz()
        {
            CultureInfo Lang = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture;

            ESteelShearHeadType Type = ESteelShearHeadType.DURA;
            List<ISSHProperties_DURA> Coll = DURA;

            // As with the HSP file, only the first child of the root is read.
            LoadSub_Durapilz(m_XMLDoc.DocumentElement.ChildNodes[0], Coll, Type);

            Thread.CurrentThread.CurrentCulture = Lang;
        }

        /// <summary>
        /// Also accepts "U" for the profile type and UPN spellings for the profile dimensions.
        /// </summary>
        private void LoadSub_Durapilz(XmlNode XMLElement, List<ISSHProperties_DURA> Coll, ESteelShearHeadType type)
        {
            int i;
            int j = 0;
            Coll.Clear();
            SSHProperties_DURA S_Hd_P;
            XmlAttribute XMLAttr = null;
            string bezeich;
            for (i = 0; i <= XMLElement.ChildNodes.Count - 1; i++)
            {
                S_Hd_P = new SSHProperties_DURA();
                Coll.Add(S_Hd_P);
                XMLAttr = XMLElement.ChildNodes[i].Attributes[0];
                S_Hd_P.Name = XMLAttr.Value;
                S_Hd_P.Type = type;
                for (j = 0; j <= XMLElement.ChildNodes[i].ChildNodes.Count - 1; j++)
                {
                    switch (XMLElement.ChildNodes[i].ChildNodes[j].Name)
                    {
                        case "Profil":
                            {
                                XmlNode NodeProfil = XMLElement.ChildNodes[i].ChildNodes[j];

                                for (int ii = 0; ii < NodeProfil.ChildNodes.Count; ii++)
                                {
                                    bezeich = NodeProfil.ChildNodes[ii].Name;
                                    switch (bezeich)
                                    {
                                        case "Type":
                                            switch (NodeProfil.ChildNodes[ii].FirstChild.Value)
                                            {
                                                case "UNP":
                                                case "U":
                                                    S_Hd_P.ProfilType = ESteelShearHeadProfileType.UNP;
                                                    break;
                                                case "HEB":
                                                    S_Hd_P.ProfilType = ESteelShearHeadProfileType.HEB;
                                                    break;
                                            }
                                            break;
                                        case "b_UNP":
                                        case "b_UPN":
                                            S_Hd_P.b_UNP.set_Value(Linear.mm, Convert.ToDouble(NodeProfil.ChildNodes[ii].FirstChild.Value));
                                            break;
                                        case "h_UNP":
                                        case "h_UPN":
                                            S_Hd_P.h_UNP.set_Value(Linear.mm, Convert.ToDouble(NodeProfil.ChildNodes[ii].FirstChild.Value));
                                            break;
                                        case "L_UNP":
                                        case "L_UPN":
                                            S_Hd_P.L_UNP.set_Value(Linear.mm, Convert.ToDouble(NodeProfil.ChildNodes[ii].FirstChild.Value));
                                            break;
                                        case "t_w":
                                            S_Hd_P.t_w.set_Value(Linear.mm, Convert.ToDouble(NodeProfil.ChildNodes[ii].FirstChild.Value));
                                            break;
                                    }
                                }

                                break;
                            }
                        case "A":
                            S_Hd_P.A.set_Value(Linear.mm, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            // Element order decides B. A sets both A and B, but a B element sets B
                            // to 0, so B ends equal to A only when no B element follows A.
                            S_Hd_P.B.set_Value(Linear.mm, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            break;
                        case "E":
                            S_Hd_P.E.set_Value(Linear.mm, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            break;
                        case "B":
                            S_Hd_P.B.set_Value(Linear.mm, 0);
                            break;
                        case "X":
                            S_Hd_P.X.set_Value(Linear.mm, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            break;
                        case "Mainbeam":
                            {
                                XmlNode NodeMainbeam = XMLElement.ChildNodes[i].ChildNodes[j];

                                for (int ii = 0; ii < NodeMainbeam.ChildNodes.Count; ii++)
                                {
                                    bezeich = NodeMainbeam.ChildNodes[ii].Name;
                                    switch (bezeich)
                                    {
                                        case "h_HT":
                                            S_Hd_P.h_HT.set_Value(Linear.mm, Convert.ToDouble(NodeMainbeam.ChildNodes[ii].FirstChild.Value));
                                            break;
                                        case "t_HT":
                                            S_Hd_P.t_HT.set_Value(Linear.mm, Convert.ToDouble(NodeMainbeam.ChildNodes[ii].FirstChild.Value));
                                            break;
                                    }
                                }

                                break;
                            }
                        case "u0":
                            // u0 is read only by this loader; the HSP heads have no such element.
                            S_Hd_P.u0.set_Value(Linear.mm, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            break;
                        case "minCol":
                            S_Hd_P.minCol.set_Value(Linear.mm, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            break;
                        case "PF":
                            S_Hd_P.PF = Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value);
                            break;
                        case "Rd":
                            S_Hd_P.Rd.set_Value(Pointload.kN, Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].FirstChild.Value));
                            break;
                        case "VRds_List":
                            {
                                for (int ii = 0; ii < XMLElement.ChildNodes[i].ChildNodes[j].ChildNodes.Count; ii++)
                                {
                                    S_Hd_P.VRds.Add(Convert.ToInt32(XMLElement.ChildNodes[i].ChildNodes[j].ChildNodes[ii].Attributes[0].Value), Convert.ToDouble(XMLElement.ChildNodes[i].ChildNodes[j].ChildNodes[ii].Attributes[1].Value));
                                }
                                break;
                            }
                    }
                }
            }
        }

        /// <summary>
        /// Works like the Halfenpilz filter, with two differences. The height limit uses a depth
        /// derived from the reinforcement instead of a fixed 80 mm, and a head's A must exceed the
        /// smaller column side.
        /// </summary>
        private bool Selection_Durapilz(HDBPosition position, double VEd, double Col_a, double Col_b, double h, double dm, double c, bool OpeningLeft, bool OpeningRight, bool OpeningTop, bool OpeningBottom, ESteelShearHeadType steelShearHeadType)
        {
            List<ISSHProperties_DURA> DURAL = null;

            double minCol = 0;

            Clear();
            minCol = Math.Min(Col_a, Col_b);
            m_c = c;

            DURAL = DURA;

            ISSHProperties_DURA DURAP;
            // Computed once per run, since it depends only on the position and not on the head.
            double d_min = GetMminDistanceForReinforcement(position);

            if (m_c <= 0.2 * dm || IsPlusActivated && position.StealShearHead.IsLimitcPilzIgnored)
            {
                for (int i = 0; i <= DURAL.Count - 1; i++)
                {
                    DURAP = DURAL[i];
                    // For example, h = 300, c = 30 and d_min = 89.4 allow a head up to 180.6 mm.
                    // This limit has no 0.001 tolerance.
                    if (Math.Max(DURAP.h_UNP.get_Value(Linear.mm), DURAP.h_HT.get_Value(Linear.mm)) <= h - m_c - d_min || IsPlusActivated && position.StealShearHead.IsMaxHIgnored)
                    {
                        if (!IsPlusActivated || DURAP.A.get_Value(Linear.mm) * 4 <= 12 * (dm - m_c) || IsPlusActivated && position.StealShearHead.IsLimitExtentIgnored)
                        {
                            // A must be strictly larger than minCol, so A = 300 on a 300 mm column
                            // fails. This check has no plus override.
                            if (DURAP.A.get_Value(Linear.mm) > minCol)
                            {
                                if (DURAP.minCol.get_Value(Linear.mm) <= minCol || IsPlusActivated && position.StealShearHead.IsMinColumSizeIgnored)
                                {
                                    // Uses the same column-size lookup in VRds as the Halfenpilz
                                    // filter, with the same error when no key is small enough.
                                    double VRds = minCol > 400 ? DURAP.VRds[400] : DURAP.VRds[DURAP.VRds.Keys.Where(n => n <= minCol + 0.0001).Max()];
                                    if (VRds >= VEd)
                                    {
                                        DURAP.Rd.set_Value(Pointload.kN, VRds);
                                        m_AllowableSteelShearHeads.Add(DURAP);
                                    }
                                }
                            }
                        }
                    }
                }
            }

            // Removes duplicates by name in the same way as the other two filters.
            var items = m_AllowableSteelShearHeads.GroupBy(n => n.Name).ToList();

            m_AllowableSteelShearHeads.Clear();

            foreach (var item in items)
            {
                if (item.Count() > 1)
                {
                    m_AllowableSteelShearHeads.Add(
                        item.OrderByDescending(n => n.Rd).OrderByDescending(n => n.minCol).First()
                        );
                }
                else
                {
                    m_AllowableSteelShearHeads.Add(item.First());
                }
            }

            return (m_AllowableSteelShearHeads.Count > 0);
        }

        /// <summary>
        /// Only the two bar-based reinforcement descriptions give a computed depth.
        /// </summary>
        private double GetMminDistanceForReinforcement(HDBPosition position)
        {
            if (position.Geometry.Slab.RhoProvider is BarCountAndDiameter)
            {
                var RhoProvider = position.Geometry.Slab.RhoProvider as BarCountAndDiameter;
                var DiameterX = RhoProvider.get_DiameterX(Linear.mm);
                var DiameterY = RhoProvider.get_DiameterY(Linear.mm);
                var d_bu = this.d_bu(RhoProvider[Linear.mm]);

                // The minimum depth is the cover plus 1.15·(Øx + Øy + 2·d_bu). Bottom plates and
                // single foundations use the bottom cover Cu; all other slab types use the top cover Co.
                // Example: Co = 25, Øx = Øy = 12 and d_bu = 16 give 25 + 1.15·56 = 89.4 mm.
                return (position.Geometry.Slab.SlabType == SlabTyp.BottomPlate || position.Geometry.Slab.SlabType == SlabTyp.SingleFoundation ? position.Geometry.Slab.Cu[Linear.mm] :
                    position.Geometry.Slab.Co[Linear.mm]) + 1.15 * (DiameterX + DiameterY + 2 * d_bu);
            }
            else if (position.Geometry.Slab.RhoProvider is BarDistanceAndDiameter)
            {
                // Applies the same formula as the bar-count branch, with diameters and d_bu taken
                // from this provider.
                var RhoProvider = position.Geometry.Slab.RhoProvider as BarDistanceAndDiameter;
                var DiameterX = RhoProvider.get_DiameterX(Linear.mm);
                var DiameterY = RhoProvider.get_DiameterY(Linear.mm);
                var d_bu = this.d_bu(RhoProvider[Linear.mm]);

                return (position.Geometry.Slab.SlabType == SlabTyp.BottomPlate || position.Geometry.Slab.SlabType == SlabTyp.SingleFoundation ? position.Geometry.Slab.Cu[Linear.mm] :
                    position.Geometry.Slab.Co[Linear.mm]) + 1.15 * (DiameterX + DiameterY + 2 * d_bu);
            }

            // Any other reinforcement description falls back to the fixed 80 mm used by the other
            // two filters.
            return 80;
        }

        /// <summary>
        /// Rounds 0.08 · d down to the nearest of 32, 28, 25, 20, 16 or 14, with 12 as the floor.
        /// For example, d = 220 gives 17.6 and returns 16, and any d below 175 returns 12.
        /// </summary>
        private double d_bu(double d)
        {

            var d_k = 0.08 * d;

            if (d_k >= 32)
                return 32;
            if (d_k >= 28)
                return 28;
            if (d_k >= 25)
                return 25;
            if (d_k >= 20)
                return 20;
            if (d_k >= 16)
                return 16;
            if (d_k >= 14)
                return 14;
            return 12;
        }

        #endregion
        #endregion
    }
}
