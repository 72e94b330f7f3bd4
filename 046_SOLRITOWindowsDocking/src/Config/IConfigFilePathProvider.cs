namespace SOLRITO.Windows.Docking.Config
{
    /// <summary>
    /// The file a docking layout is saved to and loaded from.
    /// </summary>
    public interface IConfigFilePathProvider
    {
        string ConfigFilePath { get; }
    }
}
