' Three bond proof variants, differing in lattice girder and HDB use.
Option Explicit On
Option Infer Off
Public Enum EBondProofTypes
    LatticeGridersOnly
    HdbOptionalLatticeGriders
    HdbWithoutLatticeGriders
End Enum
