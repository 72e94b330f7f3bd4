/*
 * A refreshable view that holds a settable design-code calculation and an Assignment operation.
 */
using SOLRITO.Contracts;
using HdbZ.Contracts;

namespace HdbZ.Calculation.Contracts
{
    public interface IInputAssignment : IRefresh, SellaVia.Common.IView
    {
        IDesignCodeCalculation DesignCodeCalculation { set; get;}

        void Assignment();
    }
}
