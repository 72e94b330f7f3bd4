/*
 * Pairs a NetGeneratorData result with an error flag. The single-argument constructor leaves
 * HasErrors false, and outside code can only read both properties.
 */
namespace SellaVia.NetGen
{
    class RunWorkerCompletedResult
    {
        public RunWorkerCompletedResult(NetGeneratorData data)
        {
            this.Data = data;
        }

        public RunWorkerCompletedResult(NetGeneratorData data, bool hasErrors):this(data)
        {
            this.HasErrors = hasErrors;
        }

        public NetGeneratorData Data { get; private set; }
        public bool HasErrors { get; private set; }
    }
}
