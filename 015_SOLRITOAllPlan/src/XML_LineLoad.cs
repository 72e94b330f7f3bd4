/*
 * Reduces the point loads along a line to line loads at one of its ends, over an effective width
 * b_eff. LoadCalculation runs the maximum pass and then the minimum pass for the end matching
 * refPoint. For each of three measures (peak, average and triangle), it then keeps whichever of
 * the two results has the larger magnitude. Each pass walks the point loads from that end inward
 * until one lies farther than b_eff, so the list must be non-empty and ordered from StartPoint to
 * EndPoint. Every result is scaled by b_eff / 1000000.
 */
using SellaVia.Math;
using System;
using System.Collections.Generic;

namespace SOLRITO.AllPlan
{
    [Serializable]
    internal class XML_LineLoad : Contracts.IXML_LineLoad
    {
        private PointD _startPoint = new PointD();
        private PointD _endPoint = new PointD();
        /// <summary>
        /// Ordered from start to end. The inward scans stop at the first load beyond b_eff, so a
        /// list out of order cuts them short.
        /// </summary>
        private List<Contracts.IXML_PointLoad> _pointLoads = new List<Contracts.IXML_PointLoad>();
        /// <summary>
        /// Results of the last LoadCalculation. The _max fields come from the point loads' Max
        /// values and the _min fields from their Min values; each name's suffix gives the measure.
        /// </summary>
        private double _absValue_Max;
        private double _absValue_Averange;
        private double _absValue_Triangle;
        private double _maxValue_Max;
        private double _maxValue_Averange;
        private double _maxValue_Triangle;
        private double _minValue_Max;
        private double _minValue_Averange;
        private double _minValue_Triangle;
        public PointD StartPoint { get => _startPoint; }
        public PointD EndPoint { get => _endPoint; }

        public List<Contracts.IXML_PointLoad> PointLoads { get => _pointLoads; }
        public double MaxValue_Averange { get => _maxValue_Averange; }
        public double MinValue_Averange { get => _minValue_Averange; }

        public double AbsValue_Max => _absValue_Max;
        public double AbsValue_Averange => _absValue_Averange;
        public double AbsValue_Triangle => _absValue_Triangle;

        public void LoadCalculation(PointD refPoint, double b_eff)
        {
            this.LoadCalculation_Max(refPoint, b_eff);
            this.LoadCalculation_Min(refPoint, b_eff);

            // Signs are dropped. Example: a maximum peak of 12 and a minimum peak of -20 give
            // AbsValue_Max 20.
            _absValue_Max = Math.Max(Math.Abs(_maxValue_Max), Math.Abs(_minValue_Max));
            _absValue_Averange = Math.Max(Math.Abs(_maxValue_Averange), Math.Abs(_minValue_Averange));
            _absValue_Triangle = Math.Max(Math.Abs(_maxValue_Triangle), Math.Abs(_minValue_Triangle));
        }

        public void LoadCalculation_Max(PointD refPoint, double b_eff)
        {
            // Any refPoint that does not equal _startPoint by PointD.Equals is treated as the end
            // point, and the scan then runs backwards from the last load.
            bool first = refPoint.Equals(_startPoint);
            double sum = 0;
            if (first)
            {
                // Peak: starts from the load at the chosen end and keeps, with its sign, the value
                // of largest magnitude among loads within b_eff of that end.
                _maxValue_Max = _pointLoads[0].Max;
                for (int i = 1; i < _pointLoads.Count; i++)
                {
                    if (Geo.Distance(_pointLoads[i].Point, _startPoint) <= b_eff)
                    {
                        if (Math.Abs(_pointLoads[i].Max) > Math.Abs(_maxValue_Max))
                        {
                            _maxValue_Max = _pointLoads[i].Max;
                        }
                    }
                    else
                    {
                        break;
                    }
                }
            }
            else
            {
                _maxValue_Max = _pointLoads[_pointLoads.Count - 1].Max;
                for (int i = _pointLoads.Count - 2; i > -1; i--)
                {
                    if (Geo.Distance(_pointLoads[i].Point, _endPoint) <= b_eff)
                    {
                        if (Math.Abs(_pointLoads[i].Max) > Math.Abs(_maxValue_Max))
                        {
                            _maxValue_Max = _pointLoads[i].Max;
                        }
                    }
                    else
                    {
                        break;
                    }
                }
            }
            // Example: a peak of 50 with b_eff 2000 gives 50 * 2000 / 1000000 = 0.1.
            _maxValue_Max = _maxValue_Max * b_eff / 1000000; //kN/m 

            // When every point lies within b_eff (a line shorter than b_eff), the last point scanned
            // takes the place of the point outside, and the value at b_eff is its value.
            int count = 0;
            int index = -1;
            if (first)
            {
                // Average: count includes the first load beyond b_eff, but sum leaves it out and
                // past stands in for it. Example: loads 10, 20, 30, 40 at distances 0, 100, 200,
                // 300 with b_eff 250 stop at index 3 with count 4 and sum 60. past is then taken
                // at 250 between 30 and 40, and the average is (60 + past) / 4 before scaling.
                for (int i = 0; i < _pointLoads.Count; i++)
                {
                    count++;
                    if (Geo.Distance(_pointLoads[i].Point, _startPoint) > b_eff || i == _pointLoads.Count - 1)
                    {
                        index = i;
                        break;
                    }
                    sum += _pointLoads[i].Max;
                }
            // Value interpolated at distance b_eff between the last point inside and the first
            // point outside; when the first point already lies outside, it is its value.
            double past = Geo.Interpolation(Geo.Distance(_pointLoads[Math.Max(index - 1, 0)].Point, _startPoint), _pointLoads[Math.Max(index - 1, 0)].Max, Geo.Distance(_pointLoads[index].Point, _startPoint), _pointLoads[index].Max, Math.Min(b_eff, Geo.Distance(_pointLoads[index].Point, _startPoint)));
            _maxValue_Averange = ((sum + past) / count) * b_eff / 1000000; //kN/m 
            // Triangle: the mean of the end load's value and past. Loads between them do not
            // enter.
            _maxValue_Triangle = ((_pointLoads[0].Max + past) / 2) * b_eff / 1000000; //kN/m 
        }
            else
            {
                // Mirror of the forward scan, running from the last load back to the first. index
                // stops at 0 when every load lies within b_eff of the end.
                for (int i = _pointLoads.Count - 1; i > -1; i--)
                {
                    count++;
                    if (Geo.Distance(_pointLoads[i].Point, _endPoint) > b_eff || i == 0)
                    {
                        index = i;
                        break;
                    }
                    sum += _pointLoads[i].Max;
                }
            // The inside neighbour is index + 1, capped at the last load.
            double past = Geo.Interpolation(Geo.Distance(_pointLoads[Math.Min(index + 1, _pointLoads.Count - 1)].Point, _endPoint), _pointLoads[Math.Min(index + 1, _pointLoads.Count - 1)].Max, Geo.Distance(_pointLoads[index].Point, _endPoint), _pointLoads[index].Max, Math.Min(b_eff, Geo.Distance(_pointLoads[index].Point, _endPoint)));
            _maxValue_Averange = ((sum + past) / count) * b_eff / 1000000; //kN/m 
            _maxValue_Triangle = ((_pointLoads[_pointLoads.Count - 1].Max + past) / 2) * b_eff / 1000000; //kN/m 
            }
        }

        /// <summary>
        /// Repeats LoadCalculation_Max step by step on each point load's Min instead of its Max,
        /// filling the _min fields.
        /// </summary>
        public void LoadCalculation_Min(PointD refPoint, double b_eff)
        {
            bool first = refPoint.Equals(_startPoint);
            double sum = 0;
            if (first)
            {
                // Magnitude decides, so a Min of -30 wins over one of 20.
                _minValue_Max = _pointLoads[0].Min;
                for (int i = 1; i < _pointLoads.Count; i++)
                {
                    if (Geo.Distance(_pointLoads[i].Point, _startPoint) <= b_eff)
                    {
                        if (Math.Abs(_pointLoads[i].Min) > Math.Abs(_minValue_Max))
                        {
                            _minValue_Max = _pointLoads[i].Min;
                        }
                    }
                    else
                    {
                        break;
                    }
                }
            }
            else
            {
                _minValue_Max = _pointLoads[_pointLoads.Count - 1].Min;
                for (int i = _pointLoads.Count - 2; i > -1; i--)
                {
                    if (Geo.Distance(_pointLoads[i].Point, _endPoint) <= b_eff)
                    {
                        if (Math.Abs(_pointLoads[i].Min) > Math.Abs(_minValue_Max))
                        {
                            _minValue_Max = _pointLoads[i].Min;
                        }
                    }
                    else
                    {
                        break;
                    }
                }
            }
            _minValue_Max = _minValue_Max * b_eff / 1000000; //kN/m 

            int count = 0;
            int index = -1;
            if (first)
            {
                for (int i = 0; i < _pointLoads.Count; i++)
                {
                    count++;
                    if (Geo.Distance(_pointLoads[i].Point, _startPoint) > b_eff || i == _pointLoads.Count - 1)
                    {
                        index = i;
                        break;
                    }
                    sum += _pointLoads[i].Min;
                }
                double past = Geo.Interpolation(Geo.Distance(_pointLoads[Math.Max(index - 1, 0)].Point, _startPoint), _pointLoads[Math.Max(index - 1, 0)].Min, Geo.Distance(_pointLoads[index].Point, _startPoint), _pointLoads[index].Min, Math.Min(b_eff, Geo.Distance(_pointLoads[index].Point, _startPoint)));
                _minValue_Averange = ((sum + past) / count) * b_eff / 1000000; //kN/m 
                _minValue_Triangle = ((_pointLoads[0].Min + past) / 2) * b_eff / 1000000; //kN/m 
            }
            else
            {
                for (int i = _pointLoads.Count - 1; i > -1; i--)
                {
                    count++;
                    if (Geo.Distance(_pointLoads[i].Point, _endPoint) > b_eff || i == 0)
                    {
                        index = i;
                        break;
                    }
                    sum += _pointLoads[i].Min;
                }
                double past = Geo.Interpolation(Geo.Distance(_pointLoads[Math.Min(index + 1, _pointLoads.Count - 1)].Point, _endPoint), _pointLoads[Math.Min(index + 1, _pointLoads.Count - 1)].Min, Geo.Distance(_pointLoads[index].Point, _endPoint), _pointLoads[index].Min, Math.Min(b_eff, Geo.Distance(_pointLoads[index].Point, _endPoint)));
                _minValue_Averange = ((sum + past) / count) * b_eff / 1000000; //kN/m 
                _minValue_Triangle = ((_pointLoads[_pointLoads.Count - 1].Min + past) / 2) * b_eff / 1000000; //kN/m 
            }
        }
    }
}
