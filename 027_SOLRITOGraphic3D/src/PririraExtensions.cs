/*
 * Extracts the static ETA results from a position's calculation results, returning null when the
 * product or result type does not match; null arguments throw.
 */
using System;
using Pririra.Contracts;
using SOLRITO.Contracts;
using SOLRITO.Project;

namespace SOLRITO.Graphic3D
{
  internal static class PririraExtensions
  {
    public static IETAResults GetPririraEtaResults(this HDBPosition position)
    {
      if (position == null)
        throw new ArgumentNullException(nameof (position));
      // Only the eXtraMurEta product yields results; any other product returns null even if
      // results exist.
      if (Equals((object) position.Common.Product, (object) EProduct.eXtraMurEta))
      {
        ICalculationResult results = position.Results as ICalculationResult;
        if (results != null)
          return results.GetPririraEtaResults();
      }
      return (IETAResults) null;
    }

    public static IETAResults GetPririraEtaResults(this ICalculationResult results)
    {
      if (results == null)
        throw new ArgumentNullException(nameof (results));
      if (typeof (IETAResults).IsAssignableFrom(results.GetType()))
        return (IETAResults) results;
      // Results that are IETAResults are returned as they are, IETADResults give their static
      // part, and any other type gives null.
      return typeof (IETADResults).IsAssignableFrom(results.GetType()) ? ((IETADResults) results).StaticResults : (IETAResults) null;
    }
  }
}
