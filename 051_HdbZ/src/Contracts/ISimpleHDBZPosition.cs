using SellaVia.Math;

namespace HdbZ.Contracts
{
    /// <summary>
    /// What a saved HDB-Z position keeps: element name, insert point, direction and ring.
    /// </summary>
    public interface ISimpleHDBZPosition
    {
        string ElementName { get; }

        Vector2D InsertPoint { get; }

        UnitVector2D Direction { get; }

        int RingNumber { get; set; }
    }
}
