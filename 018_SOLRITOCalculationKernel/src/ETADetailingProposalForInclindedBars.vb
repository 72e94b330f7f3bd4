' Holds a detailing proposal for inclined bars as a serializable record. Callers fill the public
' read-write properties, and code that holds the IETADetailingProposalForInclindedBars interface
' sees the same values through read-only members.
Imports SOLRITO.Contracts.Calculation

<Serializable>
Public Class ETADetailingProposalForInclindedBars : Implements IETADetailingProposalForInclindedBars

  Public Property Asw_bu_bars_prov As Double

  Public Property nsw_bu_total As Integer

  Public Property Diameter As Integer

  Public Property nsw_bu_X As Integer

  Public Property nsw_bu_Y As Integer

  Public Property min_D As Double

  ''' <summary>
  ''' Each interface member is implemented privately and returns its public property. The interface
  ''' therefore exposes the values without setters, while the class itself stays writable.
  ''' </summary>
  Private ReadOnly Property IETADetailingProposalForInclindedBars_Asw_bu_bars_prov As Double Implements IETADetailingProposalForInclindedBars.Asw_bu_bars_prov
    Get
      Return Asw_bu_bars_prov
    End Get
  End Property

  Private ReadOnly Property IETADetailingProposalForInclindedBars_nsw_bu_total As Integer Implements IETADetailingProposalForInclindedBars.nsw_bu_total
    Get
      Return nsw_bu_total
    End Get
  End Property

  ''' <summary>
  ''' The interface declares Diameter as Double, so the Integer property is widened on return; a
  ''' diameter of 12 is read as 12.0.
  ''' </summary>
  Private ReadOnly Property IETADetailingProposalForInclindedBars_Diameter As Double Implements IETADetailingProposalForInclindedBars.Diameter
    Get
      Return Diameter
    End Get
  End Property

  Private ReadOnly Property IETADetailingProposalForInclindedBars_nsw_bu_X As Integer Implements IETADetailingProposalForInclindedBars.nsw_bu_X
    Get
      Return nsw_bu_X
    End Get
  End Property

  Private ReadOnly Property IETADetailingProposalForInclindedBars_nsw_bu_Y As Integer Implements IETADetailingProposalForInclindedBars.nsw_bu_Y
    Get
      Return nsw_bu_Y
    End Get
  End Property

  Private ReadOnly Property IETADetailingProposalForInclindedBars_min_D As Double Implements IETADetailingProposalForInclindedBars.min_D
    Get
      Return min_D
    End Get
  End Property
End Class
