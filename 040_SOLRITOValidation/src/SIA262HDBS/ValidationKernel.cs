using System;
using System.Collections.Generic;
using SOLRITO.Contracts;

namespace SOLRITO.Validation.SIA262HDBS
{
    /// <summary>
    /// Kernel of HDB-S positions: the checks of the default kernel and those of the anchors. No
    /// anchor rule applies under this code; the anchor messages are always removed, and the
    /// kernels of other codes override them.
    /// </summary>
    internal class ValidationKernel : Default.ValidationKernel
    {
        public ValidationKernel(IApplicationService applicationService)
            : base(applicationService)
        {
        }

        protected override IEnumerable<Action> getAllCheckings()
        {
            var list = new List<Action>(base.getAllCheckings());
            list.Add(setMessageAnchorDA);
            list.Add(setMessageAnchorSx);
            list.Add(setMessageAnchorSy);
            return list;
        }

        protected virtual void setMessageAnchorDA()
        {
            Remove(EValidationMessageID.ERR_AnchorDiameter);
        }

        protected virtual bool checkAnchorDa(out double h, out double maxDa)
        {
            h = double.NaN;
            maxDa = double.NaN;
            return true;
        }

        protected virtual void setMessageAnchorSx()
        {
            Remove(EValidationMessageID.ERR_AnchorDistance_A1);
        }

        protected virtual void setMessageAnchorSy()
        {
            Remove(EValidationMessageID.ERR_AnchorDistance_B);
        }
    }
}
