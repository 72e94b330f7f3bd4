/*
 * A strategy that builds an arrangement from an IArrangementModel.
 */
namespace HdbZ.Contracts
{
    public interface IHDBZArrangementStrategy
    {
        IHDBZArrangement GetArrangement(IArrangementModel model);
    }
}
