/*
 * Adds a third value, Top, to the front and rear pair.
 */
namespace Pririra.Graphic3D.Cache
{
    public interface IFrontRearTopProvider<T> : IFrontRearProvider<T>
    {
        T Top { get; }
    }
}
