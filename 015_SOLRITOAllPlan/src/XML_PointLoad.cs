/*
 * Collects the load values at one point in three parallel lists, each value paired with a load
 * case number and a type string. Max, Min and AbsMax are recomputed on every AddLoad.
 */
using SellaVia.Math;
using System;
using System.Collections.Generic;

namespace SOLRITO.AllPlan
{
    [Serializable]
    internal class XML_PointLoad : Contracts.IXML_PointLoad
    {
        private PointD _point = new PointD();
        private List<double> _loads = new List<double>();
        private List<string> _types = new List<string>();
        private List<string> _loadCaseNumbers = new List<string>();
        private double _absMax;
        private double _maxMax;
        private double _minMin;
        public PointD Point => _point;

        public double Max => _maxMax;

        public double Min => _minMin;
        public double AbsMax => _absMax;

        public List<double> Loads => _loads;
        public List<string> Types => _types;
        public List<string> LoadCaseNumbers => _loadCaseNumbers;

        public void AddLoad(double load, string loadCaseNr, string type)
        {
            _loads.Add(load);
            _loadCaseNumbers.Add(loadCaseNr);
            _types.Add(type);
            GetExtrem();
        }

        /// <summary>
        /// Seeds both extremes from the first e_MAXMAX or e_MINMIN entry. It then raises Max over
        /// e_MAXMAX entries and lowers Min over e_MINMIN entries; other types are ignored. Example:
        /// 5 as e_MAXMAX, -3 as e_MINMIN and 8 as e_MAXMAX give Max 8, Min -3 and AbsMax 8. With
        /// only e_MAXMAX entries, Min stays at the first one.
        /// </summary>
        private void GetExtrem()
        {
            for (int i = 0; i < _loads.Count; i++)
            {
                string index = _types[i];
                if (index == "e_MAXMAX" || index == "e_MINMIN")
                {
                    _maxMax = _loads[i];
                    _minMin = _loads[i];
                    // Setting i to Count ends the seed loop after the first match.
                    i = _loads.Count;
                }
            }
            for (int i = 0; i < _loads.Count; i++)
            {
                string index = _types[i];
                if (index == "e_MAXMAX")
                {
                    if (_maxMax < _loads[i])
                    {
                        _maxMax = _loads[i];
                    }
                    continue;
                }

                if (index == "e_MINMIN")
                {
                    if (_minMin > _loads[i])
                    {
                        _minMin = _loads[i];
                    }
                    continue;
                }
            }
            _absMax = Math.Max(Math.Abs(_maxMax), Math.Abs(_minMin));
        }
    }
}
