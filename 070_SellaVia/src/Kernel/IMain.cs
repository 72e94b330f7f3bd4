namespace SellaVia.Kernel
{
    /// <summary>A program's start object: the startup code creates it and calls Main.</summary>
    public interface IMain
    {
        void Main(string[] args);
    }
}
