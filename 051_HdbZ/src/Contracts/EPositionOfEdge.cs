/*
 * Edge positions as bit flags, so Left | Top gives 5.
 */
using System;

namespace HdbZ.Contracts
{
    [Flags]
    public enum EPositionOfEdge
    {
        None = 0,
        Left = 1,
        Right = 2,
        Top = 4,
        Bottom = 8,        
    }
}
