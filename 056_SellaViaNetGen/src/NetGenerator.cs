/*
 * Builds a triangle mesh inside a polygon outline with holes by an advancing-front method, run on
 * a BackgroundWorker. Run passes a clone of the shared NetGeneratorData to DoWork. DoWork splits
 * the outline and the openings into points about StepDistance apart and turns each into a closed
 * front of point indices. CreateNet then keeps closing one front edge with a triangle, using a new
 * apex point, a point of the same front, or a join with another front. RunWorkerCompleted stores
 * the worker's data back into Data and raises Finished; Start rebuilds from the outline, Step
 * continues from the stored fronts, and Save and Load keep the outline, openings and settings as
 * XML.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Threading;
using System.Xml;
using SellaVia.Math;

namespace SellaVia.NetGen
{
    /// <summary>
    /// Holds one NetGeneratorData instance that the public API works through; each build runs on a
    /// clone of it in the worker, and on success the worker's data replaces it.
    /// </summary>
    class NetGenerator : INetGen
    {
        /// <summary>
        /// Assigned only through the BackgroundWorker property, whose setter keeps the DoWork and
        /// RunWorkerCompleted subscriptions on whichever worker is current.
        /// </summary>
        private BackgroundWorker m_backgroundWorker = null;

        #region Events
        /// <summary>
        /// Raised from RunWorkerCompleted after every run, whether it finished, was canceled or
        /// failed, so handlers should look at IsCanceled and HasErrors.
        /// </summary>
        public event FinishedEventHandler Finished;
        #endregion

        /// <summary>
        /// Replaced as a whole by the Data setter when a run completes; Save and Load read and
        /// write this field directly instead of through Data.
        /// </summary>
        private NetGeneratorData m_data = new NetGeneratorData();

        #region Constructors
        public NetGenerator()
        {
            // Starts with empty outline, openings, points, indices and fronts, plus three numeric
            // settings and a false flag, all handed to the NetGeneratorData constructor.
            this.Data = new NetGeneratorData(new List<PointD>(), new List<List<PointD>>(), new List<PointD>(),
                new List<int>(), new List<INetGenFront>(), 1, 1, 1.2, false);

            this.BackgroundWorker = new BackgroundWorker();
            // Set after the assignment because the setter copies the flags of the previous worker,
            // which is null here; without this the flag would be false, and CancelAsync in Cancel
            // would throw.
            this.BackgroundWorker.WorkerSupportsCancellation = true;
        }
        #endregion

        #region Properties
        /// <summary>
        /// Target spacing used both to split outline and opening edges into points and, scaled by
        /// nue, to size new triangles in CreateNet.
        /// </summary>
        public double StepDistance
        {
            [DebuggerStepThrough] get { return this.Data.StepDistance; }
            [DebuggerStepThrough] set { this.Data.StepDistance = value; }
        }
        /// <summary>
        /// Stored as Data.Nue: it multiplies StepDistance for the apex height in CreateNet and sets
        /// the crowding limit in IsPointAllow.
        /// </summary>
        public double nue
        {
            [DebuggerStepThrough] get { return this.Data.Nue; }
            [DebuggerStepThrough] set { this.Data.Nue = value; }
        }
        /// <summary>
        /// In step mode, the number of full passes over the front list that CreateNet makes before
        /// it returns with fronts still open.
        /// </summary>
        public int StepIncrement
        {
            [DebuggerStepThrough] get { return this.Data.StepIncrement; }
            [DebuggerStepThrough] set { this.Data.StepIncrement = value; }
        }
        /// <summary>
        /// Set in RunWorkerCompleted from the worker's exception or from the flag in the worker's
        /// result, which CreateNet sets when a front's area goes out of range or no edge of a front
        /// can advance.
        /// </summary>
        public bool HasErrors { get; protected set; }
        /// <summary>
        /// Written by Start and Step before Run clones Data, so the worker sees the mode in its
        /// copy.
        /// </summary>
        public bool WithStep
        {
            [DebuggerStepThrough] get { return this.Data.WithStep; }
            [DebuggerStepThrough] protected set { this.Data.WithStep = value; }
        }
        /// <summary>
        /// Milliseconds measured by the stopwatch in CreateNet, stored in the data and taken over
        /// with the result.
        /// </summary>
        public long GenerationTime
        {
            [DebuggerStepThrough] get { return this.Data.Time; }
            [DebuggerStepThrough] protected set { this.Data.Time = value; }
        }
        public bool IsCanceled { get; protected set; }
        public bool IsBusy
        {
            get
            {
                return this.BackgroundWorker == null ? false : this.BackgroundWorker.IsBusy;
            }
        }
        /// <summary>
        /// These accessors go through Data, so each read first waits until no run is active and
        /// then returns the list held by the data.
        /// </summary>
        public List<PointD> Contour { get { return this.Data.Contour; } set { this.Data.Contour = value; } }
        public List<List<PointD>> Openings { get { return this.Data.Openings; } }
        public List<PointD> Points { get { return this.Data.Points; } }
        /// <summary>
        /// Flat list in which each consecutive group of three entries is one triangle, given as
        /// positions in Points.
        /// </summary>
        public List<int> TraingleIndices { get { return this.Data.Indices; } }
        public List<INetGenFront> Fronts { get { return this.Data.Fronts; } }
        #endregion

        #region Methods
        /// <summary>
        /// Очистка данных
        /// </summary>
        public void Clear()
        {
            // Reading Data first waits until no build is running.
            NetGeneratorData data = this.Data;
            if (data != null)
            {
                data.Contour.Clear();
                data.Indices.Clear();
                data.Openings.Clear();
                data.Points.Clear();
            }
        }
        /// <summary>
        /// Построение сетки с шагом
        /// </summary>
        public void Step()
        {
            // Step mode with Run(false) skips the rebuild in DoWork, so CreateNet continues on the
            // fronts, points and indices left by the previous run and stops after StepIncrement
            // passes.
            this.WithStep = true;
            // Cancel blocks until any earlier run has ended, because Run throws while the worker
            // is still busy.
            this.Cancel();
            this.Run(false);
        }
        /// <summary>
        /// Построение сетки
        /// </summary>
        public void Start()
        {
            this.Start(false);
        }
        /// <summary>
        /// Построение сетки
        /// </summary>
        /// <param name="withStep">С шагом ли</param>
        public void Start(bool withStep)
        {
            // The previous run must end first for the same reason as in Step; Run(true) then has
            // DoWork clear the old mesh and rebuild the fronts from the outline.
            this.Cancel();
            this.WithStep = withStep;
            this.Run(true);
        }
        /// <summary>
        /// Отмена построения
        /// </summary>
        public void Cancel()
        {
            if (this.BackgroundWorker != null)
            {
                // Only requests a stop; CreateNet looks at CancellationPending after each full
                // pass over the fronts, so the wait below lasts until that pass ends.
                this.BackgroundWorker.CancelAsync();
            }
            // Spins until the worker is no longer busy, calling the caller-supplied DoEvents on
            // each turn when one is set.
            while (this.IsBusy)
            {
                if (this.DoEvents != null)
                {
                    this.DoEvents();
                }
            }
        }
        #endregion

        #region Work
        /// <summary>
        /// Swapping the worker moves the event subscriptions and carries over the cancellation and
        /// progress flags of the old worker; with no old worker both flags start false.
        /// </summary>
        protected BackgroundWorker BackgroundWorker
        {
            [DebuggerStepThrough]
            get { return this.m_backgroundWorker; }
            set
            {
                if (this.BackgroundWorker != value)
                {
                    Boolean workerSupportsCancellation = false;
                    Boolean workerReportsProgress = false;

                    if (this.BackgroundWorker != null)
                    {
                        workerSupportsCancellation = this.BackgroundWorker.WorkerSupportsCancellation;
                        workerReportsProgress = this.BackgroundWorker.WorkerReportsProgress;
                        // Unhooking from the old worker stops it from raising DoWork or completion
                        // events on this generator after the swap.
                        this.BackgroundWorker.DoWork -= DoWork;
                        this.BackgroundWorker.RunWorkerCompleted -= RunWorkerCompleted;
                    }
                    this.m_backgroundWorker = value;
                    if (this.BackgroundWorker != null)
                    {
                        this.BackgroundWorker.WorkerSupportsCancellation = workerSupportsCancellation;
                        this.BackgroundWorker.WorkerReportsProgress = workerReportsProgress;
                        this.BackgroundWorker.DoWork += DoWork;
                        this.BackgroundWorker.RunWorkerCompleted += RunWorkerCompleted;
                    }
                }
            }
        }

        /// <summary>
        /// Both accessors first wait until no run is active, calling DoEvents when set; the setter
        /// is also what RunWorkerCompleted uses to store the finished data.
        /// </summary>
        protected NetGeneratorData Data
        {
            [DebuggerStepThrough]
            get
            {
                while (this.IsBusy)
                {
                    if (this.DoEvents != null)
                    {
                        this.DoEvents();
                    }
                }
                return this.m_data;
            }
            [DebuggerStepThrough]
            set
            {
                while (this.IsBusy)
                {
                    if (this.DoEvents != null)
                    {
                        this.DoEvents();
                    }
                }
                this.m_data = value;
            }
        }

        /// <summary>
        /// Callback run on each turn while Cancel or Data waits for the worker, so a host can keep
        /// its own event processing going during the wait.
        /// </summary>
        public Action DoEvents { get; set; }

        private void DoWork(Object sender, DoWorkEventArgs e)
        {
            // Both casts give null on a type mismatch; in that case, or when the outline has fewer
            // than three points, no Result is set and RunWorkerCompleted leaves Data unchanged.
            BackgroundWorker backgroundWorker = sender as BackgroundWorker;
            NetGeneratorData data = e.Argument as NetGeneratorData;
            if (data != null && backgroundWorker != null)
            {
                if (data.Contour != null && data.Contour.Count > 2)
                {
                    // This is the same list object as data.Fronts, so the fronts built and
                    // consumed below stay in the data returned as the result and are what a later
                    // Step continues from.
                    List<INetGenFront> frontsContainer = data.Fronts;
                    // The order matters: openings are merged with each other first, then those
                    // crossing the outline are merged into it or dropped, and only then are the
                    // outline and remaining openings split into points, outline first so its
                    // points take the lowest positions.
                    if (data.ShouldClear)
                    {
                        data.Points.Clear();
                        data.Indices.Clear();
                        data.Fronts.Clear();
                        OpeningsUnite(data);
                        ContourOpeningsUnite(data);
                        CreateContour(frontsContainer, data);
                        CreateOpenings(frontsContainer, data);
                    }
                    CreateNet(backgroundWorker, data, e, frontsContainer);
                }
            }
        }
        private void RunWorkerCompleted(Object sender, RunWorkerCompletedEventArgs e)
        {
            // Result must not be read when the run was canceled or failed, because
            // RunWorkerCompletedEventArgs.Result throws in those cases; the test below keeps that
            // order.
            this.IsCanceled = e.Cancelled;
            this.HasErrors = e.Error != null;
            if (!this.IsCanceled && !this.HasErrors)
            {
                RunWorkerCompletedResult result = e.Result as RunWorkerCompletedResult;
                if (result != null)
                {
                    // The worker's data is cloned again before it becomes Data, and HasErrors is
                    // overwritten by the flag CreateNet put into the result.
                    this.Data = result.Data.Clone();
                    this.HasErrors = result.HasErrors;
                }
            }
            // Fires on every completion path, so listeners are told even when nothing was stored.
            this.fireFinishedEvent(e);
        }

        private void CreateContour(List<INetGenFront> fronts, NetGeneratorData data)
        {
            // Points was emptied in DoWork, so the outline's points take positions 0 to Count-1,
            // and the single outer front lists exactly those positions in order.
            CreateContourPoints(data.Contour, data);
            fronts.Clear();
            NetGenFront front = new NetGenFront();
            for (int i = 0; i < data.Points.Count; i++)
            {
                front.PointIndices.Add(i);
            }
            fronts.Add(front);
        }
        private void CreateOpenings(List<INetGenFront> fronts, NetGeneratorData data)
        {
            for (int i = 0; i < data.Openings.Count; i++)
            {
                // Records where this opening's points will start, since they are appended after
                // the outline and any earlier openings.
                Int32 firstOpeningIndex = data.Points.Count;
                CreateContourPoints(data.Openings[i], data);
                NetGenFront front = new NetGenFront();
                for (Int32 j = firstOpeningIndex; j < data.Points.Count; j++)
                {
                    front.PointIndices.Add(j);
                }
                // Openings whose signed area is within 1e-6 of zero get no front, though their
                // points remain appended to Points.
                front.Area = this.FrontArea(front, data);
                if (System.Math.Abs(front.Area) > 1e-6)
                {
                    front.IsOpening = true;
                    fronts.Add(front);
                }
            }
        }
        /// <summary>
        /// Appends each vertex followed by evenly spaced points along the edge to the next vertex,
        /// the last edge wrapping back to vertex 0. An edge is cut into floor(length /
        /// StepDistance) parts, so spacing never drops below StepDistance: length 3.5 with step 1
        /// gives number 3 and extra points at 1/3 and 2/3 of the way, about 1.17 apart. Edges
        /// shorter than two steps add only their start vertex.
        /// </summary>
        private void CreateContourPoints(List<PointD> currentContour, NetGeneratorData data)
        {
            for (int i = 0; i < currentContour.Count; i++)
            {
                int next;
                if (i + 1 >= currentContour.Count)
                {
                    next = next = 0;
                }
                else
                {
                    next = next = i + 1;
                }
                data.Points.Add(currentContour[i]);
                int number = (int)(Geo.Distance(currentContour[i].X, currentContour[i].Y, currentContour[next].X,
                    currentContour[next].Y) / data.StepDistance);

                double x = currentContour[i].X;
                double dX = currentContour[next].X - currentContour[i].X;
                double y = currentContour[i].Y;
                double dY = currentContour[next].Y - currentContour[i].Y;
                double factor = 1.0 / number;
                for (int j = 1; j < number; j++)
                {
                    data.Points.Add(new PointD(x + j * factor * dX, y + j * factor * dY));
                }
            }
        }

        /// <summary>
        /// Repeatedly merges any two openings for which Geo.PolygonUnited returns a polygon: both
        /// are removed, the merged one takes position i, and i is set to -1 so the increment
        /// restarts the scan at 0, since the new shape may overlap openings already passed. It ends
        /// once a full scan finds no pair; with no openings the one pass does nothing.
        /// </summary>
        private void OpeningsUnite(NetGeneratorData data)
        {
            int i = 0;
            do
            {
                for (int j = i + 1; j < data.Openings.Count; j++)
                {
                    List<PointD> polygonUnited =
                        SellaVia.Math.Geo.PolygonUnited(data.Openings[i], data.Openings[j]);
                    if (polygonUnited != null)
                    {
                        // Removing the later list j first keeps position i valid for the second
                        // removal.
                        data.Openings.Remove(data.Openings[j]);
                        data.Openings.Remove(data.Openings[i]);
                        data.Openings.Insert(i, polygonUnited);
                        i = -1;
                        break;
                    }
                }
                i++;
            } while (i < data.Openings.Count);
        }
        /// <summary>
        /// Walks the openings once: one that Geo.PolygonInterpenetration reports as crossing the
        /// outline is folded into the outline by Geo.PolygonUnitedSub and dropped, and one for
        /// which Geo.PolygonInPolygon returns anything other than that same list is dropped too.
        /// Each removal is followed by i-- so the opening that moved into position i is not
        /// skipped.
        /// </summary>
        private void ContourOpeningsUnite(NetGeneratorData data)
        {
            // Without this return the do loop would index Openings[0] on an empty list.
            if (data.Openings.Count == 0)
                return;

            int i = 0;
            do
            {
                if (Geo.PolygonInterpenetration(data.Contour, data.Openings[i]))
                {
                    data.Contour = Geo.PolygonUnitedSub(data.Contour, data.Openings[i]);
                    data.Openings.Remove(data.Openings[i]);
                    i--;
                }
                else if (Geo.PolygonInPolygon(data.Contour, data.Openings[i]) != data.Openings[i])
                {
                    data.Openings.Remove(data.Openings[i]);
                    i--;
                }
                i++;
            } while (i < data.Openings.Count);
        }
        /// <summary>
        /// Runs passes over the front list until it is empty, the run is canceled, or, in step
        /// mode, StepIncrement passes are done. For each front it takes the edge from position
        /// Index to the next one and closes it: a front of exactly three points becomes one
        /// triangle; otherwise a new apex point is added if IsPointAllow accepts it, or an existing
        /// point of the same front is used, which may split the front; where the triangle would
        /// reach another front, FrontsUnite joins the two. Returns false with an error result when
        /// a front is out of range or stuck.
        /// </summary>
        private Boolean CreateNet(BackgroundWorker worker, NetGeneratorData data, DoWorkEventArgs e,
            List<INetGenFront> fronts)
        {
            #region Check
            // With no fronts there is nothing to do; no Result is set, so the completed run leaves
            // Data as it was.
            if (fronts.Count == 0)
                return false;
            #endregion
            // The reference area is taken from the outline itself, because in step mode the first
            // front may no longer be the outer one.
            PointD[] contourPoints = new PointD[data.Contour.Count + 1];
            data.Contour.CopyTo(contourPoints);
            contourPoints[data.Contour.Count] = data.Contour[0];
            // GetPolygonArea is given the first point again at the end to close the ring, as
            // FrontArea does for fronts.
            double initialArea = Geo.GetPolygonArea(contourPoints);
            Stopwatch watch = new Stopwatch();
            watch.Reset();
            watch.Start();
            // Used in the apex formula below, where it makes the apex height sqrt(3)/2 times Nue
            // times StepDistance, the height of an equilateral triangle with that side.
            double tan = System.Math.Sqrt(3.0);
            Int32 iterationCount = 0;
            do
            {
                for (Int32 i = 0; i < fronts.Count; i++)
                {
                    INetGenFront currentFront = fronts[i];
                    #region Error check
                    // A negative stored area, or one more than 5% above the outline's area (over
                    // 105 for an outline of area 100), stops the run with an error result.
                    if (currentFront.Area < 0.0 || currentFront.Area > initialArea * 1.05)
                    {
                        watch.Stop();
                        data.Time = watch.ElapsedMilliseconds;
                        e.Result = new RunWorkerCompletedResult(data, true);
                        return false;
                    }
                    #endregion
                    #region Create Triangle
                    // Three points left means the front is a single triangle; it is recorded and
                    // the front removed. Setting i to 0 makes the loop's increment continue at the
                    // second front of the shortened list.
                    if (currentFront.PointIndices.Count == 3)
                    {
                        data.Indices.Add(currentFront.PointIndices[0]);
                        data.Indices.Add(currentFront.PointIndices[1]);
                        data.Indices.Add(currentFront.PointIndices[2]);
                        i = 0;
                        fronts.Remove(currentFront);
                        continue;
                    }
                    #endregion
                    #region Create Point
                    // Index can run past the end after the += 2 and += 1 advances or after points
                    // are removed, so it is wrapped before use; postIndex wraps from the last
                    // position back to 0.
                    currentFront.Index = currentFront.Index % currentFront.PointIndices.Count;
                    int postIndex = (currentFront.Index + 1) % currentFront.PointIndices.Count;
                    PointD prePoint = data.Points[currentFront.PointIndices[currentFront.Index]];
                    PointD postPoint = data.Points[currentFront.PointIndices[postIndex]];

                    // d is divided by the edge length L and the offset (-dy, dx) has length L, so
                    // the two cancel: with Nue 1.2 and StepDistance 1 the apex lies 0.5 * 1.2 *
                    // 1.732, about 1.04, from the edge midpoint, on the left of pre to post, the
                    // side IsPointOnTop tests.
                    var d = data.Nue * data.StepDistance / Geo.Distance(prePoint, postPoint);
                    var newPoint = new PointD(0.5 * (postPoint.X + prePoint.X - d * tan * (postPoint.Y - prePoint.Y)), 0.5 * (postPoint.Y + prePoint.Y + d * tan * (postPoint.X - prePoint.X)));

                    // An accepted apex is still checked against other fronts; if it would reach
                    // one, the nearest point found there is tried instead, and either the fronts
                    // are joined or this edge is skipped for now.
                    if (IsPointAllow(currentFront, prePoint, postPoint, newPoint, data))
                    {
                        #region Check
                        Int32 minPointIndex = -1;
                        INetGenFront minPointFront = null;
                        // Here minPointIndex comes back as a position inside minPointFront, which
                        // is what FrontsUnite expects.
                        if (CheckCollisionWithOtherFront(currentFront, prePoint, postPoint, newPoint, true, ref minPointIndex, ref minPointFront, fronts, data))
                        {
                            if (IsPointAllow(currentFront, prePoint, postPoint,
                                data.Points[minPointFront.PointIndices[minPointIndex]], data))
                            {
                                this.FrontsUnite(currentFront, postIndex, minPointIndex, minPointFront, true, fronts, data);
                                continue;
                            }
                            else
                            {
                                // Skipping moves on to the next edge of this front and counts the
                                // skip; the count is compared with the front size only in the snap
                                // branch below.
                                currentFront.Index += 1;
                                currentFront.LineJumpCount++;
                                continue;
                            }
                        }
                        #endregion
                        // The new triangle is pre, post and apex; the apex is inserted between
                        // them, so positions Index, Index+1 and Index+2 now hold pre, apex and
                        // post, and adding 2 makes post the start of the next edge this front
                        // handles.
                        data.Points.Add(newPoint);
                        Int32 newPointIndex = data.Points.Count - 1;
                        data.Indices.Add(currentFront.PointIndices[currentFront.Index]);
                        data.Indices.Add(currentFront.PointIndices[postIndex]);
                        data.Indices.Add(newPointIndex);
                        currentFront.PointIndices.Insert(currentFront.Index + 1, data.Points.Count - 1);
                        currentFront.Area = FrontArea(currentFront, data);
                        currentFront.Index += 2;
                        currentFront.LineJumpCount = 0;
                        continue;
                    }
                    else
                    {
                        Int32 snapPointIndex = 0;
                        #region FindPointInFront

                        // The apex was rejected, so the edge is closed with an existing point of
                        // this front. Candidates lie within 1.2 times the apex's distance from pre
                        // (with Nue 1, StepDistance 1 and an edge of length 1 that distance is 1,
                        // so the radius is 1.2), are not the edge's own ends, and lie on the left
                        // of pre to post.
                        Double joinDistance = 1.2 * Geo.Distance(prePoint, newPoint);
                        var pointIndices = new List<Int32>();
                        for (int j = 0; j < currentFront.PointIndices.Count; j++)
                        {
                            if (Geo.Distance(newPoint, data.Points[currentFront.PointIndices[j]]) <= joinDistance
                                && j != currentFront.Index && j != postIndex
                                && IsPointOnTop(data.Points[currentFront.PointIndices[currentFront.Index]],
                                data.Points[currentFront.PointIndices[postIndex]],
                                data.Points[currentFront.PointIndices[j]]))
                            {
                                pointIndices.Add(j);
                            }
                        }

                        // Among candidates that IsPolygonAllow accepts, the one nearest the edge
                        // midpoint wins; distances of 0.1 or less are ignored, and near ties
                        // within 0.001 are settled by GetRightIndex, keeping the earlier choice
                        // when it returns that one. Here minPointIndex holds a position in Points,
                        // not a position in a front.
                        var center = new PointD((prePoint.X + postPoint.X) / 2.0, (prePoint.Y + postPoint.Y) / 2.0);
                        var minPointIndex = -1;
                        double minSearchLength = Double.MaxValue;
                        for (int j = 0; j < pointIndices.Count; j++)
                        {
                            if (!IsPolygonAllow(currentFront, data.Points[currentFront.PointIndices[currentFront.Index]],
                                data.Points[currentFront.PointIndices[postIndex]],
                                data.Points[currentFront.PointIndices[pointIndices[j]]], data))
                                continue;

                            var length = Geo.Distance(center, data.Points[currentFront.PointIndices[pointIndices[j]]]);
                            if (length > minSearchLength || length <= 0.1)
                                continue;

                            if (System.Math.Abs((length - minSearchLength)) < 0.001 && this.GetRightIndex(currentFront,
                                currentFront.PointIndices[pointIndices[j]], minPointIndex) == minPointIndex)
                                continue;

                            minSearchLength = length;
                            minPointIndex = currentFront.PointIndices[pointIndices[j]];
                        }
                        // No usable point, so the edge is skipped; once the skips since the last
                        // progress exceed the number of points in the front, every edge has failed
                        // and the run ends with an error result.
                        if (minPointIndex == -1)
                        {
                            currentFront.Index += 1;
                            currentFront.LineJumpCount++;
                            if (currentFront.LineJumpCount > currentFront.PointIndices.Count)
                            {
                                watch.Stop();
                                data.Time = watch.ElapsedMilliseconds;
                                e.Result = new RunWorkerCompletedResult(data, true);
                                return false;
                            }
                        }
                        else
                        {
                            snapPointIndex = minPointIndex;
                            #endregion
                            #region Check
                            // The snap point is checked against other fronts with snapAllow false,
                            // so only real crossings of the two new sides with another front's
                            // edges count, not mere closeness.
                            INetGenFront minPointFront = null;
                            Int32 minSnapPointIndex = -1;
                            if (CheckCollisionWithOtherFront(currentFront, prePoint, postPoint,
                                data.Points[snapPointIndex], false, ref minSnapPointIndex, ref minPointFront, fronts, data))
                            {
                                if (IsPointAllow(currentFront, prePoint, postPoint,
                                    data.Points[minPointFront.PointIndices[minSnapPointIndex]], data))
                                {
                                    this.FrontsUnite(currentFront, postIndex, minSnapPointIndex, minPointFront, true, fronts, data);
                                    currentFront.LineJumpCount = 0;
                                    i = 0;
                                    continue;
                                }
                                else
                                {
                                    currentFront.Index += 1;
                                    currentFront.LineJumpCount++;
                                    continue;
                                }
                            }
                            #endregion
                            #region Create
                            currentFront.LineJumpCount = 0;
                            snapPointIndex = minPointIndex;
                            // After FrontsUnite a point can appear twice in one front; then the
                            // four circular distances between Index and both occurrences are
                            // compared and the nearest occurrence is used. With 10 positions,
                            // Index 5 and occurrences at 2 and 8 the distances are 3, 7, 7 and 3,
                            // and since n_min matches n_4 the occurrence at 8 is taken.
                            var index1 = currentFront.PointIndices.IndexOf(snapPointIndex);
                            var index2 = currentFront.PointIndices.LastIndexOf(snapPointIndex);
                            if (index1 != index2)
                            {
                                var n_1 = (currentFront.Index + currentFront.PointIndices.Count - index1) % currentFront.PointIndices.Count;
                                var n_2 = (index1 + currentFront.PointIndices.Count - currentFront.Index) % currentFront.PointIndices.Count;
                                var n_3 = (currentFront.Index + currentFront.PointIndices.Count - index2) % currentFront.PointIndices.Count;
                                var n_4 = (index2 + currentFront.PointIndices.Count - currentFront.Index) % currentFront.PointIndices.Count;
                                var n_min = System.Math.Min(System.Math.Min(System.Math.Min(n_1, n_2), n_3), n_4);
                                if (n_min == n_3 || n_min == n_4)
                                {
                                    index1 = index2;
                                }
                            }
                            data.Indices.Add(currentFront.PointIndices[currentFront.Index]);
                            data.Indices.Add(currentFront.PointIndices[postIndex]);
                            data.Indices.Add(snapPointIndex);
                            // n1 counts the steps from the snap point's position forward to Index
                            // around the front, and n2 the rest: 10 positions, Index 5 and snap at
                            // 2 give n1 3 and n2 7.
                            Int32 n1 = 0;
                            Int32 n2 = 0;
                            n1 = currentFront.Index - index1;
                            if (n1 < 0)
                            {
                                n1 += currentFront.PointIndices.Count;
                            }
                            n2 = currentFront.PointIndices.Count - n1;
                            // When both sides keep at least two points, the triangle cuts the
                            // front in two: the new front is the snap point followed by positions
                            // index1+1 through Index, which are removed from the current front,
                            // leaving the snap point next to the old post. In the example the new
                            // front is snap, 3, 4, 5 and the current front keeps 7 entries.
                            if ((n1 > 1) && (n2 - 1 > 1))
                            {
                                var newFront = new NetGenFront();
                                newFront.PointIndices.Add(snapPointIndex);
                                var removedIndices = new List<Int32>();
                                for (Int32 j = 0; j < n1; j++)
                                {
                                    Int32 index3 = currentFront.Index - j;
                                    if (index3 < 0)
                                    {
                                        index3 += currentFront.PointIndices.Count;
                                    }
                                    removedIndices.Add(index3);
                                }
                                for (Int32 j = n1 - 1; j >= 0; j--)
                                {
                                    Int32 index4 = currentFront.Index - j;
                                    if (index4 < 0)
                                    {
                                        index4 += currentFront.PointIndices.Count;
                                    }
                                    newFront.PointIndices.Add(currentFront.PointIndices[index4]);
                                }
                                // Positions may wrap past 0, so they are sorted and removed from
                                // the highest down; removing a lower one first would shift the
                                // rest.
                                removedIndices.Sort();
                                for (Int32 j = removedIndices.Count - 1; j >= 0; j--)
                                {
                                    currentFront.PointIndices.RemoveAt(removedIndices[j]);
                                }
                                fronts.Add(newFront);
                                // Both fronts get fresh areas, and a negative area marks a front
                                // as an opening, which CheckCollisionWithOtherFront filters on.
                                i = 0;
                                Double initialFrontArea = this.FrontArea(currentFront, data);
                                currentFront.Area = initialFrontArea;
                                currentFront.IsOpening = initialFrontArea < 0;
                                Double newFrontArea = this.FrontArea(newFront, data);
                                newFront.Area = newFrontArea;
                                newFront.IsOpening = newFrontArea < 0;
                            }
                            else
                            {
                                // n1 of 1 means the snap point sits just before Index, so the
                                // point at Index is enclosed and removed; n2 - 1 of 1 means it
                                // sits just after post, so post is removed. Index is not adjusted
                                // here and is wrapped on the next visit.
                                if (n1 == 1)
                                {
                                    currentFront.PointIndices.RemoveAt(currentFront.Index);
                                }
                                else if (n2 - 1 == 1)
                                {
                                    currentFront.PointIndices.RemoveAt(postIndex);
                                }
                                currentFront.Area = this.FrontArea(currentFront, data);
                            }
                            #endregion
                        }
                    }
                    #endregion
                }
                // One pass over all fronts counts as one iteration, and cancellation is only
                // noticed here, between passes.
                iterationCount++;
            } while ((!worker.CancellationPending) && (fronts.Count > 0) &&
                ((!data.WithStep) || iterationCount < data.StepIncrement));

            #region Work result
            // A canceled run sets e.Cancel and no Result, so RunWorkerCompleted keeps the earlier
            // Data.
            if (worker.CancellationPending)
            {
                e.Cancel = true;
                return false;
            }
            watch.Stop();
            data.Time = watch.ElapsedMilliseconds;
            // The one-argument result marks normal completion; the error exits above use the
            // two-argument form with true.
            e.Result = new RunWorkerCompletedResult(data);
            return true;
            #endregion
        }

        /// <summary>
        /// Объединение фронта
        /// </summary>
        private void FrontsUnite(INetGenFront front, int postIndex, int minPointIndex, INetGenFront minPointFront,
            Boolean setTraingleIndices, List<INetGenFront> fronts, NetGeneratorData data)
        {
            // Splices the whole of front into minPointFront right after position minPointIndex,
            // starting at post and wrapping round to front's current point, then repeats the point
            // at minPointIndex so the joined ring goes out and back along one bridge. Front
            // a,b,c,d with Index 0 and other p,q,r with minPointIndex 1 gives p,q,b,c,d,a,r and
            // then p,q,b,c,d,a,q,r.
            for (int i = 0; i < front.PointIndices.Count; i++)
            {
                int currentIndexPos = (postIndex + i) % front.PointIndices.Count;
                minPointFront.PointIndices.Insert(minPointIndex + i + 1, front.PointIndices[currentIndexPos]);
            }
            // The repeat is left out when the last inserted entry or the entry after it already
            // equals the point at minPointIndex, so that point never appears twice in a row.
            if (minPointFront.PointIndices[minPointIndex + front.PointIndices.Count] != minPointFront.PointIndices[minPointIndex] &&
                minPointFront.PointIndices[(minPointIndex + front.PointIndices.Count + 1)%minPointFront.PointIndices.Count] != minPointFront.PointIndices[minPointIndex])
            {
                minPointFront.PointIndices.Insert(minPointIndex + front.PointIndices.Count + 1, minPointFront.PointIndices[minPointIndex]);
            }
            // With setTraingleIndices the triangle pre, post and the other front's point is
            // recorded; both callers pass true.
            if (setTraingleIndices)
            {
                data.Indices.Add(front.PointIndices[front.Index]);
                data.Indices.Add(front.PointIndices[postIndex]);
                data.Indices.Add(minPointFront.PointIndices[minPointIndex]);
            }
            Double area = this.FrontArea(minPointFront, data);
            minPointFront.Area = area;
            minPointFront.IsOpening = area < 0;
            // The joined front stays marked as an opening only when its area is negative and the
            // front being absorbed was an opening too.
            if (front.IsOpening != minPointFront.IsOpening)
            {
                minPointFront.IsOpening = false;
            }
            fronts.Remove(front);
        }

        /// <summary>
        /// Signed area of the front's ring, closed by repeating its first point; callers use the
        /// sign, treating negative areas as openings.
        /// </summary>
        private Double FrontArea(INetGenFront front, NetGeneratorData data)
        {
            PointD[] points = new PointD[front.PointIndices.Count + 1];
            for (Int32 i = 0; i < front.PointIndices.Count; i++)
            {
                points[i] = data.Points[front.PointIndices[i]];
            }
            points[front.PointIndices.Count] = data.Points[front.PointIndices[0]];
            return Geo.GetPolygonArea(points);
        }

        /// <summary>
        /// Лежит ли точка выше отрезка
        /// </summary>
        private Boolean IsPointOnTop(PointD p1, PointD p2, PointD p)
        {
            // Rotates p into the frame of segment p1 to p2, so xp is its signed distance along the
            // left-hand normal: for p1 (0,0), p2 (1,0) and p (0.5, 0.2) it is 0.2, which counts as
            // on top, while points within 1e-3 of the line or on its right do not.
            var alpha = System.Math.Atan2(p2.Y - p1.Y, p2.X - p1.X);
            var xp = -System.Math.Sin(alpha) * (p.X - p1.X) + System.Math.Cos(alpha) * (p.Y - p1.Y);
            return xp > 1e-3;
        }
        /// <summary>
        /// Проверка подходит ли данная точка для текущего фронта
        /// </summary>
        private Boolean IsPointAllow(INetGenFront front, PointD prePoint, PointD postPoint, PointD newPoint, NetGeneratorData data)
        {
            // Front points nearer the apex than Nue/2 times its shorter distance to an edge end
            // reject it; with Nue 1.2, StepDistance 1 and an edge of length 1 the apex is about
            // 1.15 from both ends, so the limit is about 0.69.
            Double maxLength = (data.Nue/2.0) * System.Math.Min(Geo.Distance(prePoint, newPoint), Geo.Distance(postPoint, newPoint));
            Double minAngle = -1;

            // Each front edge is tested: a non-null CutLines result for either new side counts as
            // a crossing unless it lies within 1e-11 of that side's own edge end.
            for (Int32 i = 0; i < front.PointIndices.Count; i++)
            {
                int next = (i + 1) % front.PointIndices.Count;
                PointD point1 = Geo.CutLines(prePoint, newPoint, data.Points[front.PointIndices[i]], data.Points[front.PointIndices[next]], true, true);
                if (point1 != null && Geo.Distance(point1, prePoint) > 1e-11)
                {
                    return false;
                }
                PointD point2 = Geo.CutLines(postPoint, newPoint, data.Points[front.PointIndices[i]], data.Points[front.PointIndices[next]], true, true);

                if (point2 != null && Geo.Distance(point2, postPoint) > 1e-11)
                {
                    return false;
                }
                if (Geo.Distance(newPoint, data.Points[front.PointIndices[i]]) < maxLength)
                {
                    return false;
                }
                // For front points on the left of the edge where both angles from
                // AngleBetweenThreePoints_DEG are under 90 degrees, minAngle keeps the largest of
                // their distances from the edge line.
                if (data.Points[front.PointIndices[i]] != prePoint && data.Points[front.PointIndices[i]] != postPoint && 
                    IsPointOnTop(prePoint, postPoint, data.Points[front.PointIndices[i]]) && 
                    Geo.AngleBetweenThreePoints_DEG(prePoint, data.Points[front.PointIndices[i]], postPoint) < 90 &&
                    Geo.AngleBetweenThreePoints_DEG(postPoint, data.Points[front.PointIndices[i]], prePoint) < 90)
                {
                    Double dist = Geo.MinDistancePointfromLine(data.Points[front.PointIndices[i]], prePoint, postPoint);
                    minAngle = System.Math.Max(minAngle, dist);
                }
            }

            // The apex passes when no such point was found, leaving minAngle at -1, or when it is
            // nearer the edge line than the farthest such point.
            return minAngle < 0 || Geo.MinDistancePointfromLine(newPoint, prePoint, postPoint) < minAngle;
        }

        /// <summary>
        /// Checks a snap candidate for the edge at front.Index. prevIndex uses two modulos because
        /// C# % keeps the sign: Index 0 in a front of 5 gives -1 % 5 = -1, then (-1 + 5) % 5 = 4.
        /// </summary>
        private Boolean IsPolygonAllow(INetGenFront front, PointD prePoint, PointD postPoint, PointD newPoint, NetGeneratorData data)
        {
            Int32 prevIndex = ((front.Index - 1)%front.PointIndices.Count + front.PointIndices.Count)%front.PointIndices.Count;
            Int32 postIndex = (front.Index + 1)%front.PointIndices.Count;
            Int32 nextIndex = (postIndex + 1)%front.PointIndices.Count;
            // When the neighbour before the edge lies on its left, the candidate is rejected if
            // AngleBetweenThreePoints_DEG gives it a larger angle than that neighbour by more than
            // 1e-4; the neighbour after the edge is checked the same way from the other end.
            if (IsPointOnTop(data.Points[front.PointIndices[front.Index]], data.Points[front.PointIndices[postIndex]],
                data.Points[front.PointIndices[prevIndex]]))
            {
                var angle1 = Geo.AngleBetweenThreePoints_DEG(data.Points[front.PointIndices[front.Index]], data.Points[front.PointIndices[prevIndex]],
                    data.Points[front.PointIndices[postIndex]]);
                var angle2 = Geo.AngleBetweenThreePoints_DEG(data.Points[front.PointIndices[front.Index]], newPoint,
                    data.Points[front.PointIndices[postIndex]]);
                if (angle1 + 1E-4 < angle2)
                {
                    return false;
                }
            }
            if (IsPointOnTop(data.Points[front.PointIndices[front.Index]], data.Points[front.PointIndices[postIndex]],
                data.Points[front.PointIndices[nextIndex]]))
            {
                var angle11 = Geo.AngleBetweenThreePoints_DEG(data.Points[front.PointIndices[postIndex]],
                    data.Points[front.PointIndices[nextIndex]],
                    data.Points[front.PointIndices[front.Index]]);
                var angle22 = Geo.AngleBetweenThreePoints_DEG(data.Points[front.PointIndices[postIndex]], newPoint,
                    data.Points[front.PointIndices[front.Index]]);
                if (angle11 + 1E-4 < angle22)
                {
                    return false;
                }
            }
            // postIndex is reused here for the next position around the loop; a new side that
            // crosses a front edge anywhere farther than 1e-4 from both of that edge's ends
            // rejects the candidate.
            for (Int32 i = 0; i < front.PointIndices.Count; i++)
            {
                postIndex = (i + 1)%front.PointIndices.Count;
                PointD point = Geo.CutLines(prePoint, newPoint, data.Points[front.PointIndices[i]], data.Points[front.PointIndices[postIndex]], true, true);
                if (point != null && Geo.Distance(point, data.Points[front.PointIndices[i]]) > 1e-4 && Geo.Distance(point, data.Points[front.PointIndices[postIndex]]) > 1e-4)
                {
                    return false;
                }
                PointD point2 = Geo.CutLines(postPoint, newPoint, data.Points[front.PointIndices[i]], data.Points[front.PointIndices[postIndex]], true, true);
                if (point2 != null && Geo.Distance(point2, data.Points[front.PointIndices[i]]) > 1e-4 && Geo.Distance(point2, data.Points[front.PointIndices[postIndex]]) > 1e-4)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Compares two point numbers by their offset from the point number at front.Index, each
        /// wrapped by adding the front size when negative, and returns index1 when its n2 is
        /// smaller than index2's n4, otherwise index2. Point number 10 at Index, size 8, index1 7
        /// and index2 9 give n1 3, n2 5, n3 1, n4 7, so 7 is returned.
        /// </summary>
        private Int32 GetRightIndex(INetGenFront front, Int32 index1, Int32 index2)
        {
            Int32 n1 = (front.PointIndices[front.Index] - index1);
            if (n1 < 0)
            {
                n1 += front.PointIndices.Count;
            }
            Int32 n2 = front.PointIndices.Count - n1;
            if (n2 < 0)
            {
                n2 += front.PointIndices.Count;
            }
            Int32 n3 = (front.PointIndices[front.Index] - index2);
            if (n3 < 0)
            {
                n3 += front.PointIndices.Count;
            }
            Int32 n4 = front.PointIndices.Count - n3;
            if (n4 < 0)
            {
                n4 += front.PointIndices.Count;
            }
            if (n2 < n4)
            {
                return index1;
            }
            return index2;
        }

        /// <summary>
        /// Linear search for each point of front1 in front2; the collision check ignores fronts
        /// that already share a point with the current one.
        /// </summary>
        private Boolean HasCommonPoints(INetGenFront front1, INetGenFront front2)
        {
            for (Int32 i = 0; i < front1.PointIndices.Count; i++)
            {
                if (front2.PointIndices.IndexOf(front1.PointIndices[i]) > -1)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Проверка коллизии с другими фронтами
        /// </summary>
        /// <param name="front">Текущий фронт, обрабатываемый алгоритмом</param>
        /// <param name="prePoint">Предыдущая точка от новой точки в текущем фронте</param>
        /// <param name="postPoint">Точка после новой точки в текущем фронте</param>
        /// <param name="newPoint">Новая точка</param>
        /// <param name="minPointIndex">Индекс точки</param>
        /// <param name="minPointFront">Фронт, содержащий точку</param>
        /// <returns>Есть ли коллизия с другими фронтами</returns>
        private Boolean CheckCollisionWithOtherFront(INetGenFront front, PointD prePoint,
            PointD postPoint, PointD newPoint, Boolean snapAllow, ref Int32 minPointIndex, 
            ref INetGenFront minPointFront, List<INetGenFront> fronts, NetGeneratorData data)
        {
            // Only points near the proposed triangle are searched: those beyond twice the longer
            // new side are ignored, and with snapAllow a point within the longer side counts even
            // without a crossing.
            Double range = System.Math.Max(Geo.Distance(newPoint, prePoint), Geo.Distance(newPoint, postPoint));
            Double rangeMax = 2.0*range;
            Double minSerchLength = Double.MaxValue;
            minPointIndex = -1;
            minPointFront = null;
            var center = new PointD((prePoint.X + postPoint.X)/2.0, (prePoint.Y + postPoint.Y)/2.0);

            // Two fronts that are both not openings are never tested against each other.
            for (int j = 0; j < fronts.Count; j++)
            {
                if (fronts[j] == front)
                    continue;
                if (!fronts[j].IsOpening && !front.IsOpening)
                    continue;
                INetGenFront near = fronts[j];
                Int32 minIndex = -1;
                if (HasCommonPoints(front, near))
                    continue;
                for (Int32 i = 0; i < near.PointIndices.Count; i++)
                {
                    double currentDistance = Geo.Distance(newPoint, data.Points[near.PointIndices[i]]);
                    if (currentDistance > rangeMax)
                        continue;
                    double length = Geo.Distance(center, data.Points[near.PointIndices[i]]);
                    // minIndex ends as the last point of this front found within range, and its
                    // following edge is tested after the loop, since the loop only tests the edge
                    // ending at each point.
                    minIndex = i;
                    Int32 pre = (i + near.PointIndices.Count - 1)%near.PointIndices.Count;
                    var p1 = Geo.CutLines(prePoint, newPoint, data.Points[near.PointIndices[i]], data.Points[near.PointIndices[pre]], true, true);
                    var p2 = Geo.CutLines(postPoint, newPoint, data.Points[near.PointIndices[i]], data.Points[near.PointIndices[pre]], true, true);
                    if (p1 != null || p2 != null || (snapAllow && currentDistance < range))
                    {
                        // Across all fronts the hit nearest the edge midpoint wins, provided that
                        // point is not already in the current front; minPointIndex is a position
                        // within minPointFront.
                        if (length < minSerchLength && front.PointIndices.IndexOf(near.PointIndices[i]) < 0)
                        {
                            minSerchLength = length;
                            minPointIndex = i;
                            minPointFront = near;
                        }
                    }
                }
                if (minIndex > -1)
                {
                    var length = Geo.Distance(center, data.Points[near.PointIndices[minIndex]]);
                    Int32 post = (minIndex + 1)%near.PointIndices.Count;
                    var p1 = Geo.CutLines(prePoint, newPoint, data.Points[near.PointIndices[minIndex]],
                        data.Points[near.PointIndices[post]], true, true);
                    var p2 = Geo.CutLines(postPoint, newPoint, data.Points[near.PointIndices[minIndex]],
                        data.Points[near.PointIndices[post]], true, true);
                    if (p1 != null || p2 != null)
                    {
                        if (length < minSerchLength && front.PointIndices.IndexOf(near.PointIndices[minIndex]) < 0)
                        {
                            minSerchLength = length;
                            minPointIndex = minIndex;
                            minPointFront = near;
                        }
                    }
                }
            }
            // True exactly when some front supplied a point; otherwise minPointIndex and
            // minPointFront keep the -1 and null set at the start.
            return minPointFront != null;
        }

        /// <summary>
        /// Throws InvalidOperationException while a run is still going, which is why Start and Step
        /// call Cancel first.
        /// </summary>
        private void Run(Boolean shouldClear)
        {
            #region Check
            if (this.IsBusy)
                throw new InvalidOperationException();
            #endregion
            // The worker is handed the object returned by Data.Clone(), and ShouldClear is set on
            // that object only.
            NetGeneratorData data = this.Data.Clone();
            data.ShouldClear = shouldClear;
            this.BackgroundWorker.RunWorkerAsync(data);
        }

        /// <summary>
        /// Passes on the RunWorkerCompletedEventArgs received by RunWorkerCompleted, typed as
        /// EventArgs.
        /// </summary>
        private void fireFinishedEvent(EventArgs args)
        {
            if (this.Finished != null)
            {
                this.Finished(this, args);
            }
        }
        #endregion

        #region Save Load

        /// <summary>
        /// Сохранение сетки в файл
        /// </summary>
        public void Save(string fileName)
        {
            // The thread culture is swapped for the one built from String.Empty during the write
            // and put back at the end, so numbers are formatted by that culture rather than the
            // caller's; Load does the same before parsing.
            CultureInfo oldCulture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo(String.Empty);
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.AppendChild(xmlDoc.CreateXmlDeclaration("1.0", "UTF-8", "yes"));
            XmlElement Doc = xmlDoc.CreateElement("Document");
            xmlDoc.AppendChild(Doc);
            //==============================================================
            XmlNode node1 = xmlDoc.CreateElement("General");
            Doc.AppendChild(node1);
            XmlNode insideNode = xmlDoc.CreateElement("StepDistance");
            XmlAttribute attribute = xmlDoc.CreateAttribute("value");
            // Reads m_data directly rather than through Data, so it does not wait for a running
            // build.
            attribute.Value = m_data.StepDistance.ToString();
            insideNode.Attributes.Append(attribute);
            node1.AppendChild(insideNode);
            insideNode = xmlDoc.CreateElement("Nue");
            attribute = xmlDoc.CreateAttribute("value");
            attribute.Value = m_data.Nue.ToString();
            insideNode.Attributes.Append(attribute);
            node1.AppendChild(insideNode);
            insideNode = xmlDoc.CreateElement("StepIncrement");
            attribute = xmlDoc.CreateAttribute("value");
            attribute.Value = m_data.StepIncrement.ToString();
            insideNode.Attributes.Append(attribute);
            node1.AppendChild(insideNode);
            //==============================================================
            XmlNode contour = xmlDoc.CreateElement("Contour");
            Doc.AppendChild(contour);
            for (Int32 i = 0; i < m_data.Contour.Count; i++)
            {
                XmlNode node = xmlDoc.CreateElement("Point");
                XmlAttribute attribute1 = xmlDoc.CreateAttribute("x");
                attribute1.Value = m_data.Contour[i].X.ToString();
                XmlAttribute attribute2 = xmlDoc.CreateAttribute("y");
                attribute2.Value = m_data.Contour[i].Y.ToString();
                node.Attributes.Append(attribute1);
                node.Attributes.Append(attribute2);
                contour.AppendChild(node);
            }
            //==============================================================
            XmlNode openings = xmlDoc.CreateElement("Openings");
            Doc.AppendChild(openings);
            for (Int32 i = 0; i < m_data.Openings.Count; i++)
            {
                XmlNode opening = xmlDoc.CreateElement("Opening");
                openings.AppendChild(opening);
                for (Int32 j = 0; j < m_data.Openings[i].Count; j++)
                {
                    XmlNode node = xmlDoc.CreateElement("Point");
                    XmlAttribute attribute1 = xmlDoc.CreateAttribute("x");
                    attribute1.Value = m_data.Openings[i][j].X.ToString();
                    XmlAttribute attribute2 = xmlDoc.CreateAttribute("y");
                    attribute2.Value = m_data.Openings[i][j].Y.ToString();
                    node.Attributes.Append(attribute1);
                    node.Attributes.Append(attribute2);
                    opening.AppendChild(node);
                }
            }        
            xmlDoc.Save(fileName);
            Thread.CurrentThread.CurrentCulture = oldCulture;
        }

        /// <summary>
        /// Загрузка сетки из файла
        /// </summary>
        public void Load(string fileName)
        {
            // Outline and openings are cleared before reading; settings missing from the file keep
            // their current values, and points, indices and fronts are left as they are.
            m_data.Contour.Clear();
            m_data.Openings.Clear();
            CultureInfo oldCulture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo(String.Empty);
            XmlDocument xmlDoc = new XmlDocument();
            // With no resolver set, loading does not fetch external resources the document refers
            // to.
            xmlDoc.XmlResolver = null;
            xmlDoc.Load(fileName);
            if (xmlDoc.InnerXml.Length > 0)
            {
                //==============================================================
                XmlNode node1 = xmlDoc.DocumentElement.SelectSingleNode("General");
                if (node1 != null)
                {
                    XmlNode insideNode = node1.SelectSingleNode("StepDistance");
                    if (insideNode != null)
                    {
                        // Values go through Convert.ToSingle, so they pass through float precision
                        // before being stored.
                        m_data.StepDistance = Convert.ToSingle(insideNode.Attributes["value"].Value);
                    }
                    insideNode = node1.SelectSingleNode("Nue");
                    if (insideNode != null)
                    {
                        m_data.Nue = Convert.ToSingle(insideNode.Attributes["value"].Value);
                    }
                    insideNode = node1.SelectSingleNode("StepIncrement");
                    if (insideNode != null)
                    {
                        // StepIncrement is parsed as a float and truncated, so a stored 2.9
                        // becomes 2.
                        m_data.StepIncrement = (Int32)Convert.ToSingle(insideNode.Attributes["value"].Value);
                    }
                }
                //==============================================================
                XmlNode contour = xmlDoc.DocumentElement.SelectSingleNode("Contour");
                if (contour != null)
                {
                    // Points are added in document order, which is the vertex order Save wrote.
                    XmlNodeList contourNodes = contour.SelectNodes("Point");
                    for (Int32 i = 0; i < contourNodes.Count; i++)
                    {
                        PointD pt = new PointD(
                                Convert.ToSingle(contourNodes[i].Attributes["x"].Value),
                                Convert.ToSingle(contourNodes[i].Attributes["y"].Value));
                        m_data.Contour.Add(pt);
                    }
                }
                //==============================================================
                XmlNode openings = xmlDoc.DocumentElement.SelectSingleNode("Openings");
                if (openings != null)
                {
                    XmlNodeList openingNodes = openings.SelectNodes("Opening");
                    foreach (XmlNode opening in openingNodes)
                    {
                        List<PointD> o = new List<PointD>();
                        XmlNodeList pointsNodes = opening.SelectNodes("Point");
                        foreach (XmlNode pointsNode in pointsNodes)
                        {
                            PointD pt = new PointD(
                                    Convert.ToSingle(pointsNode.Attributes["x"].Value),
                                    Convert.ToSingle(pointsNode.Attributes["y"].Value));
                            o.Add(pt);
                        }
                        m_data.Openings.Add(o);
                    }
                }
            }
            // Restores the caller's culture once parsing is done.
            Thread.CurrentThread.CurrentCulture = oldCulture;
        }
        #endregion
    }
}
