/*
 * Supplies the steel shear head service through the IServiceFactory contract, returning a new
 * SteelShearHeadService on each call.
 */
using SOLRITO.Contracts;
using SellaVia.Common;
using IService = SellaVia.Common.IService;
using SellaVia.Measurement;

namespace SOLRITO.SteelShearHead
{
    public class SteelShearHeadServiceFactory : IServiceFactory
    {
        #region IServiceFactory Members

        public IService CreateService()
        {
            return new SteelShearHeadService();
        }

        #endregion
    }
}
