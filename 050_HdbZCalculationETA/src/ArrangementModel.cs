/*
 * Holds the inputs for calculating an arrangement: the arrangement type (tangential by default),
 * four tangential distance factors, the perimeter geometry, ring count, product name, resulting
 * arrangement and slab type. Every property is freely settable except the application service
 * container, which is fixed by the constructor.
 */
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Perimeter.Contracs;

using HdbZ.Contracts;

namespace HdbZ.Calculation.ETA
{
    /// <summary>
    /// Dient der vereinfachte Verwaltung der Informationen
    /// zur Berechnung der Anordnung
    /// </summary>
    [System.Serializable]
    internal class ArrangementModel : IArrangementModel
    {
        public ArrangementModel(SOLRITO.Contracts.IApplicationService serviceContainer)
        {
            this.ServiceContainer = serviceContainer;
        }
        #region Public Felder
        public EHdbZArrangement ArrangementType { get; set; } = EHdbZArrangement.ArrangementTangential;


        /// <summary>
        /// Default factors rise ring by ring (0.75, 1.25, 1.75) and then stay at 2.0 for the last
        /// property.
        /// </summary>
        public double TangentialDistanceFactor_Ring1 { get; set; } = 0.75d;


        public double TangentialDistanceFactor_Ring2 { get; set; } = 1.25d;


        public double TangentialDistanceFactor_Ring3 { get; set; } = 1.75d;


        public double TangentialDistanceFactor_Ring4n { get; set; } = 2.0d;


        public IPerimeterModel GeometryModel { get; set; }
        public int RingCount { get; set; }
        public string HDBZName { get; set; }
        public IHDBZArrangement Arrangement { get; set; }
        public SlabTyp SlabType { get; set; }
        public double lx { get; set; }
        public double ly { get; set; }
        /// <summary>
        /// Read-only, so it keeps the instance passed to the constructor for the lifetime of the
        /// model.
        /// </summary>
        public IApplicationService ServiceContainer { get; }
        #endregion



    }
}
