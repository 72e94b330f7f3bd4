Imports SellaVia.Measurement

''' <summary>
''' Each value property takes a measurement unit, so one stored quantity can be read or written in
''' whatever unit is passed.
''' </summary>
Public Interface ILatticeGrider

    ''' <summary>
    ''' Gets or sets the storage value of the type of lattice girder.
    ''' </summary>
    Property LatticeGriderType As ELatticeGriderType

    ''' <summary>
    ''' Gets or sets the storage value of the inclination angle of the diagonal bar.
    ''' </summary>
    Default Property Alfa(ByVal unit As MeasurementUnit(Of [Degree])) As Double

    ''' <summary>
    ''' Gets the storage value of the lower hypotenuse.
    ''' </summary>
    Property ds(ByVal unit As MeasurementUnit(Of [Linear])) As Double

    ''' <summary>
    ''' Gets the storage value of the distance between lower and upper plate.
    ''' </summary>
    Property b(ByVal unit As MeasurementUnit(Of [Linear])) As Double

    ''' <summary>
    ''' Gets the storage value of the upper hypotenuse.
    ''' </summary>
    Property r(ByVal unit As MeasurementUnit(Of [Linear])) As Double

    ''' <summary>
    ''' Gets the storage value of the yield strength of diagonal bar.
    ''' </summary>
    Property fyk(ByVal unit As MeasurementUnit(Of Distributedload)) As Double

	''' <summary>
	''' Gets the storage value of the design value of the tensile strength of the already anchored steel bars along each discrete rail.
    ''' according to the article 4.2.3.  
	''' </summary>
    Property vRdsy(ByVal unit As MeasurementUnit(Of Distributedload)) As Double

    ''' <summary>
    ''' Indicates that the lattice girder is calculated.
    ''' </summary>
    Property IsCalculated As Boolean

    ''' <summary>
    ''' Gets the storage value of the height of the latice girder.
    ''' </summary>
    Property Height(ByVal unit As MeasurementUnit(Of [Linear])) As Double

    ''' <summary>
    ''' An enum setting with no unit parameter, unlike the value properties above.
    ''' </summary>
    Property InputInclinationDiagonalBar As EInputInclinationDiagonalBar

End Interface
