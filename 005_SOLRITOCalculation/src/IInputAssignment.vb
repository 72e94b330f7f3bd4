Imports SOLRITO.Contracts
Imports SellaVia.Common


''' <summary>
''' The IInputAssignment Interface treats all Transfer Procedures.
''' </summary>
''' <remarks></remarks>
Friend Interface IInputAssignment
  Inherits IView, IRefresh

#Region "Methods"

  ''' <summary>
  ''' It takes no arguments, so implementers read the input from their own state.
  ''' </summary>
  Sub Assignment()

#End Region ' Methods

#Region "Properties"

  Property DesignCodeCalculation As SOLRITO.Calculation.Kernel.IDesignCodeCalculation

#End Region ' Properties
End Interface
