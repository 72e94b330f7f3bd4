/*
 * A typed request with a fixed ID, an Answer of type T that starts at the given default, and a
 * dictionary of named double parameters.
 */
using SOLRITO.Contracts;
using System.Collections.Generic;

namespace HdbZ.Contracts.Request
{
    public class ParameterRequest<T> : IParameterRequest<T>
    {

        private string _ID;

        private T _Answer;

        public ParameterRequest(string id, T defaultAnswer)
        {
            _ID = id;
            _Answer = defaultAnswer;       
        }

        public ParameterRequest(string id, T defaultAnswer, params KeyValuePair<string, double>[] param) : this(id, defaultAnswer) {
            // A repeated key makes Add throw ArgumentException. When no pairs are passed,
            // GetUpperBound(0) is -1 and the loop adds nothing.
            for (int a = 0; a <= param.GetUpperBound(0); a++)
            { 
             _Params.Add(param[a].Key, param[a].Value);
            }
        }


        public Dictionary<string, double> Params => _Params;
        /// <summary>
        /// Field initializers run before the constructor bodies, so _Params already exists when the
        /// loop fills it.
        /// </summary>
        Dictionary<string, double> _Params = new Dictionary<string, double>();

        public string ID => _ID;


        public T Answer {
            get => _Answer;
            set => _Answer = value;
        }

    }
}
