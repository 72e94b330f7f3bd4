/*
 * Holds the slab data set for one design run: slab, load, norm and reinforcement settings, plus
 * lists of columns, loads, walls, openings, beams, materials and reinforcement regions. Scalar
 * values use plain get/set properties. Every list, the agent point and the line load number array
 * are created with the object and have no setter, so callers fill or change those same instances
 * in place. Clone makes an independent copy by running the whole object graph through binary
 * serialization, which is why the class is marked serializable.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.IO;
using SellaVia.Math;
using SOLRITO.AllPlan.Contracts;




namespace SOLRITO.AllPlan
{
    /// <summary>
    /// Clone needs this attribute, because BinaryFormatter rejects unmarked types. The same holds
    /// for every object reachable from the fields, including the list elements.
    /// </summary>
    [Serializable]
    class AllPlanModel : IAllPlanModel, ICloneable
    {
        private bool agentExists;
        private double slab_depth;
        private double maxPointLoad;
        private double maxLineLoad;
        private string norm;
        private double co;
        private double cu;
        private double slab_effectiveHeight;
        private string concrete;
        public enum ePosReinforcement { Top, Bottom }
        private ePosReinforcement posReinforcement;
        private double mue;
        private byte _case;
        private double rx;
        private double ry;
        private string border;
        private double load;

        /// <summary>
        /// Created once with the model and exposed without a setter, so callers change its
        /// coordinates rather than replace it.
        /// </summary>
        private PointD agentPoint = new PointD();
        private IList<PointD> slabPoints = new List<PointD>();
        private List<IXML_Column> columns = new List<IXML_Column>();
        /// <summary>
        /// Starts as a fresh XML_Mesh but, unlike the lists, can be replaced through the Mesh
        /// setter.
        /// </summary>
        private IXML_Mesh mesh = new XML_Mesh();

        private List<IXML_PointLoad> pointLoads = new List<IXML_PointLoad>();
        private List<IXML_LineLoad> lineLoads = new List<IXML_LineLoad>();
        private List<IXML_ReinforcementRegion> reinforcementRegions = new List<IXML_ReinforcementRegion>();

        private List<IXML_Material> material = new List<IXML_Material>();
        private List<IXML_Wall> walls = new List<IXML_Wall>();
        /// <summary>
        /// Starts as an empty string rather than null.
        /// </summary>
        private string version = string.Empty;
        private List<IXML_Opening> openings = new List<IXML_Opening>();
        private List<IXML_Beam> beams = new List<IXML_Beam>();


        /// <summary>
        /// A fixed two-element array. LineLoadNumber hands out this same array, so writes through
        /// the property change the model's own values.
        /// </summary>
        private int[] lineLoadNumber = new int[2];
        public AllPlanModel() { }
        public PointD AgentPoint { get { return agentPoint; } }
        public bool AgentExists { get { return agentExists; } set { agentExists = value; } }
        public IList<PointD> SlabPoints { get { return slabPoints; } }
        public double Slab_depth
        {
            get { return slab_depth; }
            set { slab_depth = value; }
        }

        public IList<IXML_Column> Columns { get { return columns; } }
        public IXML_Mesh Mesh { get { return mesh; } set { mesh = value; } }

        public IList<IXML_PointLoad> PointLoads { get { return pointLoads; } }

        public IList<IXML_LineLoad> LineLoads { get { return lineLoads; } }
        public double MaxPointLoad
        {
            get { return maxPointLoad; }
            set { maxPointLoad = value; }
        }
        public double MaxLineLoad
        {
            get { return maxLineLoad; }
            set { maxLineLoad = value; }
        }
        public string Norm
        {
            get { return norm; }
            set { norm = value; }
        }

        public IList<IXML_ReinforcementRegion> ReinforcementRegions { get { return reinforcementRegions; } }
        public double Co
        {
            get { return co; }
            set { co = value; }
        }
        public double Cu
        {
            get { return cu; }
            set { cu = value; }
        }
        public IList<IXML_Material> Material { get { return material; } }
        public string Concrete
        {
            get { return concrete; }
            set { concrete = value; }
        }
        public IList<IXML_Wall> Walls { get { return walls; } }

        public ePosReinforcement PosReinforcement
        {
            get { return posReinforcement; }
            set { posReinforcement = value; }
        }
        public double Mue
        {
            get { return mue; }
            set { mue = value; }
        }
        public byte Case
        {
            get { return _case; }
            set { _case = value; }
        }
        public double Rx
        {
            get { return rx; }
            set { rx = value; }
        }
        public double Ry
        {
            get { return ry; }
            set { ry = value; }
        }
        public string Border
        {
            get { return border; }
            set { border = value; }
        }
        public double Load
        {
            get { return load; }
            set { load = value; }
        }
        public double SlabEffectiveHeight
        {
            get { return slab_effectiveHeight; }
            set { slab_effectiveHeight = value; }
        }
        public string Version
        {
            get { return version; }
            set { version = value; }
        }
        public IList<IXML_Opening> Openings { get { return openings; } }
        public IList<IXML_Beam> Beams { get { return beams; } }
        public int[] LineLoadNumber { get { return lineLoadNumber; } }

        /// <summary>
        /// Serializes the model into memory, rewinds the stream so the formatter reads from the
        /// first byte, and deserializes a new graph. The copy shares no list or point instances
        /// with the original. A non-serializable object reachable from any field makes Serialize
        /// throw.
        /// </summary>
        public object Clone()
        {
            MemoryStream memStream = new MemoryStream();
            var binaryFormatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
            binaryFormatter.Serialize(memStream, this);
            memStream.Seek(0, SeekOrigin.Begin);
            var obj = binaryFormatter.Deserialize(memStream);
            memStream.Close();
            return obj;
        }

    }
}
