namespace HdbZ.Contracts
{
    /// <summary>
    /// Clamping plate of an HDB-Z element; callers read it as HdbZ.Project.ClampingPlate.
    /// </summary>
    public interface IClampingPlateGeometry
    {
    }
}
