namespace SOLRITO.Extended
{
    /// <summary>
    /// Typed copy; Option.SetDefault uses it so that editing the value leaves the default as it was.
    /// </summary>
    public interface ICloneable<T>
    {
        T Clone();
    }
}
