using SOLRITO.Contracts;

namespace SOLRITO.Validation.SIA2622013
{
    /// <summary>
    /// Kernel of SIA 262:2013: the SIA 262 kernel, whose checks already tell the 2013 codes apart.
    /// </summary>
    internal class ValidationKernel : SIA262.ValidationKernel
    {
        public ValidationKernel(IApplicationService applicationService)
            : base(applicationService)
        {
        }
    }
}
