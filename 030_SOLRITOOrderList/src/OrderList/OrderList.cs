/*
 * Builds the rows of a project's order list from its positions and keeps the list's address data,
 * which is written into and read back from the project XML inside an ORDERLIST element. Show walks
 * the data tree for positions, filters them by the checked elements, rebuilds the rows and asks
 * the printing service for a preview. For each position, rows come from its stud rail elements,
 * then its lattice girders, then its HdbZ positions, then its steel shear head. A marking already
 * listed for the same position only raises that row's count. Row numbers follow this rebuild
 * order.
 */
using SOLRITO.Contracts;
using SOLRITO.OrderList.Properties;
using SOLRITO.Project;
using SellaVia.Measurement;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using SOLRITO.OrderList.AddressData;
using SellaVia.Data;

namespace SOLRITO.OrderList.OrderList
{
    /// <summary>
    /// The order list of the project: its rows are made from the chosen positions, its address
    /// data is kept in the project file (ORDERLIST after the data).
    /// </summary>
    [Service]
    internal class OrderList : IOrderListService
    {
        /// <summary>
        /// Source positions for the rows; replaced by Show and by the constructor that takes a
        /// list.
        /// </summary>
        private List<HDBPosition> _positionList = new List<HDBPosition>();
        private List<IOrderListElement> _elementList = new List<IOrderListElement>();
        /// <summary>
        /// Replaced by ReadXML, written by GetXML.
        /// </summary>
        private OrderListAddressData _addressData = new OrderListAddressData();

        public OrderList()
        {
        }

        /// <summary>
        /// The given list is stored by reference and the rows are built at once; later changes to
        /// that list appear only after another rebuild.
        /// </summary>
        public OrderList(List<HDBPosition> positions)
        {
            _positionList = positions;
            CreateElementList();
        }

        /// <summary>
        /// Both this and the interface property return the same list object that the rebuild clears
        /// and refills, so a caller holding it sees the rows change on the next Show.
        /// </summary>
        public List<IOrderListElement> Elements { get { return _elementList; } }

        IList<IOrderListElement> IOrderListService.Elements { get { return _elementList; } }

        public IOrderListAddressData AddressData { get { return _addressData; } }

        public string GetXML()
        {
            // The address data supplies the inner XML; ReadXML looks for this element directly
            // under the document element.
            return "<ORDERLIST>" + _addressData.GetXMLValues() + "</ORDERLIST>";
        }

        /// <summary>
        /// A project without an order list gives empty address data.
        /// </summary>
        public void ReadXML(XmlDocument xmlDoc)
        {
            // A new object replaces the old one before reading, so address data from a previously
            // loaded project is dropped.
            _addressData = new OrderListAddressData();
            _addressData.SetXMLValues(xmlDoc.DocumentElement.SelectSingleNode("ORDERLIST"));
        }

        /// <summary>
        /// Makes the rows from the positions checked in the project explorer (all positions when
        /// none is checked, as the parts list does) and shows the order list's print preview.
        /// </summary>
        public void Show(object parameter)
        {
            // A parameter of another type, null, or an empty list leaves the filter open, so every
            // position in the tree is used.
            var checkedElements = parameter as List<DataElement>;
            var data = ApplicationServices.getSingletonService<IDataElementService>().Root;
            // Positions keep the depth-first order of the tree, which sets the row order and
            // numbering.
            _positionList = AllPositions(data.RootComponent)
                .Where(p => checkedElements == null || checkedElements.Count == 0 || checkedElements.Contains(p)).ToList();
            CreateElementList();
            (ApplicationServices.GetInstance().GetService(typeof(IPrintingService)) as IPrintingService)?.PreView(EPrintSubject.OrderList);
        }

        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
        }

        public void Dispose()
        {
        }

        /// <summary>
        /// Descends into each child component, yields each position and skips any other element, so
        /// positions come out in depth-first tree order.
        /// </summary>
        private static IEnumerable<HDBPosition> AllPositions(StructureComponent component)
        {
            foreach (StructureElement element in component.List)
            {
                if (element is StructureComponent child)
                    foreach (var position in AllPositions(child))
                        yield return position;
                else if (element is HDBPosition position)
                    yield return position;
            }
        }

        private void CreateElementList()
        {
            // Elements is the same list as _elementList; without clearing, a second Show would add
            // its counts onto the old rows.
            Elements.Clear();

            foreach (HDBPosition position in _positionList)
            {
                IRailList railList = position.RailList;

                string positionName = GetPostionName(position);

                #region RailList

                if (railList != null)
                    foreach (IStudRail rail in railList)
                        foreach (IStudRailElement railElement in rail.Elements)
                            AddStudRailElement(positionName, position.Common.DesignCode,
                                               position.Common.Count,
                                               railElement, position, false);

                #endregion RailList

                #region LatticeGirdeList

                // Girders are added shortest first, and below HdbZ positions by element name, so
                // their rows within a position keep a fixed order.
                var latticeGridList = position.CAD.LatticeGirderList;
                if (latticeGridList != null)
                    foreach (var stud in latticeGridList.OrderBy(n => n.Length))
                        AddStudRailElement(positionName, position.Common.DesignCode,
                                               position.Common.Count,
                                               stud.Name, position, false);
                #endregion LatticeGirdeList

                #region HdbZList

                var hdbZPositions = position.CAD.HdbZPositions;
                if (hdbZPositions != null)

                    foreach (var hdbZ in hdbZPositions.OrderBy(n => n.ElementName))
                        AddStudRailElement(positionName, position.Common.DesignCode,
                                               position.Common.Count,
                                               hdbZ.ElementName, position, false);
                #endregion HdbZList

                //Shear Head hat anderes Handling, somit muss dieser im Standard nachträglich angehängt werden!
                if (position.StealShearHead != null && position.StealShearHead.Marking.Length > 0)
                {
                    // The shear head is added last for its position and is the only row passed
                    // true for the shear head flag.
                    string marking = position.StealShearHead.Marking;
                    //Prüft, ob der Antirost-Schnitt abgesetzt ist. Zusatztext wird angehängt.
                    if (position.StealShearHead[Linear.mm] < 0.0001)
                    {
                        // A value below 0.0001 mm, zero included, appends the resource text after
                        // a space.
                        marking = string.Format("{0} {1}", marking, Resources.WithAntirustCoating);
                    }

                    AddStudRailElement(positionName, position.Common.DesignCode,
                                       position.Common.Count,
                                       marking, position, true);
                }
            }
        }

        /// <summary>
        /// A position with no parent, or whose parent text is empty, keeps its own text; otherwise
        /// the parent path is prefixed, e.g. P1 under B1 under E2 under a root with empty text
        /// gives "E2.B1 - P1".
        /// </summary>
        private string GetPostionName(HDBPosition position)
        {
            string name = "";
            if (position.Parent == null || position.Parent.Text == "")
            {
                name = position.Text;
            }
            else
            {
                name = string.Format("{0} - {1}", GetParentName(position.Parent), position.Text);
            }
            return name;
        }

        /// <summary>
        /// Walks upward joining texts with dots and stops at a component whose own parent has empty
        /// text.
        /// </summary>
        private string GetParentName(SellaVia.Data.StructureComponent parent)
        {
            string name = "";
            name = parent.Text;
            if (parent.Parent.Text != "")
            {
                name = string.Format("{0}.{1}", GetParentName(parent.Parent), name);
            }
            return name;
        }

        /// <summary>
        /// Rows are merged by marking plus the position's hash code; a match adds this position's
        /// count, so one marking met twice in a position with Count 3 gives one row with count 6.
        /// New rows are numbered list count plus one, so numbers run 1, 2, 3 in order of first
        /// appearance and merged entries use no number.
        /// </summary>
        private void AddStudRailElement(string positionName, string designCode,
                                        int positionCount, IStudRailElement studRailElement, HDBPosition position,
                                        bool isSteelShearHead)
        {
            foreach (OrderListElement element in _elementList)
                if (element.Marking == studRailElement.Marking
                    && element.GetPosHashCode() == position.GetHashCode())
                {
                    element.Count += positionCount;
                    return;
                }
            _elementList.Add(new OrderListElement(_elementList.Count + 1, positionName,
                                                  designCode, positionCount, studRailElement.Marking,
                                                  position, isSteelShearHead));
        }

        /// <summary>
        /// Same merging and numbering as the overload above, for rows known only by a name string:
        /// lattice girders, HdbZ positions and the shear head marking.
        /// </summary>
        private void AddStudRailElement(string positionName, string designCode,
                                        int positionCount, string elementName, HDBPosition position,
                                        bool isSteelShearHead)
        {
            foreach (OrderListElement element in _elementList)
                if (element.Marking == elementName
                    && element.GetPosHashCode() == position.GetHashCode())
                {
                    element.Count += positionCount;
                    return;
                }
            _elementList.Add(new OrderListElement(_elementList.Count + 1, positionName,
                                                  designCode, positionCount, elementName,
                                                  position, isSteelShearHead));
        }
    }
}
