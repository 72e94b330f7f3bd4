using SellaVia.Math;

namespace HdbZ.Contracts
{
    /// <summary>
    /// What a saved HDB-Z position keeps: element name, insert point, direction and ring. Placed
    /// elements and gap markers of a ring are sorted together by ring and angle (048's distance
    /// measurement), so each of them compares with the other.
    /// </summary>
    public interface ISimpleHDBZPosition : System.IComparable<ISimpleHDBZPosition>
    {
        string ElementName { get; }

        Vector2D InsertPoint { get; }

        UnitVector2D Direction { get; }

        int RingNumber { get; set; }
    }
}
