using System.Collections.Generic;

namespace SOLRITO.AllPlan.Contracts
{
    /// <summary>
    /// An optional user interface for the Allplan exchange, named in the program's settings; it
    /// is given its name with the starting parameters, then the service and each loaded model.
    /// </summary>
    public interface IAllplanUiProvider
    {
        void Initialize(string name, List<KeyValuePair<string, object>> parameters);
        void Initialize(KeyValuePair<string, object> parameter);
    }
}
