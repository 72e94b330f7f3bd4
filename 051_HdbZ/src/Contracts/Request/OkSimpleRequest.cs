/*
 * A request identified by a fixed ID, whose Answer holds an OkRequest that stays at its default
 * value until a caller sets it.
 */
using SOLRITO.Contracts;

namespace HdbZ.Contracts.Request
{
    public class OkSimpleRequest : SOLRITO.Contracts.IRequest<OkRequest>{

        private OkRequest _OkRequest;
        private string _ID;

        public OkSimpleRequest(string id)
        {
            _ID = id;
        }
        public string ID => _ID;


        public OkRequest Answer {
            get => _OkRequest;
            set => _OkRequest = value;
        }

    }
}
