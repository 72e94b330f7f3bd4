/*
 * Input to IHDBZArrangementStrategy.GetArrangement: the perimeter geometry, ring count, name,
 * arrangement type and result, four ring factors and a service container. Only SlabType, lx and ly
 * have setters.
 */
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;

namespace HdbZ.Contracts
{
    public interface IArrangementModel
    {
        IPerimeterModel GeometryModel { get; }
        int RingCount { get; }
        string HDBZName { get; }
        EHdbZArrangement ArrangementType { get; }
        IHDBZArrangement Arrangement { get; }
        /// <summary>
        /// There are four factors: one each for rings 1 to 3, and one named Ring4n.
        /// </summary>
        double TangentialDistanceFactor_Ring1 { get; }
        double TangentialDistanceFactor_Ring2 { get; }
        double TangentialDistanceFactor_Ring3 { get; }
        double TangentialDistanceFactor_Ring4n { get; }
        SOLRITO.Contracts.EnumDictionary.SlabTyp SlabType { get; set; }
        double lx { get; set; }
        double ly { get; set; }
        IApplicationService ServiceContainer { get; }
    }
}
