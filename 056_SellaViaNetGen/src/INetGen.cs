using System;
using System.Collections.Generic;
using System.ComponentModel;
using SellaVia.Math;

namespace SellaVia.NetGen
{
    /// <summary>
    /// Raised with plain EventArgs, so handlers read the results from the generator itself.
    /// </summary>
    public delegate void FinishedEventHandler(object sender, EventArgs e);

    /// <summary>
    /// Mesh generator for a planar region bounded by Contour, with Openings as holes. Set the step
    /// parameters and contour, then call Start or Step and read Points, TraingleIndices and Fronts.
    /// </summary>
    public interface INetGen
    {
        /// <summary>
        /// Occures when generation completed
        /// </summary>
        event FinishedEventHandler Finished;

        /// <summary>
        /// Target element size
        /// </summary>
        double StepDistance { set; get; }
        /// <summary>
        /// Target plate thickness
        /// </summary>
        double nue { set; get; }
        /// <summary>
        /// Target element increment
        /// </summary>
        int StepIncrement { set; get; }
        /// <summary>
        /// true if generation completed with error
        /// </summary>
        bool HasErrors { get; }
        /// <summary>
        /// Generation time interval. It measures by ms
        /// </summary>
        long GenerationTime { get; }
        /// <summary>
        /// Gets a value indicating whether the process is canceled.
        /// </summary>
        bool IsCanceled { get; }
        /// <summary>
        /// Gets a value indicating whether generation is start.
        /// </summary>
        bool IsBusy { get; }

        /// <summary>
        /// Outter boder of region
        /// </summary>
        [TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
        List<PointD> Contour { get; set; }
        /// <summary>
        /// Openings in the region
        /// </summary>
        List<List<PointD>> Openings { get; }
        /// <summary>
        /// Mesh points
        /// </summary>
        [TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
        List<PointD> Points { get; }
        /// <summary>
        /// Mesh traingle indices
        /// </summary>
        [TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
        List<int> TraingleIndices { get; }
        /// <summary>
        /// Advancing fronts still open in the current run. In step-wise mode they show the state
        /// between steps.
        /// </summary>
        [TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
        List<INetGenFront> Fronts { get; }
        
        /// <summary>
        /// Clear all data
        /// </summary>
        void Clear();
        /// <summary>
        /// Take one step
        /// </summary>
        void Step();
        /// <summary>
        /// Start the process. It starts by the defaut step parameter
        /// </summary>
        void Start();
        /// <summary>
        /// Start the process. It stepWise = true, process wil the defaut step parameter and stop. Otherwise, the generation is done imediately with the defaut step parameter
        /// </summary>
        void Start(bool withStep);
        /// <summary>
        /// Cancel the process.
        /// </summary>
        void Cancel();
        /// <summary>
        /// Save generation parameters and outputs to a file for restoring.
        /// </summary>
        /// <param name="fileName">Name of the file</param>
        void Save(string fileName);
        /// <summary>
        /// Load generation parameters and outputs
        /// </summary>
        /// <param name="fileName">Name of the file</param>
        void Load(string fileName);
    }
}
