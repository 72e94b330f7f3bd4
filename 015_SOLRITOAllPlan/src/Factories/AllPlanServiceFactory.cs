/*
 * Gives the service framework a new AllPlanService on every CreateService call, with no caching.
 */
using SOLRITO.AllPlan.Services;
using SellaVia.Common;

namespace SOLRITO.AllPlan.Factories
{
    public  class AllPlanServiceFactory : IServiceFactory
    {
        #region IServiceFactory Members

        public IService CreateService()
        {
            return new AllPlanService();
        }

        #endregion

    }
}
