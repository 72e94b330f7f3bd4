/*
 * Request objects identified by a string ID. ActionRequest carries only the ID. The two generic
 * requests also carry an Answer that starts as the given default and can be overwritten through
 * its setter, plus a parameter dictionary with object or double values, filled from optional
 * key/value pairs at construction.
 */
using SOLRITO.Contracts;
using System.Collections.Generic;

namespace SOLRITO.AllPlan
{
    class ActionRequest : IRequest
    {
        private string _ID;

        public ActionRequest(string id)
        {
            _ID = id;
        }

        public string ID
        {
            get { return _ID; }
        }
    }

    class ObjectParameterRequest<T> : IObjectParameterRequest<T>
    {
        private string _ID;
        private T _Answer;
        private Dictionary<string, object> _Params = new Dictionary<string, object>();

        public ObjectParameterRequest(string id, T defaultAnswer)
        {
            _ID = id;
            _Answer = defaultAnswer;
        }

        public ObjectParameterRequest(string id, T defaultAnswer, params KeyValuePair<string, object>[] param) : this(id, defaultAnswer)
        {
            // Pairs are added in array order; Dictionary.Add throws ArgumentException on a
            // repeated key, and passing no pairs leaves the dictionary empty.
            for (int i = 0; i <= param.GetUpperBound(0); i++) 
	            _Params.Add(param[i].Key, param[i].Value);
        }

        /// <summary>
        /// The live dictionary is returned, so callers can add or change parameters after
        /// construction.
        /// </summary>
        public Dictionary<string, object> Params
        {
            get { return _Params; }
        }

        public string ID
        {
            get { return _ID; }
        }

        public T Answer
        {
            get { return _Answer; }
            set { _Answer = value; }
        }
    }

    class ParameterRequest<T> : IParameterRequest<T>
    {
        private string _ID;
        private T _Answer;
        private Dictionary<string, double> _Params = new Dictionary<string, double>();

        public ParameterRequest(string id, T defaultAnswer)
        {
            _ID = id;
            _Answer = defaultAnswer;
        }

        public ParameterRequest(string id, T defaultAnswer, params KeyValuePair<string, double>[] param)
            : this(id, defaultAnswer)
        {
            // Filled the same way as in ObjectParameterRequest, with double values.
            for (int i = 0; i <= param.GetUpperBound(0); i++)
                _Params.Add(param[i].Key, param[i].Value);
        }

        public Dictionary<string, double> Params
        {
            get { return _Params; }
        }

        public string ID
        {
            get { return _ID; }
        }

        public T Answer
        {
            get { return _Answer; }
            set { _Answer = value; }
        }
    }
}
