/*
 * One selectable option. ID and Enabled are fixed at construction, while the parameter dictionary
 * stays mutable through Params.
 */
using SOLRITO.Contracts;
using System.Collections.Generic;

namespace HdbZ.Contracts.Request
{
    public class RequestOption : IRequestOption
    {

        private bool _Enabled;
        private string _ID;

        public RequestOption(string id, bool enabled) {
            _ID = id;
            _Enabled = enabled;
        }

        public RequestOption(string id, bool enabled, params KeyValuePair<string, double>[] param) : this(id, enabled)
        {
            // Pairs are added in order, and a duplicate key throws ArgumentException.
            for (int a = 0; a <= param.GetUpperBound(0); a++)
            { 
             _Params.Add(param[a].Key, param[a].Value);
            }
        }

        public bool Enabled => _Enabled;
        public string ID => _ID;



        public Dictionary<string, double> Params => _Params;
        Dictionary<string, double> _Params = new Dictionary<string, double>();
    }
}
