/*
 * Bundles a generator's region, mesh output, fronts and step settings so they can be held and
 * copied as one object. The parameterless constructor starts all five lists empty, while the list
 * constructors keep the very list objects passed in. Clone builds new outer lists, but the opening
 * lists and front objects inside them are shared with the source.
 */
using System.Collections.Generic;
using System;
using SellaVia.Math;

namespace SellaVia.NetGen
{
    class NetGeneratorData : ICloneable
    {
        public NetGeneratorData()
        {
            Contour = new List<PointD>();
            Openings = new List<List<PointD>>();
            Points = new List<PointD>();
            Indices = new List<int>();
            Fronts = new List<INetGenFront>();
        }

        /// <summary>
        /// :this() first creates empty lists, which the arguments then replace, so a null argument
        /// leaves that property null.
        /// </summary>
        public NetGeneratorData(List<PointD> contour, List<List<PointD>> openings, List<PointD> points, List<int> indices, List<INetGenFront> fronts):this()
        {
            Contour = contour;
            Openings = openings;
            Points = points;
            Indices = indices;
            Fronts = fronts;
        }

        public NetGeneratorData(List<PointD> contour, List<List<PointD>> openings, List<PointD> points, List<int> indices, List<INetGenFront> fronts, double stepDistance, int stepIncrement, double nue, bool withStep):
            this(contour, openings, points, indices, fronts)
        {
            StepDistance = stepDistance;
            StepIncrement = stepIncrement;
            Nue = nue;
            WithStep = withStep;
        }

        public List<PointD> Contour { get; set; }
        public List<List<PointD>> Openings { get; private set; }
        public List<PointD> Points { get; private set; }
        public List<int> Indices { get; private set; }
        public List<INetGenFront> Fronts { get; set; }

        public double StepDistance { get; set; }
        public int StepIncrement { get; set; }
        public bool WithStep { get; set; }
        public double Nue { get; set; }
        public long Time { get; set; }
        public bool ShouldClear { get; set; }

        object ICloneable.Clone()
        {
            return this.Clone();
        }

        public NetGeneratorData Clone()
        {
            var _contour = new List<PointD>(Contour);
            // Only the outer list is new; each inner opening list is the same object as in the
            // source.
            var _openings = new List<List<PointD>>(Openings);
            var _points = new List<PointD>(Points);
            var _indices = new List<int>(Indices);
            var _fronts = new List<INetGenFront>(Fronts);
            var _stepDistance = StepDistance;
            var _stepIncrement = StepIncrement;
            var _nue = Nue;
            var _withStep = WithStep;
            // Time and ShouldClear are not passed on, so the copy gets 0 and false.
            return new NetGeneratorData(_contour, _openings, _points, _indices, _fronts, _stepDistance, _stepIncrement, _nue, _withStep);
        }
    }
}
