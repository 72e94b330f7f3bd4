/*
 * Hands out generators: one shared NetGen, a fresh NetGen, or a NetGenerator given a DoEvents
 * callback.
 */
namespace SellaVia.NetGen
{
    public class NetGenFactory
    {
        /// <summary>
        /// Created once for the class; every GetNetGen call returns this same object and its state.
        /// </summary>
        private static NetGen netGen = new NetGen();
        public static INetGen GetNetGen()
        {
            return netGen;
        }

        public static INetGen GetNewNetGen()
        {
            return new NetGen();
        }

        public static INetGen GetNewNetGen(System.Action doEvents)
        {
            return new NetGenerator() { DoEvents = doEvents };
        }
    }
}
