namespace HdbZ.Contracts
{
    /// <summary>
    /// T-piece of an HDB-Z element; callers read it as HdbZ.Project.Tpiece.
    /// </summary>
    public interface ITpieceGeometry
    {
    }
}
