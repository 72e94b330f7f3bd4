/*
 * Returns every declared value of the given enum type as a non-generic enumerable; GetEnumValues
 * throws for non-enum types.
 */
using System;
using System.Collections.Generic;
using SOLRITO.ViewModel;

namespace SOLRITO.Windows
{
    class EnumToEnumerableParser
    {
        public EnumToEnumerableParser()
        {
        }

        public System.Collections.IEnumerable GetEnumValues(System.Type type)
        {
            return type.GetEnumValues(); 
        }

    }
}
