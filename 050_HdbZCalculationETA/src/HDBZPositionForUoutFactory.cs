/*
 * Fills the position list of a PerimeterModel_HDBZ_ua with the stirrups used for the outer
 * perimeter check. The current overload takes them from a finished arrangement and keeps only its
 * outermost ring. The older overload chose a corner, edge or internal strategy from column type
 * and edge type. Because it is marked obsolete with error set, any call to it fails to compile.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using HdbZ.Calculation.ETA.Strategies;
using HdbZ.Contracts;

namespace HdbZ.Calculation.ETA
{
    /// <summary>
    /// Erstellt die Lage der HDBZ für unterschiedliche Perimeter-Geometrien
    /// zur Berechenung des durchstanzwiderstandes (Uout)
    /// </summary>
    internal class HDBZPositionForUoutFactory
    {
        #region Private Felder

        /// <summary>
        /// One instance of each strategy is created per factory and reused on every call.
        /// </summary>
        HDBZPositionForUoutStrategy_Internal strategy_Internal = new HDBZPositionForUoutStrategy_Internal();
        HDBZPositionForUoutStrategy_Edge strategy_Edge = new HDBZPositionForUoutStrategy_Edge();
        HDBZPositionForUoutStrategy_Corner strategy_Corner = new HDBZPositionForUoutStrategy_Corner();

        #endregion

        #region Konstruktoren
        public HDBZPositionForUoutFactory() { }
        #endregion

        #region Methoden öffentlich

        /// <summary>
        /// Erstellt die Positionen der Hammerkopfbügel. 
        /// Die Anzahl der Elemente hängt von den Maßen des Perimeters ab.
        /// </summary>
        /// <param name="hdbzName"></param>
        /// <param name="model"></param>
        /// <param name="distanceToColumn"></param>
        [Obsolete("Dies Funktion nicht mehr benutzten. Die Positionen werden immer aus der Anordnung generiert!!!", true)]
        public void CreateHDBZPositions(string hdbzName, PerimeterModel_HDBZ_ua model, double distanceToColumn)
        {
            // Both overloads clear the list first, so each call replaces earlier positions rather
            // than appending to them.
            model.hDBZPositions.Clear();

            HDBZPositionForUoutStrategy_Base strategy = null;

            switch (model.ColumnType)
            {
                // Blade and wall columns are rectangle models with blade sides.
                case EColumnType.Rectangle:

                    switch (model.EdgeType)
                    {
                        case EEdgeType.None:
                            strategy = this.strategy_Internal;
                            break;
                        case EEdgeType.Edge:
                            strategy = this.strategy_Edge;
                            break;
                        case EEdgeType.Corner:
                            strategy = this.strategy_Corner;
                            break;
                    }
                    break;

                case EColumnType.InternalCorner:
                    strategy = this.strategy_Corner;
                    break;
                case EColumnType.Wallend:
                    strategy = this.strategy_Edge;
                    break;
            }

            // With no matching column or edge type, the strategy stays null and the list is left
            // empty.
            if (strategy != null)
            {
                strategy.CreateHDBZPositions(hdbzName, model, distanceToColumn);
            }
        }

        /// <summary>
        /// Erstellt die Positionen der ETA auf Basis es ETAArrangements.
        /// </summary>
        /// <param name="arrangement"></param>
        /// <param name="model"></param>
        public void CreateHDBZPositions(
            IHDBZArrangement arrangement,
            PerimeterModel_HDBZ_ua model)
        {
            model.hDBZPositions.Clear();

            // A missing arrangement, a null element list or an empty element list leaves the model
            // with no positions.
            if (arrangement?.Elements == null || arrangement.Elements.Count == 0)
            {
                return;
            }

            // Selects the outermost ring. For example, with elements in rings 1, 2 and 3, only the
            // ring 3 elements are kept.
            int ringNumber = arrangement.Elements.Max(n => n.RingNumber);

            List<IHDBZPosition> selection = arrangement.Elements.Where(n => n.RingNumber == ringNumber).ToList();

            // Sorted with the default comparer of the position type, so the order in the model
            // does not depend on the order of the arrangement's elements.
            selection.Sort();

            model.hDBZPositions.AddRange(selection);
        }

        #endregion
    }
}
