using SOLRITO.Contracts;

namespace HdbZ.Results
{
    /// <summary>
    /// Erzeugt das Ergebnis für die ETad
    /// </summary>
    public class ETADResults : HdbZ.Contracts.IETADResults
    {
        #region ctor

        /// <summary>
        /// Erzeugt für die mitgegebenen Daten im Ergebnis an
        /// </summary>
        /// <param name="serviceContainer">Inhalt aus dem die Ergebnisse aufgebaut werden</param>
        /// <param name="kernel">Kernel Ergbenis Cte</param>
        public ETADResults(IApplicationService serviceContainer, HdbZ.Contracts.IETADResults kernel)
        {
            // Static results are always present and are wrapped without a null check, so a kernel
            // without static results fails here.
            this.StaticResults = new ETAResults(serviceContainer, kernel.StaticResults);
            // Seismic results are optional and stay null when the kernel has none.
            if (kernel.SeismicResults != null)
            {
                this.SeismicResults = new ETAResults(serviceContainer, kernel.SeismicResults);
            }

            // The static error takes precedence; a seismic error is reported only when the static
            // check has none.
            this.ErrorID = 0;

            if (this.StaticResults.ErrorID != 0)
            {
                this.ErrorID = this.StaticResults.ErrorID;
            }

            if ((this.ErrorID == 0) && (this.SeismicResults != null) && (this.SeismicResults.ErrorID != 0))
            {
                this.ErrorID = this.SeismicResults.ErrorID;
            }
        }

        #endregion
        #region IResults members

        /// <summary>
        /// Die seismischen Ergebnisse des Durchstanzens.
        /// </summary>
        public HdbZ.Contracts.IETAResults SeismicResults
        {
            get;
            private set;
        }

        /// <summary>
        /// Die statischen Ergebnisse des Durchstanzens.
        /// </summary>
        public HdbZ.Contracts.IETAResults StaticResults
        {
            get;
            private set;
        }

        public int ErrorID
        {
            get;
            private set;
        }

        #endregion
    }
}
