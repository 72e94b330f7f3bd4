/*
 * Builds a triangle mesh inside a polygon contour that may contain polygonal openings, using an
 * advancing-front scheme that runs on a BackgroundWorker. Start first merges overlapping openings,
 * folds into the contour any opening that crosses it, and drops openings that fail the containment
 * test. It then splits every boundary edge into points about StepDistance apart, and each boundary
 * becomes a front: a closed loop of indices into Points. On the worker thread, CreateNet takes one
 * edge of a front at a time and closes it with a new apex point, an existing point of the same
 * front, or a point of another front, which merges the two loops. Each triangle adds three indices
 * to TraingleIndices, and loops shrink until they vanish. Finished is raised when the run ends,
 * stops on an error, or ends a stepped batch. Save and Load keep the settings and the geometry as
 * XML.
 */
using SellaVia.Math;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Xml;

namespace SellaVia.NetGen
{
    /// <summary>
    /// Results are read through Points, TraingleIndices and Fronts, which hand out the live lists
    /// that the worker thread changes while a run is in progress.
    /// </summary>
    class NetGen : INetGen
    {
        /// <summary>
        /// When true, each run of CreateNet stops after stepIncrement outer passes instead of
        /// running until no fronts remain.
        /// </summary>
        private bool withStep;
        /// <summary>
        /// Sets the spacing of the points placed on boundary edges and, with nueFactor, the height
        /// of each new apex above its edge.
        /// </summary>
        private double stepDistance = 1;
        /// <summary>
        /// Set when the worker throws or when CreateNet aborts. Only Init clears it.
        /// </summary>
        private bool hasErrors;
        /// <summary>
        /// Set by Cancel. CreateNet resets it to false when it begins, so a later Step or Start
        /// runs again.
        /// </summary>
        private bool isCancel;
        /// <summary>
        /// The outer polygon. ContourOpeningsUnite may replace it with a new list, and Load clears
        /// and refills whatever list is held here.
        /// </summary>
        private List<PointD> contour = new List<PointD>();
        /// <summary>
        /// Every mesh vertex. Contour points come first, then opening points, then apex points
        /// appended during meshing. Fronts and triangles refer to them by position in this list.
        /// </summary>
        private List<PointD> points = new List<PointD>();
        /// <summary>
        /// A flat list of triangles. Each run of three consecutive entries is one triangle, given
        /// as point indices.
        /// </summary>
        private List<int> traingleIndices = new List<int>();

        /// <summary>
        /// Open loops still to be filled. After CreateContour the outer contour's loop is
        /// fronts[0]. Loops are added when a front splits and removed when they close or merge.
        /// </summary>
        private List<INetGenFront> fronts = new List<INetGenFront>();

        /// <summary>
        /// Scales the apex height in CreateNet and sets the minimum clearance in IsPointAllow,
        /// which is nue / 2 times the shorter apex side.
        /// </summary>
        private double nueFactor = 1.2;
        /// <summary>
        /// Area of the outer front when Start runs. CreateNet aborts if any front's stored area
        /// goes past 1.05 times this value.
        /// </summary>
        private double startArea;
        /// <summary>
        /// Number of outer passes per batch in step mode.
        /// </summary>
        private int stepIncrement = 1;

        /// <summary>
        /// WorkerSupportsCancellation is enabled so that Cancel can call CancelAsync without
        /// throwing.
        /// </summary>
        System.ComponentModel.BackgroundWorker NetGenWorker;

        public event FinishedEventHandler Finished;

        /// <summary>
        /// The handlers attached here run CreateNet on a pool thread and report through OnFinished
        /// once it ends.
        /// </summary>
        public NetGen()
        {
            NetGenWorker = new BackgroundWorker();
            NetGenWorker.WorkerSupportsCancellation = true;
            NetGenWorker.DoWork += NetGenWorker_DoWork;
            NetGenWorker.RunWorkerCompleted += NetGenWorker_RunWorkerCompleted;
        }

        /// <summary>
        /// An exception thrown in CreateNet arrives here as e.Error. It only sets the error flag,
        /// and Finished is raised in both the error case and the normal case.
        /// </summary>
        private void NetGenWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Error != null)
                this.hasErrors = true;
            this.OnFinished();
        }


        /// <summary>
        /// CreateNet runs on a thread-pool thread and changes points, fronts and traingleIndices in
        /// place.
        /// </summary>
        private void NetGenWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            this.CreateNet();
        }

        /// <summary>
        /// The setter stores the caller's list itself, so later changes by the caller, or a Load,
        /// act on that same list.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public List<PointD> Contour
        {
            get { return contour; }
            set { contour = value; }
        }

        /// <summary>
        /// Each entry is one closed polygon. Start may merge, remove and reinsert entries in place,
        /// so after a run this list can differ from what the caller added.
        /// </summary>
        private List<List<PointD>> openings = new List<List<PointD>>();
        public List<List<PointD>> Openings
        {
            get { return openings; }
        }

        public double StepDistance
        {
            get { return stepDistance; }
            set { stepDistance = value; }
        }
        public int StepIncrement
        {
            get { return stepIncrement; }
            set { stepIncrement = value; }
        }

        /// <summary>
        /// Backs nueFactor. This is the name Save and Load use for the Nue value.
        /// </summary>
        public double nue
        {
            get { return nueFactor; }
            set { nueFactor = value; }
        }

        public bool HasErrors
        {
            get { return hasErrors; }
        }


        /// <summary>
        /// Reset and started at the top of each CreateNet run and stopped on each exit, so
        /// GenerationTime reports the last run or batch.
        /// </summary>
        Stopwatch watch = new Stopwatch();
        /// <summary>
        /// Continues the current mesh without Init, so the existing fronts and triangles carry on.
        /// The pass counter in CreateNet starts from zero each time, so each call runs up to
        /// stepIncrement more passes. Once no fronts remain, CreateNet returns at once.
        /// </summary>
        public void Step()
        {
            this.withStep = true;
            if (!NetGenWorker.IsBusy)
                NetGenWorker.RunWorkerAsync();
        }

        public void Start()
        {
            Start(false);
        }

        public bool IsBusy { get { return NetGenWorker.IsBusy; } }

        public long GenerationTime
        {
            get { return watch.ElapsedMilliseconds; }
        }

        /// <summary>
        /// True after Cancel has been called, until the next CreateNet run resets isCancel, or
        /// while the worker's cancellation is still pending.
        /// </summary>
        public bool IsCanceled { get { return isCancel | NetGenWorker.CancellationPending; } }

        public void Clear()
        {
            // With the contour empty, Start does nothing, and Load fills it again. A new list
            // leaves the one the caller assigned untouched.
            contour = new List<PointD>();
            openings.Clear();
            // Also empties the generated points, fronts and triangles and clears the error flag.
            Init();
        }

        /// <summary>
        /// Does nothing while the worker is busy or when the contour has fewer than three points.
        /// In that second case Init has already emptied the previous results.
        /// </summary>
        public void Start(bool withStep)
        {

            if (!NetGenWorker.IsBusy)
            {
                Init();
                this.withStep = withStep;
                if (contour != null)
                {
                    if (contour.Count > 2)
                    {
                        // Openings are merged with each other before they are tested against the
                        // contour, so a chain of overlapping openings is handled as one polygon.
                        this.OpeningsUnite();
                        this.ContourOpeningsUnite();

                        // The contour's points have to be created first. Its front then lists
                        // points 0 to n-1 in order and is fronts[0], the front whose area
                        // startArea uses.
                        this.CreateContour();
                        this.CreateOpenings();
                        this.startArea = this.FrontArea(this.fronts[0]);

                        // All preparation runs on the calling thread. Only the meshing loop goes
                        // to the worker.
                        NetGenWorker.RunWorkerAsync();
                    }
                }
            }
        }

        /// <summary>
        /// The worker does not poll CancellationPending. CreateNet checks isCancel only at the end
        /// of each outer pass, so the current pass finishes before the run stops.
        /// </summary>
        public void Cancel()
        {
            NetGenWorker.CancelAsync();
            this.isCancel = true;
        }

        [TypeConverter(typeof(ExpandableObjectConverter))]
        public List<PointD> Points { get { return points; } }

        [TypeConverter(typeof(ExpandableObjectConverter))]
        public List<int> TraingleIndices { get { return traingleIndices; } }

        [TypeConverter(typeof(ExpandableObjectConverter))]
        public System.Collections.Generic.List<INetGenFront> Fronts { get { return fronts; } }

        /// <summary>
        /// Leaves the contour, openings, settings and isCancel as they are.
        /// </summary>
        private void Init()
        {
            this.hasErrors = false;
            this.points.Clear();
            this.fronts.Clear();
            this.traingleIndices.Clear();
        }

        /// <summary>
        /// Turns the contour into points, then makes one front that lists all of them in order.
        /// </summary>
        private void CreateContour()
        {
            this.CreateContourPoints(this.contour);

            this.fronts.Clear();
            NetGenFront front = new NetGenFront();

            for (int i = 0; i < points.Count; i++)
            {
                front.PointIndices.Add(i);
            }
            this.fronts.Add(front);
        }

        /// <summary>
        /// For each edge, including the closing edge from the last vertex back to the first, adds
        /// the start vertex and then evenly spaced points strictly inside the edge. The end vertex
        /// is added as the next edge's start. Example: an edge 3.5 long with stepDistance 1 gives
        /// totalLength 3 and stepcoef 1/3, so points go at 1/3 and 2/3 of the edge, 1.1667 apart.
        /// </summary>
        private void CreateContourPoints(List<PointD> currentContour)
        {
            for (int i = 0; i < currentContour.Count; i++)
            {
                int next;
                if ((i + 1) >= currentContour.Count)
                    next = 0;
                else
                    next = i + 1;

                this.points.Add(currentContour[i]);
                int totalLength = (int)(Geo.Distance(currentContour[i].X, currentContour[i].Y, currentContour[next].X, currentContour[next].Y) / this.stepDistance);
                double px = currentContour[i].X;
                double dx = currentContour[next].X - currentContour[i].X;

                double py = currentContour[i].Y;
                double dy = currentContour[next].Y - currentContour[i].Y;

                // When the edge is shorter than stepDistance, totalLength is 0 and stepcoef
                // becomes infinity. The inner loop does not run, so only the vertex is added.
                double stepcoef = 1.00 / totalLength;
                for (int j = 1; j < totalLength; j++)
                {
                    this.points.Add(new PointD((px + j * stepcoef * dx), (py + j * stepcoef * dy)));
                }

            }
        }

        /// <summary>
        /// The points of each opening are appended after the points already present. Its front is
        /// the range of indices this adds.
        /// </summary>
        private void CreateOpenings()
        {
            for (int i = 0; i < openings.Count; i++)
            {
                int oldPointIndex = points.Count;
                this.CreateContourPoints(this.openings[i]);
                NetGenFront front = new NetGenFront();

                for (int j = oldPointIndex; j < points.Count; j++)
                {
                    front.PointIndices.Add(j);
                }

                front.Area = this.FrontArea(front);
                // When an opening's area is within 1e-6 of zero, it gets no front, but its points
                // stay in the points list.
                if (System.Math.Abs(front.Area) > 1e-6)
                {
                    front.IsOpening = true;
                    this.fronts.Add(front);
                }
            }
        }

        /// <summary>
        /// Takes each pair of openings, and when Geo.PolygonUnited returns a polygon, puts that
        /// union at position j in place of the pair. It then sets j to -1 so that, after the loop's
        /// increment, the scan starts again from the first opening. It ends only when no pair
        /// merges.
        /// </summary>
        private void OpeningsUnite()
        {
            for (int j = 0; j < openings.Count; j++)
            {
                List<PointD> united;
                for (int i = j + 1; i < openings.Count; i++)
                {
                    united = Geo.PolygonUnited(openings[j], openings[i]);
                    if (united != null)
                    {
                        // List.Remove compares the inner lists by reference, so these calls remove
                        // exactly the two polygons that were merged.
                        openings.Remove(openings[i]);
                        openings.Remove(openings[j]);
                        openings.Insert(j, united);
                        j = -1;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Makes one pass over the openings. An opening that crosses the contour goes into a new
        /// contour from Geo.PolygonUnitedSub and is removed. i-- keeps the scan on the entry that
        /// moved into the freed position.
        /// </summary>
        private void ContourOpeningsUnite()
        {
            if (this.openings.Count == 0)
                return;
            for (int i = 0; i < this.openings.Count; i++)
            {
                if (Geo.PolygonInterpenetration(this.contour, this.openings[i]))
                {
                    this.contour = Geo.PolygonUnitedSub(this.contour, this.openings[i]);
                    this.openings.Remove(this.openings[i]);
                    i--;
                }
                else
                {
                    // The comparison is by reference, so an opening is kept only when
                    // Geo.PolygonInPolygon returns that same list instance. Otherwise it is
                    // removed.
                    if (Geo.PolygonInPolygon(this.contour, this.openings[i]) != this.openings[i])
                    {
                        this.openings.Remove(this.openings[i]);
                        i--;
                    }
                }
            }
        }

        /// <summary>
        /// Merges front into minPointFront. Starting at postIndex, all of front's points are
        /// inserted after position minPointIndex, walking round to the pre point, and the edge from
        /// pre to post is replaced by a bridge through the min point. Example: minPointFront
        /// [a,b,c] with b at position 1, and front [p,q,r] with Index 0, so postIndex 1. The loop
        /// gives [a,b,q,r,p,c], then b is inserted again, which gives [a,b,q,r,p,b,c].
        /// </summary>
        private void FrontsUnite(INetGenFront front, int postIndex, int minPointIndex, INetGenFront minPointFront, bool setTraingleIndices)
        {
            for (int i = 0; i < front.PointIndices.Count; i++)
            {
                int index = (postIndex + i) % front.PointIndices.Count;
                minPointFront.PointIndices.Insert(minPointIndex + i + 1, front.PointIndices[index]);
            }

            // Adds the closing copy of the min point only when neither the entry right after the
            // spliced block nor the one after that is already that point. This keeps two equal
            // indices from ending up next to each other.
            if (minPointFront.PointIndices[minPointIndex + front.PointIndices.Count] != minPointFront.PointIndices[minPointIndex])
            {
                if (minPointFront.PointIndices[(minPointIndex + front.PointIndices.Count + 1) % minPointFront.PointIndices.Count] != minPointFront.PointIndices[minPointIndex])
                    minPointFront.PointIndices.Insert(minPointIndex + front.PointIndices.Count + 1, minPointFront.PointIndices[minPointIndex]);
            }

            // The triangle is pre, post and the min point. front.Index still refers to front's own
            // list, which the splice did not change.
            if (setTraingleIndices)
            {
                traingleIndices.Add(front.PointIndices[front.Index]);
                traingleIndices.Add(front.PointIndices[postIndex]);
                traingleIndices.Add(minPointFront.PointIndices[minPointIndex]);
            }

            var minPointFrontArea = this.FrontArea(minPointFront);
            minPointFront.Area = minPointFrontArea;
            minPointFront.IsOpening = minPointFrontArea < 0;
            // A merged front is marked as an opening only when its area is negative and both
            // source fronts had the same IsOpening flag.
            if (front.IsOpening != minPointFront.IsOpening)
                minPointFront.IsOpening = false;

            // Removes front while CreateNet is iterating over fronts by index, so the entries
            // after it move down one position.
            this.fronts.Remove(front);
        }

        /// <summary>
        /// Each outer pass goes over the fronts and advances the single edge at each front's Index.
        /// That edge, from pre to post, is closed with a new apex point, with a point of the same
        /// front that splits or trims it, or with a point of another front that merges the two. It
        /// ends when there are no fronts left, on cancel, after stepIncrement passes in step mode,
        /// or on an area or jump error.
        /// </summary>
        private void CreateNet()
        {
            // Auxiliary variables
            double originalArea = fronts.Count > 0 ? this.startArea : 0;

            // This check returns before the stopwatch is reset, so GenerationTime keeps its
            // earlier value when there is nothing to mesh.
            this.isCancel = false;
            if (fronts.Count == 0)
                return;

            this.watch.Reset();
            this.watch.Start();
            // The apex lies at a distance of 0.5·r·√3·|post−pre| from the edge midpoint, to the
            // left of pre→post. Since r = nue·step/|post−pre|, the edge length cancels out and the
            // height is 0.5·√3·nue·step. Example: nue 1.2 and step 1 give 1.039, the height of an
            // equilateral triangle with side 1.2.
            double coef = System.Math.Sqrt(3);
            int step = 0;
            do
            {
                for (int frontIndex = 0; frontIndex < fronts.Count; frontIndex++)
                {
                    INetGenFront front = fronts[frontIndex];
                    // Stored areas are only refreshed when a front changes, so a front that was
                    // never touched keeps the value it got when it was created.
                    if (front.Area < 0 || front.Area > (originalArea * 1.05))
                    {
                        this.hasErrors = true;
                        this.watch.Stop();
                        return;
                    }
                    // A front of three points becomes the last triangle of that loop and is
                    // removed. After continue, the loop's increment moves frontIndex from 0 to 1.
                    if (front.PointIndices.Count == 3)
                    {
                        this.traingleIndices.Add(front.PointIndices[0]);
                        this.traingleIndices.Add(front.PointIndices[1]);
                        this.traingleIndices.Add(front.PointIndices[2]);

                        frontIndex = 0;
                        this.fronts.Remove(front);
                        continue;
                    }
                    // Keeps Index within range after insertions and removals, and wraps it when it
                    // has moved past the last edge.
                    front.Index = front.Index % front.PointIndices.Count;
                    int postIndex = (front.Index + 1) % front.PointIndices.Count;
                    int newPointIndex;

                    PointD prePoint = this.points[front.PointIndices[front.Index]];
                    PointD postPoint = this.points[front.PointIndices[postIndex]];

                    double r = this.nueFactor * this.stepDistance / Geo.Distance(prePoint, postPoint);
                    PointD middlePoint = new PointD(0.5 * (postPoint.X + prePoint.X - r * coef * (postPoint.Y - prePoint.Y)),
                                                           0.5 * (postPoint.Y + prePoint.Y + r * coef * (postPoint.X - prePoint.X)));

                    // Tests the ideal apex first. If it is rejected, the else branch looks for an
                    // existing point of this front to close the edge with.
                    if (IsPointAllow(front, prePoint, postPoint, middlePoint))
                    {
                        // With snapping allowed, the collision search also accepts points of
                        // another front that lie within the longer apex side of the apex, even
                        // when no edge is crossed.
                        int minPointIndex = -1;
                        INetGenFront minPointFront = null;
                        //Collision detection
                        if (CheckCollisionWithOtherFront(front, prePoint, postPoint, middlePoint, true, ref minPointIndex, ref minPointFront))
                        {
                            // The snapped point must pass the same clearance and crossing test as
                            // an apex, or the edge is skipped.
                            if (IsPointAllow(front, prePoint, postPoint, this.points[minPointFront.PointIndices[minPointIndex]]))
                            {
                                FrontsUnite(front, postIndex, minPointIndex, minPointFront, true);
                            }
                            else
                            {
                                // Skipping an edge moves Index on. LineJumpCount counts
                                // consecutive skips, and the no-candidate branch turns that count
                                // into an error.
                                front.Index++;
                                front.LineJumpCount++;
                            }
                        }
                        else
                        {
                            // The new point goes between pre and post, so the edge pre→post
                            // becomes pre→new→post.
                            this.points.Add(middlePoint);
                            newPointIndex = this.points.Count - 1;

                            this.traingleIndices.Add(front.PointIndices[front.Index]);
                            this.traingleIndices.Add(front.PointIndices[postIndex]);
                            this.traingleIndices.Add(newPointIndex);

                            front.PointIndices.Insert((front.Index + 1), this.points.Count - 1);
                            front.Area = this.FrontArea(front);

                            // Adding 2 lands Index on the old post point, so the next pass of this
                            // front takes the edge after the new triangle.
                            front.Index += 2;
                            front.LineJumpCount = 0;
                        }
                    }
                    else
                    {
                        newPointIndex = 0;

                        // Existing points of this front qualify when they are within 1.2 times the
                        // pre-to-apex distance of the ideal apex, are neither pre nor post, and
                        // lie on the apex side of the edge.
                        double maxNue = 1.2 * Geo.Distance(prePoint, middlePoint);

                        List<int> indices = new List<int>();
                        for (int i = 0; i < front.PointIndices.Count; i++)
                        {
                            if (Geo.Distance(middlePoint, this.points[front.PointIndices[i]]) <= maxNue && i != front.Index && i != postIndex && this.IsPointOnTop(this.points[front.PointIndices[front.Index]], this.points[front.PointIndices[postIndex]], this.points[front.PointIndices[i]]))
                                indices.Add(i);
                        }

                        // Among the candidates that IsPolygonAllow accepts, picks the one nearest
                        // the edge midpoint. Points within 0.1 of the midpoint are ignored.
                        PointD prevPoint = new PointD((prePoint.X + postPoint.X) / 2, (prePoint.Y + postPoint.Y) / 2);
                        int newIndexPoint = -1;
                        double minDistance = double.MaxValue;
                        for (int j = 0; j < indices.Count; j++)
                        {
                            if (this.IsPolygonAllow(front, this.points[front.PointIndices[front.Index]], this.points[front.PointIndices[postIndex]], this.points[front.PointIndices[indices[j]]]))
                            {
                                double d = Geo.Distance(prevPoint, this.points[front.PointIndices[indices[j]]]);
                                if (d <= minDistance && d > 0.1)
                                {
                                    // When two candidates are within 0.001 of the same distance,
                                    // GetRightIndex decides whether the new one replaces the
                                    // current choice.
                                    if ((System.Math.Abs(d - minDistance) >= 0.001) || this.GetRightIndex(front, front.PointIndices[indices[j]], newIndexPoint) != newIndexPoint)
                                    {
                                        minDistance = d;
                                        newIndexPoint = front.PointIndices[indices[j]];
                                    }

                                }
                            }
                        }
                        // With no usable point the edge is skipped. Once the consecutive skips
                        // outnumber the front's points, the run aborts with hasErrors set.
                        if (newIndexPoint == -1)
                        {
                            front.Index++;
                            front.LineJumpCount++;
                            if (front.LineJumpCount > front.PointIndices.Count)
                            {
                                this.hasErrors = true;
                                this.watch.Stop();
                                return;
                            }
                        }
                        else
                        {
                            // Snapping is off here, so another front is taken only when the sides
                            // from pre and post to the chosen point cross one of its edges.
                            int minPointIndex = -1;
                            INetGenFront minPointFront = null;
                            //Collision detection
                            if (CheckCollisionWithOtherFront(front, prePoint, postPoint, this.points[newIndexPoint], false, ref minPointIndex, ref minPointFront))
                            {
                                if (IsPointAllow(front, prePoint, postPoint, this.points[minPointFront.PointIndices[minPointIndex]]))
                                {
                                    FrontsUnite(front, postIndex, minPointIndex, minPointFront, true);

                                    front.LineJumpCount = 0;
                                    frontIndex = 0;
                                }
                                else
                                {
                                    front.Index++;
                                    front.LineJumpCount++;
                                }
                            }
                            else
                            {
                                // The chosen point is already part of this front, so the triangle
                                // either cuts a corner off or splits the front in two.
                                front.LineJumpCount = 0;

                                newPointIndex = newIndexPoint;
                                int ind1 = front.PointIndices.IndexOf(newPointIndex);
                                int ind2 = front.PointIndices.LastIndexOf(newPointIndex);
                                // After FrontsUnite a point can appear twice in a front. The
                                // occurrence nearest to Index in either direction round the loop
                                // is used. Example: Count 10, Index 2, copies at 4 and 8 give
                                // x1..x4 = 8, 2, 4, 6. The minimum, 2, is x2, so position 4 is
                                // kept.
                                if (ind1 != ind2)
                                {
                                    int x1 = (front.Index + front.PointIndices.Count - ind1) % front.PointIndices.Count;
                                    int x2 = (ind1 + front.PointIndices.Count - front.Index) % front.PointIndices.Count;
                                    int x3 = (front.Index + front.PointIndices.Count - ind2) % front.PointIndices.Count;
                                    int x4 = (ind2 + front.PointIndices.Count - front.Index) % front.PointIndices.Count;
                                    int min = System.Math.Min(System.Math.Min(System.Math.Min(x1, x2), x3), x4);
                                    if (min == x3 || min == x4)
                                        ind1 = ind2;

                                }

                                traingleIndices.Add(front.PointIndices[front.Index]);
                                traingleIndices.Add(front.PointIndices[postIndex]);
                                traingleIndices.Add(newPointIndex);

                                int dIndexBefore = 0;
                                int dIndexAfter = 0;

                                // dIndexBefore counts the steps back round the loop from Index to
                                // the chosen point. dIndexAfter counts the steps forward to it,
                                // starting from pre.
                                dIndexBefore = (front.Index - ind1);
                                if (dIndexBefore < 0)
                                    dIndexBefore += front.PointIndices.Count;

                                dIndexAfter = (front.PointIndices.Count - dIndexBefore);

                                // When both sides keep more than one point, the loop splits.
                                // Example: Count 8, Index 5, chosen point at 2 gives dIndexBefore
                                // 3. front2 becomes [new, p3, p4, p5], positions 3 to 5 are
                                // removed, and front becomes [p0, p1, p2, p6, p7], with p2 the
                                // chosen point and p6 the post point.
                                if (dIndexBefore > 1 && (dIndexAfter - 1) > 1)
                                {
                                    NetGenFront front2 = new NetGenFront();
                                    front2.PointIndices.Add(newPointIndex);
                                    List<int> removeIndices = new List<int>();
                                    for (int j = 0; j < dIndexBefore; j++)
                                    {
                                        int ind = front.Index - j;
                                        if (ind < 0)
                                            ind += front.PointIndices.Count;
                                        removeIndices.Add(ind);
                                    }
                                    for (int j = (dIndexBefore - 1); j >= 0; j--)
                                    {
                                        int ind = front.Index - j;
                                        if (ind < 0)
                                            ind += front.PointIndices.Count;
                                        front2.PointIndices.Add(front.PointIndices[ind]);
                                    }
                                    // The positions can wrap past zero, for example 1, 0 and
                                    // Count−1. Sorting and then removing from the highest down
                                    // keeps each remaining position valid.
                                    removeIndices.Sort();
                                    for (int j = removeIndices.Count - 1; j >= 0; j--)
                                    {
                                        front.PointIndices.RemoveAt(removeIndices[j]);
                                    }

                                    this.fronts.Add(front2);
                                    frontIndex = 0;
                                    double a1 = FrontArea(front);
                                    front.Area = a1;
                                    front.IsOpening = a1 < 0;
                                    double a2 = FrontArea(front2);
                                    front2.Area = a2;
                                    front2.IsOpening = a2 < 0;
                                }
                                else
                                {
                                    // dIndexBefore of 1 means the chosen point comes just before
                                    // pre, so pre is cut off. dIndexAfter of 2 means it comes just
                                    // after post, so post is cut off. In either case the triangle
                                    // closes a corner.
                                    if (dIndexBefore == 1)
                                        front.PointIndices.RemoveAt(front.Index);
                                    else if ((dIndexAfter - 1) == 1)
                                        front.PointIndices.RemoveAt(postIndex);
                                    front.Area = FrontArea(front);
                                }
                            }
                        }
                    }
                }
                step++;
            } while (!this.isCancel && ((fronts.Count > 0) && (!this.withStep || (step < this.stepIncrement))));
            this.watch.Stop();
        }

        /// <summary>
        /// Copies the front's points into a closed ring, with the first point repeated at the end,
        /// for Geo.GetPolygonArea. The local array hides the points field, which is why the field
        /// is read through this.
        /// </summary>
        private double FrontArea(INetGenFront front)
        {
            PointD[] points = new PointD[front.PointIndices.Count + 1];
            for (int i = 0; i < front.PointIndices.Count; i++)
            {
                points[i] = this.points[front.PointIndices[i]];
            }
            points[front.PointIndices.Count] = this.points[front.PointIndices[0]];
            return Geo.GetPolygonArea(points);
        }

        /// <summary>
        /// Rotates p into the frame of the line p1→p2 and returns true when its coordinate across
        /// the line is above 0.001. That is the left side when y points up. Example: p1 (0,0), p2
        /// (1,0) and p (0.5,0.5) give 0.5, which is true, while p (0.5,0) gives 0, which is false.
        /// </summary>
        private bool IsPointOnTop(PointD p1, PointD p2, PointD p)
        {
            double alpha = System.Math.Atan2(p2.Y - p1.Y, p2.X - p1.X);
            return -System.Math.Sin(alpha) * (p.X - p1.X) + System.Math.Cos(alpha) * (p.Y - p1.Y) > 0.001;
        }

        /// <summary>
        /// Rejects the new point in three cases: pre→new or post→new cuts a front edge anywhere
        /// other than at pre or post (within 1e-11), the point comes within minDist of any front
        /// point, or it fails the height test against nearby points.
        /// </summary>
        private bool IsPointAllow(INetGenFront front, PointD prePoint, PointD postPoint, PointD newPoint)
        {
            PointD l1, l2;
            int next;
            // Example: with nue 1.2 and both apex sides 1.2 long, minDist is 0.6 × 1.2 = 0.72.
            double minDist = (this.nue / 2.0) * System.Math.Min(Geo.Distance(prePoint, newPoint), Geo.Distance(postPoint, newPoint));
            double sideDist = -1;
            for (int i = 0; i < front.PointIndices.Count; i++)
            {
                next = (i + 1) % front.PointIndices.Count;
                l1 = Geo.CutLines(prePoint, newPoint, this.points[front.PointIndices[i]], this.points[front.PointIndices[next]], true, true);
                if (l1 != null)
                {
                    if (Geo.Distance(l1, prePoint) > 0.00000000001)
                        return false;
                }
                l2 = Geo.CutLines(postPoint, newPoint, this.points[front.PointIndices[i]], this.points[front.PointIndices[next]], true, true);
                if (l2 != null)
                {
                    if (Geo.Distance(l2, postPoint) > 0.00000000001)
                        return false;
                }
                if (Geo.Distance(newPoint, this.points[front.PointIndices[i]]) < minDist)
                    return false;


                // sideDist becomes the largest distance from the edge line among the front points,
                // other than pre and post, that lie on the apex side and pass both 90-degree angle
                // tests.
                if (this.points[front.PointIndices[i]] != prePoint &&
                       this.points[front.PointIndices[i]] != postPoint &&
                       this.IsPointOnTop(prePoint, postPoint, this.points[front.PointIndices[i]]) &&
                       Geo.AngleBetweenThreePoints_DEG(prePoint, this.points[front.PointIndices[i]], postPoint) < 90 &&
                       Geo.AngleBetweenThreePoints_DEG(postPoint, this.points[front.PointIndices[i]], prePoint) < 90)
                {
                    sideDist = System.Math.Max(sideDist, Geo.MinDistancePointfromLine(this.points[front.PointIndices[i]], prePoint, postPoint));
                }
            }
            // The point is accepted when no front point qualified, or when its own distance from
            // the edge line is less than sideDist.
            if (sideDist < 0 || (Geo.MinDistancePointfromLine(newPoint, prePoint, postPoint) < sideDist))
                return true;

            return false;
        }

        /// <summary>
        /// Checks whether an existing front point can close the edge. Its angles must not exceed
        /// the corresponding angles of the neighbours before pre and after post by more than
        /// 0.0001, and the two new sides may meet front edges only within 0.0001 of their
        /// endpoints.
        /// </summary>
        private bool IsPolygonAllow(INetGenFront front, PointD prePoint, PointD postPoint, PointD newPoint)
        {
            PointD l1, l2;
            // C# % can return a negative value, so Count is added before the second modulo.
            // Example: Index 0 and Count 5 give −1 % 5 = −1, then (−1 + 5) % 5 = 4.
            int bottom = ((((front.Index - 1) % front.PointIndices.Count) + front.PointIndices.Count) % front.PointIndices.Count);
            int top = (front.Index + 1) % front.PointIndices.Count;
            int top2 = (top + 1) % front.PointIndices.Count;
            // The angle limit applies only when the previous point lies on the inner side of the
            // edge. The same holds for the point after post in the check that follows.
            if (this.IsPointOnTop(this.points[front.PointIndices[front.Index]], this.points[front.PointIndices[top]], this.points[front.PointIndices[bottom]]))
            {
                if (Geo.AngleBetweenThreePoints_DEG(this.points[front.PointIndices[front.Index]], this.points[front.PointIndices[bottom]], this.points[front.PointIndices[top]]) + 0.0001 <
                    Geo.AngleBetweenThreePoints_DEG(this.points[front.PointIndices[front.Index]], newPoint, this.points[front.PointIndices[top]]))
                    return false;
            }
            if (this.IsPointOnTop(this.points[front.PointIndices[front.Index]], this.points[front.PointIndices[top]], this.points[front.PointIndices[top2]]))
            {
                if (Geo.AngleBetweenThreePoints_DEG(this.points[front.PointIndices[top]], this.points[front.PointIndices[top2]], this.points[front.PointIndices[front.Index]]) + 0.0001 <
                    Geo.AngleBetweenThreePoints_DEG(this.points[front.PointIndices[top]], newPoint, this.points[front.PointIndices[front.Index]]))
                    return false;
            }
            // Unlike IsPointAllow, crossings at an edge's endpoints are allowed here, because the
            // new point is itself a vertex of the front.
            for (int i = 0; i < front.PointIndices.Count; i++)
            {
                top = (i + 1) % front.PointIndices.Count;
                l1 = Geo.CutLines(prePoint, newPoint, this.points[front.PointIndices[i]], this.points[front.PointIndices[top]], true, true);
                if (l1 != null)
                {
                    if (Geo.Distance(l1, this.points[front.PointIndices[i]]) > 0.0001 && Geo.Distance(l1, this.points[front.PointIndices[top]]) > 0.0001)
                        return false;
                }
                l2 = Geo.CutLines(postPoint, newPoint, this.points[front.PointIndices[i]], this.points[front.PointIndices[top]], true, true);
                if (l2 != null)
                {
                    if (Geo.Distance(l2, this.points[front.PointIndices[i]]) > 0.0001 && Geo.Distance(l2, this.points[front.PointIndices[top]]) > 0.0001)
                        return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Works on the point-index values together with the front's Count, not on positions in the
        /// list. For each argument it takes the value at Index minus that argument, adds Count if
        /// the result is negative, and subtracts that from Count. index1 is returned when its
        /// result is smaller. Example: Count 10, value 7 at Index, index1 5 and index2 3 give 8 and
        /// 6, so 3 is returned.
        /// </summary>
        private int GetRightIndex(INetGenFront front, int index1, int index2)
        {
            int index = front.PointIndices[front.Index] - index1;
            if (index < 0)
                index += front.PointIndices.Count;
            int indexR = (front.PointIndices.Count - index);
            if (indexR < 0)
                indexR += front.PointIndices.Count;

            int index5 = front.PointIndices[front.Index] - index2;
            if (index5 < 0)
                index5 += front.PointIndices.Count;
            int index4 = (front.PointIndices.Count - index5);
            if (index4 < 0)
                index4 += front.PointIndices.Count;


            if (indexR < index4)
                return index1;
            else
                return index2;
        }


        /// <summary>
        /// Called from RunWorkerCompleted, so subscribers run on whatever context the
        /// BackgroundWorker uses to raise its completion event.
        /// </summary>
        protected void OnFinished()
        {
            if (Finished != null)
                Finished(this, EventArgs.Empty);
        }

        private void DebugArea()
        {
            for (int i = 0; i < fronts.Count; i++)
            {
            }
        }

        /// <summary>
        /// Checks whether the two fronts share any point index, comparing every point of one front
        /// against the other.
        /// </summary>
        private bool HasCommonPoints(INetGenFront front1, INetGenFront front2)
        {
            for (int i = 0; i < front1.PointIndices.Count; i++)
            {
                if (front2.PointIndices.IndexOf(front1.PointIndices[i]) > -1)
                    return true;
            }
            return false;
        }
        /// <summary>
        /// Looks only at other fronts that share no point with front, and only when one of the two
        /// is an opening. Within 2 × the longer apex side of newPoint, it picks the point nearest
        /// the edge midpoint that front does not already hold. A point qualifies when a new side
        /// crosses its incoming edge, or, with snapAllow, when it lies within that longer side of
        /// newPoint. minPointIndex is a position in minPointFront.
        /// </summary>
        private bool CheckCollisionWithOtherFront(INetGenFront front, PointD prePoint, PointD postPoint, PointD newPoint, bool snapAllow, ref int minPointIndex, ref INetGenFront minPointFront)
        {
            double midleLength = System.Math.Max(Geo.Distance(newPoint, prePoint), Geo.Distance(newPoint, postPoint));
            double minDist = 2.0 * midleLength;
            double distToCenter = double.MaxValue;

            minPointIndex = -1;
            minPointFront = null;

            PointD prevPoint = new PointD((prePoint.X + postPoint.X) / 2, (prePoint.Y + postPoint.Y) / 2);

            for (int i = 0; i < fronts.Count; i++)
            {
                if (fronts[i] != front)
                {
                    if (fronts[i].IsOpening || front.IsOpening)
                    {
                        INetGenFront front1 = fronts[i];
                        int indmin = -1;
                        if (!HasCommonPoints(front, front1))
                        {
                            for (int j = 0; j < front1.PointIndices.Count; j++)
                            {
                                double d = Geo.Distance(newPoint, this.points[front1.PointIndices[j]]);
                                if (d <= minDist)
                                {
                                    double d2 = Geo.Distance(prevPoint, this.points[front1.PointIndices[j]]);
                                    indmin = j;
                                    int last = (j + front1.PointIndices.Count - 1) % front1.PointIndices.Count;
                                    PointD l1 = Geo.CutLines(prePoint, newPoint, this.points[front1.PointIndices[j]], this.points[front1.PointIndices[last]], true, true);
                                    PointD l2 = Geo.CutLines(postPoint, newPoint, this.points[front1.PointIndices[j]], this.points[front1.PointIndices[last]], true, true);
                                    // An incoming edge means the edge from the candidate back to
                                    // its predecessor in front1.
                                    if ((l1 != null || l2 != null || (snapAllow && d < midleLength)))
                                    {
                                        if (d2 < distToCenter)
                                            if (front.PointIndices.IndexOf(front1.PointIndices[j]) < 0)
                                            {
                                                distToCenter = d2;
                                                minPointIndex = j;
                                                minPointFront = front1;
                                            }
                                    }
                                }
                            }
                            // indmin is the last point found within the radius, not the nearest
                            // one. Only that point's outgoing edge is then tested, by the same
                            // rules.
                            if (indmin > -1)
                            {
                                double d2 = Geo.Distance(prevPoint, this.points[front1.PointIndices[indmin]]);
                                int next = (indmin + 1) % front1.PointIndices.Count;
                                PointD l1 = Geo.CutLines(prePoint, newPoint, this.points[front1.PointIndices[indmin]], this.points[front1.PointIndices[next]], true, true);
                                PointD l2 = Geo.CutLines(postPoint, newPoint, this.points[front1.PointIndices[indmin]], this.points[front1.PointIndices[next]], true, true);

                                if ((l1 != null || l2 != null))
                                {
                                    if (d2 < distToCenter)
                                        if (front.PointIndices.IndexOf(front1.PointIndices[indmin]) < 0)
                                        {
                                            distToCenter = d2;
                                            minPointIndex = indmin;
                                            minPointFront = front1;
                                        }
                                }
                            }
                        }
                    }
                }
            }
            return (minPointFront != null);
        }

        /// <summary>
        /// Reverses the list in place: on each step the last element is inserted at position j and
        /// the old copy is removed. Example: [a,b,c] becomes [c,a,b], then [c,b,a], and the final
        /// step leaves [c,b,a] as it is.
        /// </summary>
        private void FrontReversing(INetGenFront front)
        {
            int j = 0;
            int k = front.PointIndices.Count - 1;
            for (int i = 0; i < front.PointIndices.Count; i++)
            {
                front.PointIndices.Insert(j, front.PointIndices[k]);
                front.PointIndices.RemoveAt(k + 1);
                j++;
            }
        }

        /// <summary>
        /// Writes Document/General with StepDistance, Nue and StepIncrement as value attributes,
        /// then Contour/Point and Openings/Opening/Point, each with x and y attributes. Because
        /// Start may have merged or dropped polygons, this saves the contour and openings as they
        /// are now.
        /// </summary>
        public void Save(string fileName)
        {
            CultureInfo originalCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
            // new CultureInfo("") is the invariant culture, so numbers are written with a period
            // as the decimal separator whatever the user's locale. The original culture is put
            // back after doc.Save.
            System.Threading.Thread.CurrentThread.CurrentCulture = new CultureInfo("");
            XmlDocument doc = new XmlDocument();
            doc.AppendChild(doc.CreateXmlDeclaration("1.0", "UTF-8", "yes"));

            XmlElement root = doc.CreateElement("Document");
            doc.AppendChild(root);

            XmlNode rootGeneral = doc.CreateElement("General");
            root.AppendChild(rootGeneral);

            XmlNode childNode = doc.CreateElement("StepDistance");
            XmlAttribute att = doc.CreateAttribute("value");
            att.Value = this.StepDistance.ToString();
            childNode.Attributes.Append(att);
            rootGeneral.AppendChild(childNode);

            childNode = doc.CreateElement("Nue");
            att = doc.CreateAttribute("value");
            att.Value = this.nue.ToString();
            childNode.Attributes.Append(att);
            rootGeneral.AppendChild(childNode);

            childNode = doc.CreateElement("StepIncrement");
            att = doc.CreateAttribute("value");
            att.Value = this.StepIncrement.ToString();
            childNode.Attributes.Append(att);
            rootGeneral.AppendChild(childNode);

            XmlNode rootContour = doc.CreateElement("Contour");
            root.AppendChild(rootContour);

            for (int i = 0; i < contour.Count; i++)
            {
                XmlNode child = doc.CreateElement("Point");
                XmlAttribute attX = doc.CreateAttribute("x");
                attX.Value = contour[i].X.ToString();
                XmlAttribute attY = doc.CreateAttribute("y");
                attY.Value = contour[i].Y.ToString();

                child.Attributes.Append(attX);
                child.Attributes.Append(attY);


                rootContour.AppendChild(child);
            }

            XmlNode rootOpenings = doc.CreateElement("Openings");
            root.AppendChild(rootOpenings);
            for (int i = 0; i < openings.Count; i++)
            {
                XmlNode child = doc.CreateElement("Opening");
                rootOpenings.AppendChild(child);
                for (int j = 0; j < openings[i].Count; j++)
                {
                    XmlNode childItem = doc.CreateElement("Point");
                    XmlAttribute attX = doc.CreateAttribute("x");
                    attX.Value = openings[i][j].X.ToString();
                    XmlAttribute attY = doc.CreateAttribute("y");
                    attY.Value = openings[i][j].Y.ToString();

                    childItem.Attributes.Append(attX);
                    childItem.Attributes.Append(attY);
                    child.AppendChild(childItem);
                }
            }

            doc.Save(fileName);
            System.Threading.Thread.CurrentThread.CurrentCulture = originalCulture;
        }
        public void Load(string fileName)
        {
            // Load empties the existing contour list and adds the file's points to it.
            contour.Clear();
            // Loading does not reset the generated mesh. Points, fronts and triangles stay until
            // the next Start or Clear.
            openings.Clear();

            CultureInfo originalCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
            System.Threading.Thread.CurrentThread.CurrentCulture = new CultureInfo("");

            XmlDocument doc = new XmlDocument();
            // A null resolver stops the parser from fetching external DTDs or entities.
            doc.XmlResolver = null;
            doc.Load(fileName);

            // Switches to the invariant culture so that the numbers written by Save parse the same
            // way whatever the locale.
            if (doc.InnerXml.Length > 0)
            {
                XmlNode general = doc.DocumentElement.SelectSingleNode("General");
                if (general != null)
                {
                    XmlNode child = general.SelectSingleNode("StepDistance");
                    if (child != null)
                        this.StepDistance = Convert.ToSingle(child.Attributes["value"].Value);

                    child = general.SelectSingleNode("Nue");
                    if (child != null)
                        nue = Convert.ToSingle(child.Attributes["value"].Value);

                    // Values are parsed as float and then widened, so they lose double precision.
                    // StepIncrement is parsed as a float too and truncated by the cast, so 3.7
                    // becomes 3.
                    child = general.SelectSingleNode("StepIncrement");
                    if (child != null)
                        this.StepIncrement = (int)Convert.ToSingle(child.Attributes["value"].Value);
                }
                
                // These XML nodes hide the fields of the same name, which is why the fields are
                // reached through this.
                XmlNode contour = doc.DocumentElement.SelectSingleNode("Contour");
                if (contour != null)
                {
                    XmlNodeList points = contour.SelectNodes("Point");

                    for (int i = 0; i < points.Count; i++)
                    {
                        // When a Point has no x or y attribute, the attribute lookup returns null,
                        // so reading Value throws.
                        PointD pt = new PointD(Convert.ToSingle(points[i].Attributes["x"].Value), Convert.ToSingle(points[i].Attributes["y"].Value));
                        this.contour.Add(pt);
                    }
                }

                XmlNode openings = doc.DocumentElement.SelectSingleNode("Openings");
                if (openings != null)
                {
                    foreach (XmlNode opening in openings.SelectNodes("Opening"))
                    {
                        List<PointD> list = new List<PointD>();
                        foreach (XmlNode point in opening.SelectNodes("Point"))
                        {
                            PointD pt = new PointD(Convert.ToSingle(point.Attributes["x"].Value), Convert.ToSingle(point.Attributes["y"].Value));
                            list.Add(pt);
                        }
                        this.openings.Add(list);
                    }                    
                }
            }
            // If parsing throws, execution never reaches this line, and the invariant culture
            // stays on this thread.
            System.Threading.Thread.CurrentThread.CurrentCulture = originalCulture;
        }
    }
}
