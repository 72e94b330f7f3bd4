/*
 * Exposes a pair of values of one type, a front and a rear.
 */
namespace Pririra.Graphic3D.Cache
{
    public interface IFrontRearProvider<T>
    {
        T Front { get; }
        T Rear { get; }
    }
}
