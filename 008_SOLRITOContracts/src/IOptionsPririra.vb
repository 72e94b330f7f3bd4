''' <summary>
''' Pririra options: four Double settings for distances and lattice girder lengths, and two Booleans
''' permitting HDB selection with prefabricated slabs and grading of girders.
''' </summary>
Public Interface IOptionsPririra
    Inherits IOption

    ReadOnly Property DistanceBesideColumn As IOption(Of Double)
    ReadOnly Property DistanceToFaceOfColumn As IOption(Of Double)
    ReadOnly Property MaxLatticeGirderLength As IOption(Of Double)
    ''' <summary>
    ''' MaxSelectableLatticeGirderLength is a separate option from MaxLatticeGirderLength; nothing
    ''' here ties the two together.
    ''' </summary>
    ReadOnly Property MaxSelectableLatticeGirderLength As IOption(Of Double)
    ReadOnly Property IfPrefabricatedSlabIsToSelectHDBAllowed As IOption(Of Boolean)
    ReadOnly Property IsGradingOfGirdersAllowed As IOption(Of Boolean)

End Interface
