namespace ASFrame.IO
{
    /// <summary>
    /// The document behind a load/save service: it reads and writes the service's FileName.
    /// </summary>
    public interface ILoadSaveDocument
    {
        bool DataChanged();

        bool LoadFile();

        bool SaveFile();
    }
}
