/*
 * A request with a fixed ID and a list of options. Answer starts as the given default and can be
 * replaced.
 */
using SOLRITO.Contracts;
using System.Collections.Generic;

namespace HdbZ.Contracts.Request
{
    public class OptionsRequest : IOptionsRequest
    {

        private string _ID;

        private IRequestOption _Answer;

        public OptionsRequest(string id, IRequestOption defaultAnswer) {
            _ID = id;
            _Answer = defaultAnswer;   
        }


        public List<IRequestOption> Options => _Options;
        /// <summary>
        /// The list starts empty and no constructor fills it, so callers add options through the
        /// list that Options returns.
        /// </summary>
        List<IRequestOption> _Options = new List<IRequestOption>();


        public string ID => _ID;


        public IRequestOption Answer {
            get => _Answer;
            set => _Answer = value;
        }
    }
}
