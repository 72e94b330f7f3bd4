using SOLRITO.Perimeter.Contracs;
using HdbZ.Contracts;
using System;
using System.Collections.Generic;
using System.Drawing;

namespace HdbZ.Calculation.ETA
{
    /// <summary>
    /// Für den Nachweis der Durchstanzkraft der ETA im Rundschnitt müssen die Hammerkopfbügelpositionen
    ///bei Stützen am Rand bzw. Eckstützen anders erstell werden, als bei der Bemessung der Schubkraft.
    ///
    ///Dies erfolgt für den Rundschnitt bei Eckstützen/Stützen am Rand senkrecht zum Rand.
    ///Bei der Schubkraft wird jedoch parallel zum Rand erstellt.
    ///
    ///Die Klasse "PerimeterModel_HDBZ_ua" kapselt ein "PerimeterModel" und fügt noch die Eigenschaft "DistanceToUout" hinzu,
    ///in welcher der Schnittpunkt U_out angegeben wird. Zusätzlich besitzt die Klasse eine Liste, in welcher
    ///die Positionen der HDBZ gespeichert werden.
    /// </summary>
    [Serializable]
    internal class PerimeterModel_HDBZ_ua : IPerimeterModel_HDBZ_ua, IPerimeterModel
    {
        #region Private Felder

        /// <summary>
        /// Every perimeter property below reads and writes through to this wrapped model, so
        /// setting EdgeX, EdgeY, EdgeType or ColumnBounds here changes the wrapped model as well.
        /// </summary>
        private IPerimeterModel mainModel;
        #endregion

        #region Konstruktoren
        public PerimeterModel_HDBZ_ua(IPerimeterModel model)
        {
            mainModel = model;
        }
        #endregion

        #region Public Felder

        /// <summary>
        /// Schnittpunkt 
        /// </summary>
        public double DistanceToUout { get; set; } = 0;


        /// <summary>
        /// Positionsliste ohne Möglichkeit der Wahl. Wird für diese Berechnung fest gesetzt.
        /// </summary>
        public List<IHDBZPosition> hDBZPositions { get; } = new List<IHDBZPosition>();

        #endregion



        #region Public Eigenschaften 

        public EColumnType ColumnType
        {
            get { return mainModel.ColumnType; }
        }

        public EEdgeType EdgeType
        {
            get { return mainModel.EdgeType; }
            set { mainModel.EdgeType = value; }
        }


        public IEdgeModel EdgeX
        {
            get { return mainModel.EdgeX; }
            set { mainModel.EdgeX = value; }
        }


        public IEdgeModel EdgeY
        {
            get { return mainModel.EdgeY; }
            set { mainModel.EdgeY = value; }
        }

        public RectangleF ColumnBounds { get => mainModel.ColumnBounds; set => mainModel.ColumnBounds = value; }
        public IList<IOpening> Openings => mainModel.Openings;
        public string DesignCode => mainModel.DesignCode;
        public double dm => mainModel.dm;
        public double SlabContourFactor => mainModel.SlabContourFactor;

        public bool aIsBladeColumn { get => mainModel.aIsBladeColumn; set => mainModel.aIsBladeColumn = value; }
        public bool bIsBladeColumn { get => mainModel.bIsBladeColumn; set => mainModel.bIsBladeColumn = value; }

        public bool IsBladeColumn => mainModel.IsBladeColumn;

        /// <summary>
        /// Gives access to the wrapped model itself, for callers that need the original rather than
        /// this wrapper.
        /// </summary>
        public IPerimeterModel BaseModel
        {
            get { return this.mainModel; }
        }

        public IPerimeterShapeProperties CurrentPerimeterShape => mainModel.CurrentPerimeterShape;


        #endregion

    }


}
