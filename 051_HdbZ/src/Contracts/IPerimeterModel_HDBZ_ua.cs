/*
 * A perimeter model extended with element positions, a distance to Uout and its base model.
 */
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using System.Collections.Generic;

namespace HdbZ.Contracts
{
    public interface IPerimeterModel_HDBZ_ua: IPerimeterModel
    {
        List<IHDBZPosition> hDBZPositions { get; }

        double DistanceToUout { get; }

        IPerimeterModel BaseModel { get; }
    }
}
