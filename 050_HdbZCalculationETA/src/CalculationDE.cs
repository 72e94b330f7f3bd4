/*
 * Runs a design check as a static calculation and, when the DIN4149 flag is set on it, also as a
 * seismic copy of the same data, then merges their results. Start rebuilds SetOfCalculations for
 * each run, executes the static calculation first and the seismic one only after it, and keeps the
 * first nonzero error ID with the static one taking priority. When both runs succeed and neither
 * needs repeating or switches to HDB, SummaryCalculation builds one merged arrangement and applies
 * it to both calculations. Events of the inner calculations are re-raised through this object's
 * own Requesting and PropertyChanged events.
 */
using ASFrame.Extensions;
using HdbZ.Arrangement;
using HdbZ.Calculation.Contracts;
using HdbZ.Contracts;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Common;
using SellaVia.Measurement;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Runtime.Serialization.Formatters.Binary;
using CC = HdbZ.Calculation.Contracts;



namespace HdbZ.Calculation.ETA
{
    [Serializable]
    public class CalculationDE : CC.IDesignCodeMultipleCalculation, IETADResults
    {
        public event IRequesting.RequestingEventHandler Requesting;
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Always present; created in the constructor with its events forwarded for the lifetime of
        /// this object.
        /// </summary>
        private CalculationEU staticCalculation;
        /// <summary>
        /// Null unless the last Start found DIN4149 set; it is then a deep copy of
        /// staticCalculation.
        /// </summary>
        private CalculationEU seismicCalculation;
      
        /// <summary>
        /// Excluded from serialization; Start reads the current model from it.
        /// </summary>
        [NonSerialized]
        private IViewController viewController;

        #region .ctor
        public CalculationDE(IApplicationService serviceContainer)
        {
            staticCalculation = new CalculationD(serviceContainer);
            staticCalculation.Requesting += baseCalculation_Requesting;
            staticCalculation.PropertyChanged += baseCalculation_PropertyChanged;
            SetOfCalculations = new List<IDesignCodeCalculation> { staticCalculation };
            viewController = serviceContainer.GetService<IViewController>();
        }
        #endregion

        #region Properties
        public IDesignCodeCalculation BaseCalculation => staticCalculation;
        public IList<IDesignCodeCalculation> SetOfCalculations { get; private set; }
        public IDesignCodeCalculation CurrentCalculation { get; private set; }
        #endregion

        #region Implementation ICalculationStrategy
        public IStatus Status
        {
            get
            {
                // Returns the first status that is not OK, checking the static one first: static
                // OK and seismic not OK gives the seismic status; otherwise the static status.
                if (seismicCalculation == null || (!staticCalculation.Status.OK)) return staticCalculation.Status;
                return staticCalculation.Status.OK && seismicCalculation.Status.OK ? staticCalculation.Status : seismicCalculation.Status;
            }
        }

        #endregion

        #region IDirtyAble

        /// <summary>
        /// True if either existing calculation has to be repeated.
        /// </summary>
        public bool IsRepeated => seismicCalculation == null ? staticCalculation.IsRepeated : staticCalculation.IsRepeated || seismicCalculation.IsRepeated;

        #endregion


        #region Specific

        public bool IsDataWritingBack { get => staticCalculation.IsDataWritingBack; set => staticCalculation.IsDataWritingBack = value; }

        #endregion

        public IETAResults SeismicResults => seismicCalculation;
        public IETAResults StaticResults => staticCalculation;
        public int ErrorID => errorID;

        #region IServiceProvider Members

        /// <summary>
        /// Both service lookups are unsupported on this object and always throw.
        /// </summary>
        public T GetService<T>()
        {
            throw new NotSupportedException();
        }

        public object GetService(Type serviceType)
        {
            throw new NotSupportedException();
        }
        #endregion

        #region ICalculationStrategy Members
        public void Refresh()
        {
            // A changed blade-column state is reported through BladeColumnRequest only when data
            // is not being written back.
            var previousValue = staticCalculation.IsBladeColumn;
            staticCalculation.DesignCodeCalculationRefresh();
            if(!IsDataWritingBack && previousValue != staticCalculation.IsBladeColumn)
            {
                staticCalculation.BladeColumnRequest();
            }
        }

        public void Start()
        {
            // Start rebuilds the list each run so a seismic calculation from an earlier run is
            // dropped.
            SetOfCalculations.Clear();
            SetOfCalculations.Add(staticCalculation);
            seismicCalculation = null;
            errorID = 0;
            if (staticCalculation.DIN4149)
            {
                // The clone is taken while DIN4149 is still set, so the seismic copy keeps the
                // flag; the static one loses it on the next line.
                seismicCalculation = CloneData(staticCalculation);
                SetOfCalculations.Add(seismicCalculation);
                staticCalculation.DIN4149 = false;
                HDBPosition currentPosition = ((IController)viewController).Model as HDBPosition;
                // The seismic copy differs from the static data by its VEd, taken from the
                // earthquake punching shear force of the current position.
                seismicCalculation.VEd = currentPosition.Loads.StaticLoad.PunchingShearforceEarthquake.Value(Pointload.N);
            }
            SetOfCalculations.ToList().ForEach(n =>
            {
                CurrentCalculation = n;
                // The static calculation always runs first, with its events forwarded permanently
                // since the constructor.
                if(n == staticCalculation)
                {
                    n.Start();
                    return;
                }
                // The seismic run is skipped entirely when the static one must be repeated.
                if (!staticCalculation.IsRepeated)
                {
                    if (staticCalculation.ErrorID == 0)
                    {
                        // Events are forwarded only for the duration of this run and detached
                        // afterwards.
                        n.Requesting += baseCalculation_Requesting;
                        n.PropertyChanged += baseCalculation_PropertyChanged;
                        n.Start();
                        n.Requesting -= baseCalculation_Requesting;
                        n.PropertyChanged -= baseCalculation_PropertyChanged;
                    }
                    else
                    {
                        // After a static error the seismic run proceeds without forwarding, and a
                        // repeat flag it raises together with an error is cleared.
                        n.Start();
                        if ((n as CalculationEU).ErrorID != 0 && (n as CalculationEU).IsRepeated)
                        {
                            (n as CalculationEU).SetIsRepeated(false);
                        }
                    }
                }
            });
            CurrentCalculation = null;
            // The static error wins; the seismic error is used only when the static one is zero.
            if (staticCalculation.ErrorID != 0)
            {
                errorID = staticCalculation.ErrorID;
            }
            if (errorID == 0)
            {
                if (seismicCalculation != null && seismicCalculation.ErrorID != 0)
                {
                    errorID = seismicCalculation.ErrorID;
                }
            }
            // Merging needs both runs complete: nothing to repeat, no switch to HDB and no error.
            if (seismicCalculation != null
                && !staticCalculation.IsRepeated && !seismicCalculation.IsRepeated
                && !staticCalculation.IsSwitchToHDB && !seismicCalculation.IsSwitchToHDB
                && errorID == 0)
            {
                SummaryCalculation();
            }
        }
        #endregion
        /// <summary>
        /// Deep-copies a calculation by binary serialization; a null input yields null.
        /// </summary>
        private CalculationEU CloneData(CalculationEU @base)
        {
            if (@base == null)
            {
                return null;
            }
            // Handlers are removed during serialization and added back afterwards, so only the
            // original remains subscribed here.
            @base.Requesting -= baseCalculation_Requesting;
            @base.PropertyChanged -= baseCalculation_PropertyChanged;
            Stream stream = new MemoryStream();
            var formatter = new BinaryFormatter();
            formatter.Serialize(stream, @base);
            stream.Seek(0, SeekOrigin.Begin);
            CalculationEU calc = (CalculationEU)formatter.Deserialize(stream);
            // The copy is given the same service container as the original.
            calc.ServiceContainer = @base.ServiceContainer;
            stream.Close();
            @base.Requesting += baseCalculation_Requesting;
            @base.PropertyChanged += baseCalculation_PropertyChanged;

            return calc;
        }
        private void SummaryCalculation()
        {
            // One arrangement is built from both arrangements using the static calculation's d,
            // and both calculations are then recalculated with it.
            var arrangement = HDBZArrangementStrategyFactory.GetHDBZMergeArrangementStrategy().CreateArrangement(staticCalculation?.Arrangement,
                                                                                                                seismicCalculation?.Arrangement,
                                                                                                                staticCalculation.d);
            staticCalculation.Calculation_Arrangement(arrangement);
            seismicCalculation.Calculation_Arrangement(arrangement);
            // Same priority as in Start: static error first, then seismic.
            if (staticCalculation.ErrorID != 0)
            {
                errorID = staticCalculation.ErrorID;
            }

            if (errorID == 0)
            {
                if (seismicCalculation != null && seismicCalculation.ErrorID != 0)
                {
                    errorID = seismicCalculation.ErrorID;
                }
            }
        }

        /// <summary>
        /// Re-raises events from inner calculations with the original sender, not this object.
        /// </summary>
        private void baseCalculation_PropertyChanged(object sender, PropertyChangedEventArgs e) => PropertyChanged?.Invoke(sender, e);
        private void baseCalculation_Requesting(object sender, RequestEventArgs e) => Requesting?.Invoke(sender, e);
        private void firePropertyChanged(string propertyName) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));


        /// <summary>
        /// Zero means no error; reset at the start of each run.
        /// </summary>
        int errorID = 0;
    }
}
