/*
 * Hands back the reinforcement grid results that the given service already holds; no geometry is
 * built here.
 */
using SOLRITO.Contracts;

namespace SOLRITO.Geometry
{
    internal class ReinforcementGrid3DStrategy
    {
        public ReinforcementGrid3DStrategy()
        {

        }

        public IReinforcementGridResults Create(IReinforcementGridService reinforcementGridService)
        {
            return reinforcementGridService.ReinforcementGridResults;
        }
    }
}
