/*
 * Hands out arrangement strategies through static methods, and each call builds a new strategy
 * instance, so no factory object is needed.
 */
using HdbZ.Contracts;

namespace HdbZ.Arrangement
{
    public class HDBZArrangementStrategyFactory
    {
        public HDBZArrangementStrategyFactory()
        {
        }

        public static IHDBZArrangementStrategy GetHDBZArrangementStrategy()
        {
            return new HDBZArrangementStrategy();
        }
        public static IHDBZArrangementStrategy GetHDBZArrangementWithGivenArrangementStrategy()
        {
            return new HDBZArrangementWithGivenArrangementStrategy();
        }
        public static IHDBZMergeArrangementStrategy GetHDBZMergeArrangementStrategy()
        {
            return new HDBZMergeArrangementStrategy();
        }
    }
}
