using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using SellaVia.Measurement;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the general input page (GeneralInputPage). Name, slab and element type,
    /// placing and the given arrangement are bound through Position; the element count and the
    /// anchor diameters the calculation can choose are given here.
    /// </summary>
    public class GeneralInputViewModel : ViewModelBase
    {
        /// <summary>
        /// The lists of the page follow the design code, the geometry case, the element type and
        /// the slab type: a change of one of them shows the page anew.
        /// </summary>
        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                case "Common.DesignCode":
                case "Common.UnitCase":
                case "Arrangement.Art":
                case "Slab.SlabType":
                    OnUpdate();
                    break;
            }
        }

        /// <summary>
        /// Gets or sets the element count of the given arrangement; text that does not parse is
        /// ignored.
        /// </summary>
        public string CombinationCount_Value
        {
            get { return Position.Arrangement.Combinations.ElementCount.ToString(); }
            set
            {
                int tmp;
                if (int.TryParse(value, out tmp))
                {
                    Position.Arrangement.Combinations.ElementCount = tmp;
                }
            }
        }

        /// <summary>
        /// "auto" and the anchor diameters in mm that the design code offers for the element and
        /// slab type, as the calculation reads Arrangement.AnchorChoice.
        /// </summary>
        public IList<string> AnchorDiameter_List
        {
            get
            {
                var list = new List<string> { "auto" };
                if (DesignCode != null)
                {
                    DesignCode.GetListOfAnchorDiameters(Position.Arrangement.Art, Position.Geometry.Slab.SlabType);
                    list.AddRange(DesignCode.ListOfAnchorDiameters.Select(d => d.get_Value(Linear.mm).ToString()));
                }
                return list;
            }
        }
    }
}
