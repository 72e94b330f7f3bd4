/*
 * Lays out reinforcement bars for a slab on a BackgroundWorker. CalculateResults starts a run with
 * the options and an empty result. DoWork sizes the grid, resets the two height offsets and builds
 * the outline and opening polygons. It then hands each element option, in list order, to the basic
 * grid, mesh or single stave builder; these place full-length bars centred on the origin and pass
 * each one through ClipBar, which trims it to the outline and cuts openings out. Each builder
 * moves its side's offset by the diameters it placed, so option order sets bar heights, and
 * RunWorkerCompleted stores the result and raises Calculated.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows;
using System.Windows.Media.Media3D;
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using SellaVia.Clipping;
using SellaVia.Common;
using SellaVia.Data;
using SellaVia.Log;
using SellaVia.Measurement;
using SellaVia.ViewGraphic;
using Slab = SOLRITO.Project.Slab;
using Vector3D = System.Windows.Media.Media3D.Vector3D;

namespace SOLRITO.ReinforcementGrid
{
    /// <summary>
    /// Keeps per-run state in fields that the builders read and write in turn. The builders are
    /// called only from DoWork, after the grid size, offsets and polygons for that run have been
    /// set there.
    /// </summary>
    internal class ReinforcementCalculationManager
    {
        #region Members

        /// <summary>
        /// Replaced by CreateNewWorker, which detaches the old worker's handlers first. Because of
        /// that, only the worker held here can reach RunWorkerCompleted and publish a result.
        /// </summary>
        private BackgroundWorker m_worker;
        private IViewController _viewController;
        /// <summary>
        /// Set in the constructor from the controller's Model and read again at the start of every
        /// run. The polygon builders use it, and both error paths log it.
        /// </summary>
        private HDBPosition _position;
        private Slab _slab;
        /// <summary>
        /// Outline rebuilt by SetClippingPolygon on every run. ClipBar keeps only the parts of a
        /// bar that lie inside it, so a UnitCase that adds no points to it leaves every layer
        /// without bars.
        /// </summary>
        private vp_Polygon _clippingPolygon;
        /// <summary>
        /// One polygon per opening in OpeningsList, each grown by the nomCx and nomCy values. The
        /// list is rebuilt on every run; when it is empty, ClipBar skips opening clipping.
        /// </summary>
        private List<vp_Polygon> _openingClippingPolygons;
        /// <summary>
        /// Created once in the constructor and passed by ref to every vp_Polygon this class builds,
        /// so all outline and opening polygons share this one instance.
        /// </summary>
        private vp_Viewport _viewPort;
        /// <summary>
        /// Height for the next bar layer on the lower side. It starts at Cu and grows by each
        /// layer's diameter; for example, from 40 a 12 grid layer puts its bars at 46 and leaves
        /// the offset at 52.
        /// </summary>
        private double _lowerOffsett;
        /// <summary>
        /// Height for the next layer on the upper side: it starts at h minus Co and shrinks by each
        /// layer's diameter. With h 300 and Co 40 it starts at 260, a 12 bar sits at 254, and 248
        /// remains for the next layer.
        /// </summary>
        private double _upperOffsett;
        /// <summary>
        /// Full bar length along X. Bars start at minus half of it, so the grid spans -X/2 to X/2
        /// around the origin, and the basic grid loops stop at these same bounds.
        /// </summary>
        private double _reinforcementGridXDimension;
        private double _reinforcementGridYDimension;
        /// <summary>
        /// Read from the options at the start of every run. They shrink the single-foundation and
        /// edge outlines and grow every opening polygon, so they must be set before the polygons
        /// are built.
        /// </summary>
        private double _nomCx;
        private double _nomCy;
        #endregion Members

        /// <summary>
        /// Event signals that calculation of a new result was done
        /// </summary>
        public event EventHandler Calculated;

        /// <summary>
        /// Null until the first run completes, then replaced as a whole by each published run's
        /// result object. Handlers of Calculated read the new value from here.
        /// </summary>
        public IReinforcementGridResults Results { get; set; }

        #region Constructors

        public ReinforcementCalculationManager(IViewController viewController)
        {
            // The argument goes through ThrowIfNull before it is stored. The position comes from
            // the Model by an as-cast, so a model of another type leaves _position null until
            // DoWork reads it again.
            _viewController = viewController.ThrowIfNull("viewController");
            _position = viewController?.Model as HDBPosition;
            // With m_worker still null here, CreateNewWorker only creates and wires the first
            // worker; it has nothing to detach or dispose.
            CreateNewWorker();
            _viewPort = new vp_Viewport();
        }
        #endregion Constructors

        #region Calculations

        /// <summary>
        /// Runs on the worker thread and fills param.Results, which RunWorkerCompleted publishes.
        /// The offset fields are shared state, so two runs must not overlap: a run cancelled by a
        /// newer one stops before its next layer.
        /// </summary>
        private void DoWork(object sender, DoWorkEventArgs e)
        {
            // The argument is the CalculationParameter built by CalculateResults, whose Results
            // object this run fills in place. The sender is the worker that raised the event,
            // which is used for the cancellation checks.
            CalculationParameter param = e.Argument as CalculationParameter;
            BackgroundWorker worker = sender as BackgroundWorker;
            // This check comes before any shared field is touched. A run cancelled while still
            // queued therefore leaves the offsets and polygons of the other run alone.
            if (worker.CancellationPending)
            {
                e.Cancel = true;
                return;
            }

            // The model is read again here so that changes made to the position since construction
            // are used for this run.
            _position = _viewController?.Model as HDBPosition;
            _nomCx = param.Options.NomCx;
            _nomCy = param.Options.NomCy;
            _slab = _position.Geometry.Slab;

            // Calculate base values
            if (_slab.SlabType != SlabTyp.SingleFoundation)
            {
                // The grid is square: 14 times the larger of dm and DmY, plus the larger of the
                // two column values. For example, dm 20, DmY 16 and column values 400 and 300 give
                // 20 × 14 + 400 = 680 in both directions.
                _reinforcementGridXDimension = Math.Max(_slab.dm.get_Value(Linear.mm), _slab.DmY.get_Value(Linear.mm)) * 7.0 * 2.0 + Math.Max(_position.Geometry.Column.get_a(Linear.mm), _position.Geometry.Column[Linear.mm]);
                _reinforcementGridYDimension = _reinforcementGridXDimension;
            }
            else
            {
                // A single foundation takes its own LX and LY, so its grid can be rectangular. For
                // instance, 2000 by 1500 gives X bars 2000 long and Y bars 1500 long.
                _reinforcementGridXDimension = _slab.SingleFoundationLX.get_Value(Linear.mm);
                _reinforcementGridYDimension = _slab.SingleFoundationLY.get_Value(Linear.mm);
            }

            // Both offsets are reset on every run, so layers placed in an earlier run never carry
            // over into the heights of this one.
            _lowerOffsett = _slab.Cu.get_Value(Linear.mm);
            _upperOffsett = _slab.h.get_Value(Linear.mm) - _slab.Co.get_Value(Linear.mm);

            // Both polygon builders read _position and the nomCx and nomCy values set above. They
            // must run before the loop because every builder clips through ClipBar, which reads
            // both polygon fields.
            SetClippingPolygon();
            setOpeningClippingPolygons();

            // iterate through all element options
            foreach (IReinforcementGridElementOptions elementOption in param.Options.ElementOptions)
            {
                // Checked once per option. A cancel that arrives while a layer is being built
                // takes effect before the next option, and the layers already added stay in
                // param.Results.
                if (worker.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }

                // Matches the element type string exactly. An option whose type is none of the
                // three cases adds no layer and leaves both offsets where they are.
                switch (elementOption.ElementType)
                {
                    case "Basic Grid":
                        // Only one of the two position checks can match, so a builder runs once
                        // for each option. That matters, because every builder call moves an
                        // offset. A position that is neither Above nor Below adds nothing.
                        if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Above))
                        {
                            param.Results.UpperReinforcementLayer.Add(CalculateBasicGridLayer(elementOption));
                        }

                        if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Below))
                        {
                            param.Results.LowerReinforcementLayer.Add(CalculateBasicGridLayer(elementOption));
                        }
                        break;
                    case "Reinforcement Mesh":
                        if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Above))
                        {
                            param.Results.UpperReinforcementLayer.Add(CalculateMeshLayer(elementOption));
                        }

                        if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Below))
                        {
                            param.Results.LowerReinforcementLayer.Add(CalculateMeshLayer(elementOption));
                        }
                        break;
                    case "Single Staves":
                        if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Above))
                        {
                            param.Results.UpperReinforcementLayer.Add(CalculateSingleStaveLayer(elementOption, param.Options));
                        }

                        if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Below))
                        {
                            param.Results.LowerReinforcementLayer.Add(CalculateSingleStaveLayer(elementOption, param.Options));
                        }
                        break;
                }
            }

            // The same parameter object goes back as the result, carrying the Results it was
            // handed with the new layers added.
            e.Result = param;
        }

        /// <summary>
        /// Raised on the thread that called RunWorkerAsync. If DoWork threw, the error is logged
        /// with the position data and nothing is published.
        /// </summary>
        private void RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // A cancelled run has no result.
            if (e.Cancelled)
            {
                // Reading e.Result on a cancelled run would throw, so this check has to come
                // first. A cancelled run also leaves Results and listeners untouched.
                return;
            }

            // When DoWork threw, e.Result would throw on access, so the method logs the error and
            // returns before the cast below.
            if (e.Error != null)
            {
                IDataElementService srv = ApplicationServices.GetInstance().GetService<IDataElementService>();
                LogWriter.Write(ELogType.Error, e.Error, srv.Root.GetDataXML(_position));
                return;
            }

            CalculationParameter param = e.Result as CalculationParameter;
            // The property is given the new object rather than being merged, so listeners see only
            // this run's layers.
            Results = param.Results;

            // after results are calculated - fire Calculated event
            if (Calculated != null)
            {
                // Raised only after Results is set, so handlers that read Results see the layers
                // of the run that just completed.
                Calculated(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Use this method for triggering a recalculation
        /// </summary>
        /// <param name="options"></param>
        public void CalculateResults(IReinforcementGridOptions options)
        {
            try
            {
                // wait until thread is idle
                if (m_worker.IsBusy)
                {
                    // DoWork checks CancellationPending before each layer, so the old run stops at
                    // the next one; a new worker is made so the new run starts at once.
                    m_worker.CancelAsync();
                    // The worker is replaced right after this call, whether or not the old run has
                    // stopped yet.
                    HdbApplication.DoEvents();

                    // The Cancel ist working asynchron (in background). That's why that can takes some time, until the 
                    // Background Worker is cancelt. To be sure we create a new one explicitly.
                    CreateNewWorker();
                }

                // A fresh results object is made for each call, so an older run still finishing on
                // a replaced worker adds its layers to its own object and never to this one.
                CalculationParameter param = new CalculationParameter
                {
                    Options = options,
                    Results = new ReinforcementGridResults()
                };

                // Kick off the asynchronous operation; this will not block
                m_worker.RunWorkerAsync(param);
            }
            catch (Exception ex)
            {
                // Any exception thrown while starting the run is logged with the position's data
                // and not rethrown, so the caller gets no error and Calculated is not raised.
                IDataElementService srv = ApplicationServices.GetInstance().GetService<IDataElementService>();
                LogWriter.Write(ELogType.Error, ex, srv.Root.GetDataXML(_position));
            }
        }

        private void CreateNewWorker()
        {
            if (m_worker != null)
            {
                // Handlers are detached before Dispose, so an old worker that is still in DoWork
                // finishes its run but never reaches RunWorkerCompleted here, and its result is
                // dropped.
                m_worker.DoWork -= DoWork;
                m_worker.RunWorkerCompleted -= RunWorkerCompleted;
                m_worker.Dispose();
            }

            // CancelAsync throws on a BackgroundWorker created without WorkerSupportsCancellation,
            // and CalculateResults calls it on busy workers, so this setting is required.
            m_worker = new BackgroundWorker
            {
                WorkerSupportsCancellation = true
            };

            m_worker.DoWork += DoWork;
            m_worker.RunWorkerCompleted += RunWorkerCompleted;
        }

        /// <summary>
        /// Calculates the bars for the single stave layer
        /// </summary>
        /// <param name="elementOption">Options for bar calculation of layer</param>
        /// <param name="optionsList">All options of the reinforcement grid</param>
        /// <returns></returns>
        private IList<IReinforcementBar> CalculateSingleStaveLayer(IReinforcementGridElementOptions elementOption, IReinforcementGridOptions optionsList)
        {
            List<IReinforcementBar> bars = new List<IReinforcementBar>();

            // The option is cast to the single stave interface. Its Direction, Count, Position,
            // Distance and IsDoubleStave values decide where the rows go.
            IReinforcementGridSingleStaveOptions layerSingleStaves = elementOption as IReinforcementGridSingleStaveOptions;

            double z;
            Vector3D direction;

            if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Above))
            {
                // Bar centres sit half a diameter inside the current offset. For example, upper
                // offset 260 and diameter 16 give z = 252, and lower offset 40 gives z = 48.
                z = _upperOffsett - layerSingleStaves.Diameter / 2.0;
            }
            else
            {
                z = _lowerOffsett + layerSingleStaves.Diameter / 2.0;
            }

            // Direction 0 lays bars along X with rows stepping in Y. Direction 90 lays bars along
            // Y with rows stepping in X. Any other value places no bars, but it still goes through
            // the offset step below.
            if (layerSingleStaves.Direction == 0)
            {
                // The first row sits at Position and each later row is Distance further on, for
                // Count rows. For example, Position 100, Distance 150 and Count 3 put rows at y =
                // 100, 250 and 400.
                double vertical = layerSingleStaves.Position;
                for (int j = 0; j < layerSingleStaves.Count; j++)
                {
                    direction = new Vector3D(1, 0, 0);
                    direction.Normalize();
                    if (!layerSingleStaves.IsDoubleStave)
                    {
                        IReinforcementBar leftToRightStave = new ReinforcementBar
                        {
                            Diameter = layerSingleStaves.Diameter,
                            ElementType = elementOption.ElementType,
                            IsMovable = true,
                            InsertionPoint = new Vector3D(-(_reinforcementGridXDimension / 2.0), vertical, z),
                            Direction = direction,
                            Length = _reinforcementGridXDimension
                        };
                        // ClipBar can return one trimmed bar, several pieces around openings, or
                        // an empty list. Every piece it returns is added.
                        IList<IReinforcementBar> tempBars = ClipBar(leftToRightStave);
                        if (tempBars != null)
                        {
                            foreach (IReinforcementBar reinforcementBar in tempBars)
                            {
                                bars.Add(reinforcementBar);
                            }
                        }
                    }
                    else
                    {
                        for (int k = 0; k < 2; k++)
                        {
                            // A double stave puts two touching bars at the row's position, offset
                            // by half a diameter on each side. Row 100 with diameter 12 gives y =
                            // 94 and y = 106.
                            double newVertical = k == 0 ? vertical - layerSingleStaves.Diameter / 2.0 : vertical + layerSingleStaves.Diameter / 2.0;
                            IReinforcementBar leftToRightStave = new ReinforcementBar
                            {
                                Diameter = layerSingleStaves.Diameter,
                                ElementType = elementOption.ElementType,
                                IsMovable = true,
                                InsertionPoint = new Vector3D(-(_reinforcementGridXDimension / 2.0), newVertical, z),
                                Direction = direction,
                                Length = _reinforcementGridXDimension
                            };
                            IList<IReinforcementBar> tempBars = ClipBar(leftToRightStave);
                            if (tempBars != null)
                            {
                                foreach (IReinforcementBar reinforcementBar in tempBars)
                                {
                                    bars.Add(reinforcementBar);
                                }
                            }
                        }
                    }

                    vertical += layerSingleStaves.Distance;
                }
            }
            else if (layerSingleStaves.Direction == 90)
            {
                // The same scheme as above, turned ninety degrees: rows start at Position along X,
                // step by Distance, and each bar runs the full Y dimension upward from -Y/2.
                double horizontal = layerSingleStaves.Position;
                for (int i = 0; i < layerSingleStaves.Count; i++)
                {
                    direction = new Vector3D(0, 1, 0);
                    direction.Normalize();
                    if (!layerSingleStaves.IsDoubleStave)
                    {
                        IReinforcementBar bottomToTopStave = new ReinforcementBar
                        {
                            Diameter = layerSingleStaves.Diameter,
                            ElementType = elementOption.ElementType,
                            IsMovable = true,
                            InsertionPoint = new Vector3D(horizontal, -(_reinforcementGridYDimension / 2.0), z),
                            Direction = direction,
                            Length = _reinforcementGridYDimension
                        };
                        IList<IReinforcementBar> tempBars = ClipBar(bottomToTopStave);
                        if (tempBars != null)
                        {
                            foreach (IReinforcementBar reinforcementBar in tempBars)
                            {
                                bars.Add(reinforcementBar);
                            }
                        }
                    }
                    else
                    {
                        for (int k = 0; k < 2; k++)
                        {
                            double newHorizontal = k == 0 ? horizontal - layerSingleStaves.Diameter / 2.0 : horizontal + layerSingleStaves.Diameter / 2.0;
                            IReinforcementBar bottomToTopStave = new ReinforcementBar
                            {
                                Diameter = layerSingleStaves.Diameter,
                                ElementType = elementOption.ElementType,
                                IsMovable = true,
                                InsertionPoint = new Vector3D(newHorizontal, -(_reinforcementGridYDimension / 2.0), z),
                                Direction = direction,
                                Length = _reinforcementGridYDimension
                            };
                            IList<IReinforcementBar> tempBars = ClipBar(bottomToTopStave);
                            if (tempBars != null)
                            {
                                foreach (IReinforcementBar reinforcementBar in tempBars)
                                {
                                    bars.Add(reinforcementBar);
                                }
                            }
                        }
                    }

                    horizontal += layerSingleStaves.Distance;
                }
            }

            // set offset for next layer
            IReinforcementGridElementOptions nextElement = null;
            // Layer height moves on only when the next option is not a single bar row in the same
            // direction on the same side; runs of parallel single bars in a row on one side share
            // one level. IndexOf finds the first match, so an option added twice is looked up at
            // its first position.
            if (optionsList.ElementOptions.IndexOf(elementOption) < optionsList.ElementOptions.Count - 1)
            {
                // The option that follows this one in the list. It stays null when this option is
                // the last, and then neither offset moves.
                nextElement = optionsList.ElementOptions[optionsList.ElementOptions.IndexOf(elementOption) + 1];
            }
            // Only the exact ReinforcementSingleStaveOptions type counts as a following single
            // stave, and only this stave's diameter is applied. For [stave 0 Above, stave 0 Above,
            // grid Above], the first stave leaves the level and the second lowers it by its
            // diameter.
            if (nextElement != null && (nextElement.GetType() != typeof(ReinforcementSingleStaveOptions) ||
                (nextElement.GetType() == typeof(ReinforcementSingleStaveOptions) && (((IReinforcementGridSingleStaveOptions)nextElement).Direction != layerSingleStaves.Direction ||
                !nextElement.ReinforcementElementPosition.Equals(elementOption.ReinforcementElementPosition)))))
            {
                if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Above))
                {
                    _upperOffsett -= layerSingleStaves.Diameter;
                }
                if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Below))
                {
                    _lowerOffsett += layerSingleStaves.Diameter;
                }
            }

            return bars;
        }

        private IList<IReinforcementBar> CalculateMeshLayer(IReinforcementGridElementOptions elementOption)
        {
            List<IReinforcementBar> bars = new List<IReinforcementBar>();
            IReinforcementGridMeshOptions options = elementOption as IReinforcementGridMeshOptions;

            // Finds the mesh type whose name equals XMeshType. The loop does not stop at the first
            // hit, so when names repeat, the last match in MeshValues is the one used.
            IReinforcementGridMeshType meshType = null;
            for (int i = 0; i < ReinforcementGridValues.MeshValues.Count; i++)
            {
                if (ReinforcementGridValues.MeshValues[i].MeshName == options.XMeshType)
                {
                    meshType = ReinforcementGridValues.MeshValues[i];
                }
            }

            // The first regular bar of each list sets that bar set's z and how far the offset
            // moves afterward. An empty list gives 0, so the bars sit on the offset and the offset
            // stays put.
            double meshBarsVerticalDiameter = meshType.MeshBarsVertical.Count > 0 ? meshType.MeshBarsVertical[0].Diameter : 0.0;
            double meshBarsHorizontalDiameter = meshType.MeshBarsHorizontal.Count > 0 ? meshType.MeshBarsHorizontal[0].Diameter : 0.0;

            // Sheet size is (regular + edge bar count) × the last regular bar's spacing; for
            // example, (10 + 4) × 150 = 2100. The indexing needs each regular list to hold at
            // least one bar.
            double meshHorizontalDimension = (meshType.MeshBarsVertical.Count + meshType.MeshEdgeBarsVertical.Count) * meshType.MeshBarsVertical[meshType.MeshBarsVertical.Count - 1].Distance;
            double meshVerticalDimension = (meshType.MeshBarsHorizontal.Count + meshType.MeshEdgeBarsHorizontal.Count) * meshType.MeshBarsHorizontal[meshType.MeshBarsHorizontal.Count - 1].Distance;

            Action action1;
            Action action2;

            // For Direction 0, action1 lays the vertical bar list along Y stepping in X, and
            // action2 lays the horizontal list along X stepping in Y. The else branch turns both:
            // action2 lays the vertical list along X and action1 the horizontal list along Y.
            if (options.Direction == 0)
            {
                action1 = () =>
                {
                    // relevant variables
                    double actualPosition;
                    double z;
                    Vector3D direction;
                    double lastDistance;

                    // Sheets are placed from the left edge of a sheet centred at XOffsetX. Every
                    // bar is placed after its own spacing has been added, so the first bar sits
                    // one spacing past that edge.
                    actualPosition = options.XOffsetX - meshHorizontalDimension / 2.0;
                    z = elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Above) ? _upperOffsett - meshBarsVerticalDiameter / 2.0 : _lowerOffsett + meshBarsVerticalDiameter / 2.0;
                    lastDistance = 0;

                    // Sheet by sheet up to the grid edge, the loop places the first half of the
                    // edge bars, then the regular bars, then the second half. The integer Count /
                    // 2 gives the first group one bar fewer when the edge count is odd.
                    while (actualPosition < _reinforcementGridXDimension / 2.0)
                    {
                        for (int j = 0; j < meshType.MeshEdgeBarsVertical.Count / 2; j++)
                        {
                            actualPosition += meshType.MeshEdgeBarsVertical[j].Distance;
                            direction = new Vector3D(0, 1, 0);
                            direction.Normalize();
                            CreateBar(meshType.MeshEdgeBarsVertical[j].Diameter, direction, actualPosition, -_reinforcementGridYDimension / 2.0, z, elementOption.ElementType, ref bars);
                        }
                        for (int j = 0; j < meshType.MeshBarsVertical.Count; j++)
                        {
                            actualPosition += meshType.MeshBarsVertical[j].Distance;
                            direction = new Vector3D(0, 1, 0);
                            direction.Normalize();
                            CreateBar(meshType.MeshBarsVertical[j].Diameter, direction, actualPosition, -_reinforcementGridYDimension / 2.0, z, elementOption.ElementType, ref bars);
                        }
                        for (int j = meshType.MeshEdgeBarsVertical.Count / 2; j < meshType.MeshEdgeBarsVertical.Count; j++)
                        {
                            actualPosition += meshType.MeshEdgeBarsVertical[j].Distance;
                            direction = new Vector3D(0, 1, 0);
                            direction.Normalize();
                            CreateBar(meshType.MeshEdgeBarsVertical[j].Diameter, direction, actualPosition, -_reinforcementGridYDimension / 2.0, z, elementOption.ElementType, ref bars);
                        }

                        // After a sheet, the position moves on one spacing and then back by half
                        // the edge count times that spacing, so neighbouring sheets overlap. With
                        // 4 edge bars at 150 it moves +150 and then -300, so it goes back 150.
                        lastDistance = meshType.MeshEdgeBarsVertical.Count > 0 ? meshType.MeshEdgeBarsVertical[meshType.MeshEdgeBarsVertical.Count - 1].Distance : meshType.MeshBarsVertical[meshType.MeshBarsVertical.Count - 1].Distance;
                        actualPosition += lastDistance;
                        actualPosition -= meshType.MeshEdgeBarsVertical.Count / 2 * lastDistance;
                    }

                    // The second loop starts again from the same left edge and fills sheets toward
                    // -X/2. Each pass first applies the overlap step in reverse and then subtracts
                    // every spacing before placing its bar.
                    actualPosition = options.XOffsetX - meshHorizontalDimension / 2.0;
                    while (actualPosition > -(_reinforcementGridXDimension / 2.0))
                    {
                        lastDistance = meshType.MeshEdgeBarsVertical.Count > 0 ? meshType.MeshEdgeBarsVertical[meshType.MeshEdgeBarsVertical.Count - 1].Distance : meshType.MeshBarsVertical[meshType.MeshBarsVertical.Count - 1].Distance;
                        actualPosition -= lastDistance;
                        actualPosition += meshType.MeshEdgeBarsVertical.Count / 2 * lastDistance;
                        for (int j = 0; j < meshType.MeshEdgeBarsVertical.Count / 2; j++)
                        {
                            actualPosition -= meshType.MeshEdgeBarsVertical[j].Distance;
                            direction = new Vector3D(0, 1, 0);
                            direction.Normalize();
                            CreateBar(meshType.MeshEdgeBarsVertical[j].Diameter, direction, actualPosition, -_reinforcementGridYDimension / 2.0, z, elementOption.ElementType, ref bars);
                            lastDistance = meshType.MeshEdgeBarsVertical[j].Distance;
                        }
                        for (int j = 0; j < meshType.MeshBarsVertical.Count; j++)
                        {
                            actualPosition -= meshType.MeshBarsVertical[j].Distance;
                            direction = new Vector3D(0, 1, 0);
                            direction.Normalize();
                            CreateBar(meshType.MeshBarsVertical[j].Diameter, direction, actualPosition, -_reinforcementGridYDimension / 2.0, z, elementOption.ElementType, ref bars);
                            lastDistance = meshType.MeshBarsVertical[j].Distance;
                        }
                        for (int j = meshType.MeshEdgeBarsVertical.Count / 2; j < meshType.MeshEdgeBarsVertical.Count; j++)
                        {
                            actualPosition -= meshType.MeshEdgeBarsVertical[j].Distance;
                            direction = new Vector3D(0, 1, 0);
                            direction.Normalize();
                            CreateBar(meshType.MeshEdgeBarsVertical[j].Diameter, direction, actualPosition, -_reinforcementGridYDimension / 2.0, z, elementOption.ElementType, ref bars);
                            lastDistance = meshType.MeshEdgeBarsVertical[j].Distance;
                        }
                    }

                    // The offset moves only after all of this set's bars are placed, so every bar
                    // of the set shares one z, and the other set sits one diameter further in.
                    if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Above))
                    {
                        _upperOffsett -= meshBarsVerticalDiameter;
                    }
                    if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Below))
                    {
                        _lowerOffsett += meshBarsVerticalDiameter;
                    }
                };

                // This set places only the regular horizontal bars. The horizontal edge bar count
                // only sets the overlap between sheets, and the sheets are centred on XOffsetY.
                action2 = () =>
                {
                    // relevant variables
                    double actualPosition;
                    double z;
                    Vector3D direction;

                    actualPosition = options.XOffsetY - meshVerticalDimension / 2.0;
                    z = elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Above) ? _upperOffsett - meshBarsHorizontalDiameter / 2.0 : _lowerOffsett + meshBarsHorizontalDiameter / 2.0;

                    while (actualPosition < _reinforcementGridYDimension / 2.0)
                    {
                        for (int j = 0; j < meshType.MeshBarsHorizontal.Count; j++)
                        {
                            actualPosition += meshType.MeshBarsHorizontal[j].Distance;
                            direction = new Vector3D(1, 0, 0);
                            direction.Normalize();
                            CreateBar(meshType.MeshBarsHorizontal[j].Diameter, direction, -_reinforcementGridXDimension / 2.0, actualPosition, z, elementOption.ElementType, ref bars);
                        }

                        // Same overlap step as for the other set. For example, 4 horizontal edge
                        // bars with a last spacing of 200 give +200 and then -400, so the next
                        // sheet starts 200 back.
                        actualPosition += meshType.MeshBarsHorizontal[meshType.MeshBarsHorizontal.Count - 1].Distance;
                        actualPosition -= meshType.MeshEdgeBarsHorizontal.Count / 2 * meshType.MeshBarsHorizontal[meshType.MeshBarsHorizontal.Count - 1].Distance;
                    }

                    actualPosition = options.XOffsetY - meshVerticalDimension / 2.0;
                    while (actualPosition > -(_reinforcementGridYDimension / 2.0))
                    {
                        actualPosition -= meshType.MeshBarsHorizontal[meshType.MeshBarsHorizontal.Count - 1].Distance;
                        actualPosition += meshType.MeshEdgeBarsHorizontal.Count / 2 * meshType.MeshBarsHorizontal[meshType.MeshBarsHorizontal.Count - 1].Distance;
                        for (int j = 0; j < meshType.MeshBarsHorizontal.Count; j++)
                        {
                            actualPosition -= meshType.MeshBarsHorizontal[j].Distance;
                            direction = new Vector3D(1, 0, 0);
                            direction.Normalize();
                            CreateBar(meshType.MeshBarsHorizontal[j].Diameter, direction, -_reinforcementGridXDimension / 2.0, actualPosition, z, elementOption.ElementType, ref bars);
                        }
                    }

                    if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Above))
                    {
                        _upperOffsett -= meshBarsHorizontalDiameter;
                    }
                    if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Below))
                    {
                        _lowerOffsett += meshBarsHorizontalDiameter;
                    }
                };
            }
            else
            {
                action2 = () =>
                {
                    // relevant variables
                    double actualPosition;
                    double z;
                    Vector3D direction;
                    double lastDistance;

                    // In the turned layout the vertical list steps in Y, yet the sheet is centred
                    // on XOffsetY using meshHorizontalDimension. The steps and overlap otherwise
                    // follow the Direction 0 version.
                    actualPosition = options.XOffsetY - meshHorizontalDimension / 2.0;
                    z = elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Above) ? _upperOffsett - meshBarsVerticalDiameter / 2.0 : _lowerOffsett + meshBarsVerticalDiameter / 2.0;
                    lastDistance = 0;

                    while (actualPosition < _reinforcementGridYDimension / 2.0)
                    {
                        for (int j = 0; j < meshType.MeshEdgeBarsVertical.Count / 2; j++)
                        {
                            actualPosition += meshType.MeshEdgeBarsVertical[j].Distance;
                            direction = new Vector3D(1, 0, 0);
                            direction.Normalize();
                            CreateBar(meshType.MeshEdgeBarsVertical[j].Diameter, direction, -_reinforcementGridXDimension / 2.0, actualPosition, z, elementOption.ElementType, ref bars);
                        }
                        for (int j = 0; j < meshType.MeshBarsVertical.Count; j++)
                        {
                            actualPosition += meshType.MeshBarsVertical[j].Distance;
                            direction = new Vector3D(1, 0, 0);
                            direction.Normalize();
                            CreateBar(meshType.MeshBarsVertical[j].Diameter, direction, -_reinforcementGridXDimension / 2.0, actualPosition, z, elementOption.ElementType, ref bars);
                        }
                        for (int j = meshType.MeshEdgeBarsVertical.Count / 2; j < meshType.MeshEdgeBarsVertical.Count; j++)
                        {
                            actualPosition += meshType.MeshEdgeBarsVertical[j].Distance;
                            direction = new Vector3D(1, 0, 0);
                            direction.Normalize();
                            CreateBar(meshType.MeshEdgeBarsVertical[j].Diameter, direction, -_reinforcementGridXDimension / 2.0, actualPosition, z, elementOption.ElementType, ref bars);
                        }

                        lastDistance = meshType.MeshEdgeBarsVertical.Count > 0 ? meshType.MeshEdgeBarsVertical[meshType.MeshEdgeBarsVertical.Count - 1].Distance : meshType.MeshBarsVertical[meshType.MeshBarsVertical.Count - 1].Distance;
                        actualPosition += lastDistance;
                        actualPosition -= meshType.MeshEdgeBarsVertical.Count / 2 * lastDistance;
                    }

                    actualPosition = options.XOffsetY - meshHorizontalDimension / 2.0;
                    while (actualPosition > -_reinforcementGridYDimension / 2.0)
                    {
                        lastDistance = meshType.MeshEdgeBarsVertical.Count > 0 ? meshType.MeshEdgeBarsVertical[meshType.MeshEdgeBarsVertical.Count - 1].Distance : meshType.MeshBarsVertical[meshType.MeshBarsVertical.Count - 1].Distance;
                        actualPosition -= lastDistance;
                        actualPosition += meshType.MeshEdgeBarsVertical.Count / 2 * lastDistance;
                        for (int j = 0; j < meshType.MeshEdgeBarsVertical.Count / 2; j++)
                        {
                            actualPosition -= meshType.MeshEdgeBarsVertical[j].Distance;
                            direction = new Vector3D(1, 0, 0);
                            direction.Normalize();
                            CreateBar(meshType.MeshEdgeBarsVertical[j].Diameter, direction, -_reinforcementGridXDimension / 2.0, actualPosition, z, elementOption.ElementType, ref bars);
                        }
                        for (int j = 0; j < meshType.MeshBarsVertical.Count; j++)
                        {
                            actualPosition -= meshType.MeshBarsVertical[j].Distance;
                            direction = new Vector3D(1, 0, 0);
                            direction.Normalize();
                            CreateBar(meshType.MeshBarsVertical[j].Diameter, direction, -_reinforcementGridXDimension / 2.0, actualPosition, z, elementOption.ElementType, ref bars);
                        }
                        for (int j = meshType.MeshEdgeBarsVertical.Count / 2; j < meshType.MeshEdgeBarsVertical.Count; j++)
                        {
                            actualPosition -= meshType.MeshEdgeBarsVertical[j].Distance;
                            direction = new Vector3D(1, 0, 0);
                            direction.Normalize();
                            CreateBar(meshType.MeshEdgeBarsVertical[j].Diameter, direction, -_reinforcementGridXDimension / 2.0, actualPosition, z, elementOption.ElementType, ref bars);
                        }
                    }

                    if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Above))
                    {
                        _upperOffsett -= meshBarsVerticalDiameter;
                    }
                    if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Below))
                    {
                        _lowerOffsett += meshBarsVerticalDiameter;
                    }
                };

                action1 = () =>
                {
                    // relevant variables
                    double actualPosition;
                    double z;
                    Vector3D direction;

                    // In the turned layout the horizontal list steps along X from a sheet centred
                    // on XOffsetX, and its bars run the full Y dimension.
                    actualPosition = options.XOffsetX - meshVerticalDimension / 2.0;
                    z = elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Above) ? _upperOffsett - meshBarsHorizontalDiameter / 2.0 : _lowerOffsett + meshBarsHorizontalDiameter / 2.0;

                    while (actualPosition < _reinforcementGridXDimension / 2.0)
                    {
                        for (int j = 0; j < meshType.MeshBarsHorizontal.Count; j++)
                        {
                            actualPosition += meshType.MeshBarsHorizontal[j].Distance;
                            direction = new Vector3D(0, 1, 0);
                            direction.Normalize();
                            CreateBar(meshType.MeshBarsHorizontal[j].Diameter, direction, actualPosition, -_reinforcementGridYDimension / 2.0, z, elementOption.ElementType, ref bars);
                        }

                        actualPosition += meshType.MeshBarsHorizontal[meshType.MeshBarsHorizontal.Count - 1].Distance;
                        actualPosition -= meshType.MeshEdgeBarsHorizontal.Count / 2 * meshType.MeshBarsHorizontal[meshType.MeshBarsHorizontal.Count - 1].Distance;
                    }

                    actualPosition = options.XOffsetX - meshVerticalDimension / 2.0;
                    while (actualPosition > -(_reinforcementGridXDimension / 2.0))
                    {
                        actualPosition -= meshType.MeshBarsHorizontal[meshType.MeshBarsHorizontal.Count - 1].Distance;
                        actualPosition += meshType.MeshEdgeBarsHorizontal.Count / 2 * meshType.MeshBarsHorizontal[meshType.MeshBarsHorizontal.Count - 1].Distance;
                        for (int j = 0; j < meshType.MeshBarsHorizontal.Count; j++)
                        {
                            actualPosition -= meshType.MeshBarsHorizontal[j].Distance;
                            direction = new Vector3D(0, 1, 0);
                            direction.Normalize();
                            CreateBar(meshType.MeshBarsHorizontal[j].Diameter, direction, actualPosition, -_reinforcementGridYDimension / 2.0, z, elementOption.ElementType, ref bars);
                        }
                    }

                    if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Above))
                    {
                        _upperOffsett -= meshBarsHorizontalDiameter;
                    }
                    if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Below))
                    {
                        _lowerOffsett += meshBarsHorizontalDiameter;
                    }
                };
            }

            // Whichever action runs first takes the current offset, so its bars lie nearer the
            // outer face and the second set sits one diameter further in. When LayerX equals
            // LayerY, action1 goes first.
            if (options.LayerX < options.LayerY)
            {
                action2();
                action1();
            }
            else
            {
                action1();
                action2();
            }

            return bars;
        }

        /// <summary>
        /// Calculates the bars for the basic grid layer
        /// </summary>
        /// <param name="elementOption">Options for bar calculation of layer</param>
        /// <returns></returns>
        private IList<IReinforcementBar> CalculateBasicGridLayer(IReinforcementGridElementOptions elementOption)
        {
            List<IReinforcementBar> bars = new List<IReinforcementBar>();
            // The option is cast to the basic grid interface. YDiameter, YOffsetX and YDistanceyX
            // drive the bars along Y, and XDiameter, XOffsetY and XDistanceyY drive the bars along
            // X.
            IReinforcementGridBasicGridOptions options = elementOption as IReinforcementGridBasicGridOptions;

            Action action1 = () =>
            {
                // relevant variables
                double actualPosition;
                Vector3D direction;

                // Here actualPosition is the bar height z, half a YDiameter inside the current
                // offset of this option's side.
                actualPosition = elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Above) ? _upperOffsett - options.YDiameter / 2.0 : _lowerOffsett + options.YDiameter / 2.0;

                // Bars go from YOffsetX toward +X/2, then from one step below it toward -X/2, so
                // YOffsetX gets exactly one bar. With offset 0, step 200 and width 680, bars sit
                // at 0, 200 and -200. YDistanceyX must be positive for these loops to end.
                for (double horizontal = options.YOffsetX; horizontal < _reinforcementGridXDimension / 2.0; horizontal += options.YDistanceyX)
                {
                    direction = new Vector3D(0, 1, 0);
                    direction.Normalize();

                    IReinforcementBar firstBottomToTopBar = new ReinforcementBar
                    {
                        Diameter = options.YDiameter,
                        ElementType = elementOption.ElementType,
                        IsMovable = true,
                        InsertionPoint = new Vector3D(horizontal, -(_reinforcementGridYDimension / 2.0), actualPosition),
                        Direction = direction,
                        Length = _reinforcementGridYDimension
                    };
                    IList<IReinforcementBar> tempBars = ClipBar(firstBottomToTopBar);
                    if (tempBars != null)
                    {
                        foreach (IReinforcementBar reinforcementBar in tempBars)
                        {
                            bars.Add(reinforcementBar);
                        }
                    }
                }
                for (double horizontal = options.YOffsetX - options.YDistanceyX; horizontal > -(_reinforcementGridXDimension / 2.0); horizontal -= options.YDistanceyX)
                {
                    direction = new Vector3D(0, 1, 0);
                    direction.Normalize();

                    IReinforcementBar firstBottomToTopBar = new ReinforcementBar
                    {
                        Diameter = options.YDiameter,
                        ElementType = elementOption.ElementType,
                        IsMovable = true,
                        InsertionPoint = new Vector3D(horizontal, -(_reinforcementGridYDimension / 2.0), actualPosition),
                        Direction = direction,
                        Length = _reinforcementGridYDimension
                    };
                    IList<IReinforcementBar> tempBars = ClipBar(firstBottomToTopBar);
                    if (tempBars != null)
                    {
                        foreach (IReinforcementBar reinforcementBar in tempBars)
                        {
                            bars.Add(reinforcementBar);
                        }
                    }
                }

                // The offset moves only after both loops, so every bar of this set sits at the
                // same z.
                if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Above))
                {
                    _upperOffsett -= options.YDiameter;
                }
                if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Below))
                {
                    _lowerOffsett += options.YDiameter;
                }
            };

            Action action2 = () =>
            {
                // relevant variables
                double actualPosition;
                Vector3D direction;

                // Bars along X take the same approach as the Y set, using XDiameter for height and
                // XOffsetY and XDistanceyY for the rows, bounded by ±Y/2.
                actualPosition = elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Above) ? _upperOffsett - options.XDiameter / 2.0 : _lowerOffsett + options.XDiameter / 2.0;

                for (double vertical = options.XOffsetY; vertical < _reinforcementGridYDimension / 2.0; vertical += options.XDistanceyY)
                {
                    direction = new Vector3D(1, 0, 0);
                    direction.Normalize();

                    IReinforcementBar firstLeftToRightBar = new ReinforcementBar
                    {
                        Diameter = options.XDiameter,
                        ElementType = elementOption.ElementType,
                        IsMovable = true,
                        InsertionPoint = new Vector3D(-(_reinforcementGridXDimension / 2.0), vertical, actualPosition),
                        Direction = direction,
                        Length = _reinforcementGridXDimension
                    };
                    IList<IReinforcementBar> tempBars = ClipBar(firstLeftToRightBar);
                    if (tempBars != null)
                    {
                        foreach (IReinforcementBar reinforcementBar in tempBars)
                        {
                            bars.Add(reinforcementBar);
                        }
                    }
                }

                for (double vertical = options.XOffsetY - options.XDistanceyY; vertical > -(_reinforcementGridYDimension / 2.0); vertical -= options.XDistanceyY)
                {
                    direction = new Vector3D(1, 0, 0);
                    direction.Normalize();

                    IReinforcementBar firstLeftToRightBar = new ReinforcementBar
                    {
                        Diameter = options.XDiameter,
                        ElementType = elementOption.ElementType,
                        IsMovable = true,
                        InsertionPoint = new Vector3D(-(_reinforcementGridXDimension / 2.0), vertical, actualPosition),
                        Direction = direction,
                        Length = _reinforcementGridXDimension
                    };
                    IList<IReinforcementBar> tempBars = ClipBar(firstLeftToRightBar);
                    if (tempBars != null)
                    {
                        foreach (IReinforcementBar reinforcementBar in tempBars)
                        {
                            bars.Add(reinforcementBar);
                        }
                    }
                }

                if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Above))
                {
                    _upperOffsett -= options.XDiameter;
                }
                if (elementOption.ReinforcementElementPosition.Equals(ReinforcementElementPosition.Below))
                {
                    _lowerOffsett += options.XDiameter;
                }
            };

            // The set that runs first takes the current offset and lies nearer the outer face.
            // LayerX below LayerY runs the X bars first; otherwise the Y bars come first.
            bool isXFirstLayer = options.LayerX < options.LayerY;

            if (isXFirstLayer)
            {
                action2();
                action1();
            }
            else
            {
                action1();
                action2();
            }

            return bars;
        }

        /// <summary>
        /// Sets the current Polygon for clipping
        /// </summary>
        private void SetClippingPolygon()
        {
            // Create the clipping polygon
            _clippingPolygon = new vp_Polygon(ref _viewPort);

            // Both dmx and dmy come from dm times 7, so this outline uses only dm, while the grid
            // size uses the larger of dm and DmY.
            double dmx = _position.Geometry.Slab.dm.get_Value(Linear.mm) * 7;
            double dmy = dmx;
            double a = _position.Geometry.Column.get_a(Linear.mm);
            double b = _position.Geometry.Column[Linear.mm];
            double ex = _position.Geometry.Column.get_c(Linear.mm);
            double ey = _position.Geometry.Column.get_e(Linear.mm);
            double lx = _position.Geometry.Slab.SingleFoundationLX.get_Value(Linear.mm);
            double ly = _position.Geometry.Slab.SingleFoundationLY.get_Value(Linear.mm);

            // UnitCase picks the outline. Each shape is given as a start corner and three deltas
            // around it. A value not listed here adds no points.
            switch (_position.Common.UnitCase)
            {
                case 1:
                case 10:
                    if (_position.Geometry.Slab.SlabType != SlabTyp.SingleFoundation)
                    {
                        // A rectangle around the column grown by dmx and dmy. Column values 400
                        // and 300 with dmx 140 start it at (-340, -290), 680 wide and 580 high.
                        _clippingPolygon.NewPoint(-a / 2 - dmx, -b / 2 - dmy);
                        _clippingPolygon.NewPointDelta(2 * dmx + a, 0);
                        _clippingPolygon.NewPointDelta(0, 2 * dmy + b);
                        _clippingPolygon.NewPointDelta(-2 * dmx - a, 0);
                    }
                    else
                    {
                        // The foundation footprint shrunk by nomCx and nomCy on each side. LX 2000
                        // with nomCx 50 gives x from -950, 1900 wide.
                        _clippingPolygon.NewPoint(-lx / 2 + _nomCx, -ly / 2 + _nomCy);
                        _clippingPolygon.NewPointDelta(lx - 2 * _nomCx, 0);
                        _clippingPolygon.NewPointDelta(0, ly - 2 * _nomCy);
                        _clippingPolygon.NewPointDelta(-lx + 2 * _nomCx, 0);
                    }
                    break;
                case 2:
                    // The upper or lower side is cut off at the column side shifted by ey minus
                    // nomCy, while the other three sides stay dmx or dmy clear of the column.
                    if (_position.Geometry.Column.IsEdgeUp)
                    {
                        _clippingPolygon.NewPoint(-a / 2 - dmx, -b / 2 - dmy);
                        _clippingPolygon.NewPointDelta(2 * dmx + a, 0);
                        _clippingPolygon.NewPointDelta(0, dmy + b - _nomCy + ey);
                        _clippingPolygon.NewPointDelta(-2 * dmx - a, 0);
                    }

                    if (_position.Geometry.Column.IsEdgeDown)
                    {
                        _clippingPolygon.NewPoint(-a / 2 - dmx, -b / 2 + _nomCy - ey);
                        _clippingPolygon.NewPointDelta(2 * dmx + a, 0);
                        _clippingPolygon.NewPointDelta(0, dmy + b - _nomCy + ey);
                        _clippingPolygon.NewPointDelta(-2 * dmx - a, 0);
                    }

                    break;
                // The same cut as case 2 but on the left or right side, shifted by ex minus nomCx,
                // with full height above and below.
                case 3:
                    if (_position.Geometry.Column.IsEdgeLeft)
                    {
                        _clippingPolygon.NewPoint(-a / 2 + _nomCx - ex, -b / 2 - dmy);
                        _clippingPolygon.NewPointDelta(dmx + a - _nomCx + ex, 0);
                        _clippingPolygon.NewPointDelta(0, 2 * dmy + b);
                        _clippingPolygon.NewPointDelta(-dmx - a + _nomCx - ex, 0);
                    }

                    if (_position.Geometry.Column.IsEdgeRight)
                    {
                        _clippingPolygon.NewPoint(-a / 2 - dmx, -b / 2 - dmy);
                        _clippingPolygon.NewPointDelta(dmx + a - _nomCx + ex, 0);
                        _clippingPolygon.NewPointDelta(0, 2 * dmy + b);
                        _clippingPolygon.NewPointDelta(-dmx - a + _nomCx - ex, 0);
                    }
                    break;
                // Two sides are cut, one in X and one in Y, as the combined Left/Right and Up/Down
                // flags select.
                case 4:
                    if (_position.Geometry.Column.IsEdgeLeft && _position.Geometry.Column.IsEdgeUp)
                    {
                        _clippingPolygon.NewPoint(-a / 2 + _nomCx - ex, -b / 2 - dmy);
                        _clippingPolygon.NewPointDelta(dmx + a - _nomCx + ex, 0);
                        _clippingPolygon.NewPointDelta(0, dmy + b - _nomCy + ey);
                        _clippingPolygon.NewPointDelta(-dmx - a + _nomCx - ex, 0);
                    }

                    if (_position.Geometry.Column.IsEdgeLeft && _position.Geometry.Column.IsEdgeDown)
                    {
                        _clippingPolygon.NewPoint(-a / 2 + _nomCx - ex, -b / 2 + _nomCy - ey);
                        _clippingPolygon.NewPointDelta(dmx + a - _nomCx + ex, 0);
                        _clippingPolygon.NewPointDelta(0, dmy + b - _nomCy + ey);
                        _clippingPolygon.NewPointDelta(-dmx - a + _nomCx - ex, 0);
                    }

                    if (_position.Geometry.Column.IsEdgeRight && _position.Geometry.Column.IsEdgeUp)
                    {
                        _clippingPolygon.NewPoint(-a / 2 - dmx, -b / 2 - dmy);
                        _clippingPolygon.NewPointDelta(dmx + a - _nomCx + ex, 0);
                        _clippingPolygon.NewPointDelta(0, dmy + b - _nomCy + ey);
                        _clippingPolygon.NewPointDelta(-dmx - a + _nomCx - ex, 0);
                    }

                    if (_position.Geometry.Column.IsEdgeRight && _position.Geometry.Column.IsEdgeDown)
                    {
                        _clippingPolygon.NewPoint(-a / 2 - dmx, -b / 2 + _nomCy - ey);
                        _clippingPolygon.NewPointDelta(dmx + a - _nomCx + ex, 0);
                        _clippingPolygon.NewPointDelta(0, dmy + b - _nomCy + ey);
                        _clippingPolygon.NewPointDelta(-dmx - a + _nomCx - ex, 0);
                    }
                    break;
                // Both directions use the column value a, so the outline is square around the
                // column, or the shrunk footprint for a single foundation.
                case 5:
                    if (_position.Geometry.Slab.SlabType != SlabTyp.SingleFoundation)
                    {
                        _clippingPolygon.NewPoint(-a / 2 - dmx, -a / 2 - dmy);
                        _clippingPolygon.NewPointDelta(2 * dmx + a, 0);
                        _clippingPolygon.NewPointDelta(0, 2 * dmy + a);
                        _clippingPolygon.NewPointDelta(-2 * dmx - a, 0);
                    }
                    else
                    {
                        _clippingPolygon.NewPoint(-lx / 2 + _nomCx, -ly / 2 + _nomCy);
                        _clippingPolygon.NewPointDelta(lx - 2 * _nomCx, 0);
                        _clippingPolygon.NewPointDelta(0, ly - 2 * _nomCy);
                        _clippingPolygon.NewPointDelta(-lx + 2 * _nomCx, 0);
                    }
                    break;
                case 6:
                    if (_position.Geometry.Column.IsEdgeUp)
                    {
                        _clippingPolygon.NewPoint(-a / 2 - dmx, -a / 2 - dmy);
                        _clippingPolygon.NewPointDelta(2 * dmx + a, 0);
                        _clippingPolygon.NewPointDelta(0, dmy + a - _nomCy + ey);
                        _clippingPolygon.NewPointDelta(-2 * dmx - a, 0);
                    }

                    if (_position.Geometry.Column.IsEdgeDown)
                    {
                        _clippingPolygon.NewPoint(-a / 2 - dmx, -a / 2 + _nomCy - ey);
                        _clippingPolygon.NewPointDelta(2 * dmx + a, 0);
                        _clippingPolygon.NewPointDelta(0, dmy + a - _nomCy + ey);
                        _clippingPolygon.NewPointDelta(-2 * dmx - a, 0);
                    }

                    if (_position.Geometry.Column.IsEdgeLeft)
                    {
                        _clippingPolygon.NewPoint(-a / 2 + _nomCx - ex, -a / 2 - dmy);
                        _clippingPolygon.NewPointDelta(dmx + a - _nomCx + ex, 0);
                        _clippingPolygon.NewPointDelta(0, 2 * dmy + a);
                        _clippingPolygon.NewPointDelta(-dmx - a + _nomCx - ex, 0);
                    }

                    if (_position.Geometry.Column.IsEdgeRight)
                    {
                        _clippingPolygon.NewPoint(-a / 2 - dmx, -a / 2 - dmy);
                        _clippingPolygon.NewPointDelta(dmx + a - _nomCx + ex, 0);
                        _clippingPolygon.NewPointDelta(0, 2 * dmy + a);
                        _clippingPolygon.NewPointDelta(-dmx - a + _nomCx - ex, 0);
                    }
                    break;
                case 7:
                case 8:
                    // Case 8 sets ex and ey to zero first, so its cuts sit at the column side
                    // shifted only by the nomCx and nomCy values.
                    if (_position.Common.UnitCase == 8)
                    {
                        ey = 0;
                        ex = 0;
                    }

                    if (_position.Geometry.Column.IsEdgeLeft && _position.Geometry.Column.IsEdgeUp)
                    {
                        _clippingPolygon.NewPoint(-a / 2 + _nomCx - ex, -a / 2 - dmy);
                        _clippingPolygon.NewPointDelta(dmx + a - _nomCx + ex, 0);
                        _clippingPolygon.NewPointDelta(0, dmy + a - _nomCy + ey);
                        _clippingPolygon.NewPointDelta(-dmx - a + _nomCx - ex, 0);
                    }

                    if (_position.Geometry.Column.IsEdgeLeft && _position.Geometry.Column.IsEdgeDown)
                    {
                        _clippingPolygon.NewPoint(-a / 2 + _nomCx - ex, -a / 2 + _nomCy - ey);
                        _clippingPolygon.NewPointDelta(dmx + a - _nomCx + ex, 0);
                        _clippingPolygon.NewPointDelta(0, dmy + a - _nomCy + ey);
                        _clippingPolygon.NewPointDelta(-dmx - a + _nomCx - ex, 0);
                    }

                    if (_position.Geometry.Column.IsEdgeRight && _position.Geometry.Column.IsEdgeUp)
                    {
                        _clippingPolygon.NewPoint(-a / 2 - dmx, -a / 2 - dmy);
                        _clippingPolygon.NewPointDelta(dmx + a - _nomCx + ex, 0);
                        _clippingPolygon.NewPointDelta(0, dmy + a - _nomCy + ey);
                        _clippingPolygon.NewPointDelta(-dmx - a + _nomCx - ex, 0);
                    }

                    if (_position.Geometry.Column.IsEdgeRight && _position.Geometry.Column.IsEdgeDown)
                    {
                        _clippingPolygon.NewPoint(-a / 2 - dmx, -a / 2 + _nomCy - ey);
                        _clippingPolygon.NewPointDelta(dmx + a - _nomCx + ex, 0);
                        _clippingPolygon.NewPointDelta(0, dmy + a - _nomCy + ey);
                        _clippingPolygon.NewPointDelta(-dmx - a + _nomCx - ex, 0);
                    }
                    break;
                // X extents come from b and dmy and Y extents from a and dmx, and the cuts use
                // nomCx and nomCy without ex or ey.
                case 9:
                    if (_position.Geometry.Column.IsEdgeUp)
                    {
                        _clippingPolygon.NewPoint(-b / 2 - dmy, -a / 2 - dmx);
                        _clippingPolygon.NewPointDelta(2 * dmy + b, 0);
                        _clippingPolygon.NewPointDelta(0, dmx + a - _nomCy);
                        _clippingPolygon.NewPointDelta(-2 * dmy - b, 0);
                    }

                    if (_position.Geometry.Column.IsEdgeDown)
                    {
                        _clippingPolygon.NewPoint(-b / 2 - dmy, -a / 2 + _nomCy);
                        _clippingPolygon.NewPointDelta(2 * dmy + b, 0);
                        _clippingPolygon.NewPointDelta(0, dmx + a - _nomCy);
                        _clippingPolygon.NewPointDelta(-2 * dmy - b, 0);
                    }

                    if (_position.Geometry.Column.IsEdgeLeft)
                    {
                        _clippingPolygon.NewPoint(-b / 2 + _nomCx, -a / 2 - dmx);
                        _clippingPolygon.NewPointDelta(dmy + b - _nomCx, 0);
                        _clippingPolygon.NewPointDelta(0, 2 * dmx + a);
                        _clippingPolygon.NewPointDelta(-dmy - b + _nomCx, 0);
                    }

                    if (_position.Geometry.Column.IsEdgeRight)
                    {
                        _clippingPolygon.NewPoint(-b / 2 - dmy, -a / 2 - dmx);
                        _clippingPolygon.NewPointDelta(dmy + b - _nomCx, 0);
                        _clippingPolygon.NewPointDelta(0, 2 * dmx + a);
                        _clippingPolygon.NewPointDelta(-dmy - b + _nomCx, 0);
                    }
                    break;
            }
        }

        /// <summary>
        /// Sets the opening polygons
        /// </summary>
        private void setOpeningClippingPolygons()
        {
            _openingClippingPolygons = new List<vp_Polygon>();
            for (int j = 0; j < _position.Geometry.OpeningsList.Count; j++)
            {
                Opening actOpening = _position.Geometry.OpeningsList[j];
                double xs = actOpening.get_xs(Linear.mm);
                double ys = actOpening.get_ys(Linear.mm);
                double dx = actOpening.get_dx(Linear.mm);
                double dy = actOpening.get_dy(Linear.mm);

                // A dy of zero makes a round opening of diameter dx, grown by the mean of both
                // nomC values. dx 200, nomCx 40 and nomCy 60 give r 100 and rc 50, with the start
                // point at (xs, ys - 150).
                if (dy == 0)
                {
                    double r = dx / 2;
                    double rc = (this._nomCx + this._nomCy) / 2;
                    vp_Polygon openingPoly = new vp_Polygon(ref _viewPort);

                    openingPoly.NewPoint(xs, ys - r - rc);
                    openingPoly.CreateCurve(0, r + rc, 337.5, 15);
                    _openingClippingPolygons.Add(openingPoly);
                }
                else
                {
                    // A rectangular opening centred on (xs, ys), grown by nomCx on each side in X
                    // and nomCy in Y. For example, dx 300 with nomCx 40 gives a width of 380.
                    vp_Polygon openingPoly = new vp_Polygon(ref _viewPort);

                    openingPoly.NewPoint(xs - dx / 2 - this._nomCx, ys - dy / 2 - this._nomCy);
                    openingPoly.NewPointDelta(dx + this._nomCx * 2, 0);
                    openingPoly.NewPointDelta(0, dy + this._nomCy * 2);
                    openingPoly.NewPointDelta(-dx - this._nomCx * 2, 0);
                    _openingClippingPolygons.Add(openingPoly);
                }
            }
        }

        /// <summary>
        /// Performs the clipping
        /// </summary>
        /// <param name="bar">Bar to clip</param>
        /// <returns>List of clipped bars</returns>
        private IList<IReinforcementBar> ClipBar(IReinforcementBar bar)
        {
            IList<IReinforcementBar> bars = new List<IReinforcementBar>();

            // The outline is converted to float points on every call, so coordinates lose double
            // precision before the intersection test.
            List<PointF> points = new List<PointF>();
            for (int i = 0; i < this._clippingPolygon.Count; i++)
            {
                points.Add(new PointF((float)this._clippingPolygon[i].X, (float)this._clippingPolygon[i].Y));
            }

            Vector3D lastPoint = bar.InsertionPoint + bar.Direction * bar.Length;
            List<List<PointF>> pointLists = new List<List<PointF>>();

            // Only X and Y go into the intersection, so clipping happens in plan view, and each
            // piece later takes the original z.
            var linesInClippingPolygon = PolygonIntersectsLines.GetLinesInSidePolygon(new PointF((float)bar.InsertionPoint.X, (float)bar.InsertionPoint.Y), new PointF((float)lastPoint.X, (float)lastPoint.Y), points);
            if (linesInClippingPolygon != null)
            {
                foreach (List<PointF> onePointList in linesInClippingPolygon)
                {
                    // Each piece inside the outline is cut against the first opening first.
                    // clipOpenings then tests the remaining parts against every opening in the
                    // list.
                    if (this._openingClippingPolygons.Count > 0)
                    {
                        List<PointF> openingPoints = new List<PointF>();
                        for (int i = 0; i < this._openingClippingPolygons[0].Count; i++)
                        {
                            openingPoints.Add(new PointF((float)this._openingClippingPolygons[0][i].X, (float)this._openingClippingPolygons[0][i].Y));
                        }
                        var linesOutsideOpenings = PolygonIntersectsLines.GetLinesOutSidePolygon(new PointF(onePointList[0].X, onePointList[0].Y), new PointF(onePointList[onePointList.Count - 1].X, onePointList[onePointList.Count - 1].Y), openingPoints);
                        this.clipOpenings(linesOutsideOpenings, ref pointLists);
                    }
                    else
                    {
                        pointLists.Add(onePointList);
                    }
                }
            }

            if (pointLists == null)
            {
                return null;
            }
            else if (pointLists.Count == 1)
            {
                // A single piece reuses the bar object. Its start moves to the end of the piece
                // nearer the old start, and the direction is kept. A bar from x = -340 trimmed to
                // -290..290 gets start -290 and length 580.
                if (Geo.Distance(bar.InsertionPoint.X, bar.InsertionPoint.Y, pointLists[0][0].X, pointLists[0][0].Y) < Geo.Distance(bar.InsertionPoint.X, bar.InsertionPoint.Y, pointLists[0][pointLists[0].Count - 1].X, pointLists[0][pointLists[0].Count - 1].Y))
                {
                    Vector3D insertionPoint = bar.InsertionPoint;
                    insertionPoint.X = pointLists[0][0].X;
                    insertionPoint.Y = pointLists[0][0].Y;
                    bar.InsertionPoint = insertionPoint;
                }
                else
                {
                    Vector3D insertionPoint = bar.InsertionPoint;
                    insertionPoint.X = pointLists[0][pointLists[0].Count - 1].X;
                    insertionPoint.Y = pointLists[0][pointLists[0].Count - 1].Y;
                    bar.InsertionPoint = insertionPoint;
                }
                bar.Length = Geo.Distance(pointLists[0][0].X, pointLists[0][0].Y, pointLists[0][pointLists[0].Count - 1].X, pointLists[0][pointLists[0].Count - 1].Y);
                bars.Add(bar);
            }
            else if (pointLists.Count > 1)
            {
                // Several pieces each become a new bar that copies diameter, type, IsMovable and a
                // new direction vector. Each keeps the original z and starts at the end nearer the
                // old start.
                foreach (List<PointF> pointList in pointLists)
                {
                    IReinforcementBar newBar = new ReinforcementBar();
                    if (Geo.Distance(bar.InsertionPoint.X, bar.InsertionPoint.Y, pointList[0].X, pointList[0].Y) < Geo.Distance(bar.InsertionPoint.X, bar.InsertionPoint.Y, pointList[pointList.Count - 1].X, pointList[pointList.Count - 1].Y))
                    {
                        newBar.InsertionPoint = new Vector3D(pointList[0].X, pointList[0].Y, bar.InsertionPoint.Z);
                    }
                    else
                    {
                        newBar.InsertionPoint = new Vector3D(pointList[pointList.Count - 1].X, pointList[pointList.Count - 1].Y, bar.InsertionPoint.Z);
                    }
                    newBar.Diameter = bar.Diameter;
                    newBar.Direction = new Vector3D(bar.Direction.X, bar.Direction.Y, bar.Direction.Z);
                    newBar.ElementType = bar.ElementType;
                    newBar.IsMovable = bar.IsMovable;
                    newBar.Length = Geo.Distance(pointList[0].X, pointList[0].Y, pointList[pointList.Count - 1].X, pointList[pointList.Count - 1].Y);
                    bars.Add(newBar);
                }
            }

            // When no piece survives, the list comes back empty, not null, and callers then add
            // nothing.
            return bars;
        }

        /// <summary>
        /// Clips the given line segments at all openings and adds the remaining segments
        /// </summary>
        /// <param name="intersectionPointLists">Line segments to clip</param>
        /// <param name="pointLists">Collection of the remaining segments</param>
        private void clipOpenings(List<List<PointF>> intersectionPointLists, ref List<List<PointF>> pointLists)
        {
            if (intersectionPointLists != null)
            {
                foreach (List<PointF> linepoints in intersectionPointLists)
                {
                    // isInBounds marks a piece that an opening split, with its parts handled by
                    // the recursive call. isAtCenter marks a piece that lies wholly within an
                    // opening and is dropped.
                    bool isInBounds = false;
                    bool isAtCenter = false;
                    // Holds the piece as trimmed so far, so each following opening tests the
                    // shortened piece and not the original one.
                    List<PointF> tmpPoints = new List<PointF>();
                    foreach (vp_Polygon openingBounds in this._openingClippingPolygons)
                    {
                        List<PointF> openingPoints = new List<PointF>();
                        for (int i = 0; i < openingBounds.Count; i++)
                        {
                            openingPoints.Add(new PointF((float)openingBounds[i].X, (float)openingBounds[i].Y));
                        }
                        List<List<PointF>> lineList;
                        if (tmpPoints.Count > 0)
                        {
                            lineList = PolygonIntersectsLines.GetLinesOutSidePolygon(new PointF(tmpPoints[0].X, tmpPoints[0].Y), new PointF(tmpPoints[tmpPoints.Count - 1].X, tmpPoints[tmpPoints.Count - 1].Y), openingPoints);
                        }
                        else
                        {
                            lineList = PolygonIntersectsLines.GetLinesOutSidePolygon(new PointF(linepoints[0].X, linepoints[0].Y), new PointF(linepoints[linepoints.Count - 1].X, linepoints[linepoints.Count - 1].Y), openingPoints);
                        }

                        // Nothing of the piece lies outside this opening, so it is dropped and the
                        // remaining openings are not checked.
                        if (lineList == null)
                        {
                            isAtCenter = true;
                            break;
                        }
                        else if (lineList.Count > 1)
                        {
                            isInBounds = true;
                            // The pieces have been checked against every opening there; going on
                            // with the next opening would add them once more.
                            this.clipOpenings(lineList, ref pointLists);
                            break;
                        }
                        else if (lineList.Count == 1)
                        {
                            // One part is left outside this opening. The loop continues with it
                            // trimmed, and it is added after all openings are checked.
                            tmpPoints = lineList[0];
                        }
                    }

                    if (!isInBounds && !isAtCenter)
                    {
                        pointLists.Add(tmpPoints);
                    }
                }
            }
        }

        /// <summary>
        /// Creates a new Reinforcement bar and adds it to collection if intersection with polygon exists
        /// </summary>
        /// <param name="bars">The collection where to add bar (if intersection exists)</param>
        /// <param name="diameter">The diameter of bar</param>
        /// <param name="direction">The direction of bar</param>
        /// <param name="x">The x position of bar</param>
        /// <param name="y">The y position of bar</param>
        /// <param name="z">The z position of bar</param>
        /// <param name="elementType">The element type of layer</param>
        private void CreateBar(double diameter, Vector3D direction, double x, double y, double z, string elementType, ref List<IReinforcementBar> bars)
        {
            // Length follows the direction: exactly (0, 1) gets the Y dimension and anything else
            // the X dimension. Mesh bars get IsMovable false, while other types stay movable.
            ReinforcementBar vertical = new ReinforcementBar
            {
                Diameter = diameter,
                ElementType = elementType,
                IsMovable = !elementType.Equals("Reinforcement Mesh"),
                InsertionPoint = new Vector3D(x, y, z),
                Direction = direction,
                Length = direction.X.Equals(0.0) && direction.Y.Equals(1.0) ? _reinforcementGridYDimension : _reinforcementGridXDimension
            };
            // Every piece ClipBar returns is added to the caller's list. The list is passed by ref
            // but only added to, so the caller's list object stays the same.
            IList<IReinforcementBar> tempBars = ClipBar(vertical);
            if (tempBars != null)
            {
                foreach (IReinforcementBar reinforcementBar in tempBars)
                {
                    bars.Add(reinforcementBar);
                }
            }
        }
        #endregion Calculations

    }
}
