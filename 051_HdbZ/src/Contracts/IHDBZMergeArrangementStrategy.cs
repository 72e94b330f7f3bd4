/*
 * A strategy that merges two arrangements into one, using a dm value.
 */
namespace HdbZ.Contracts
{
    public interface IHDBZMergeArrangementStrategy
    {
        IHDBZArrangement CreateArrangement(IHDBZArrangement arrangement1, IHDBZArrangement arrangement2, double dm);
    }
}
