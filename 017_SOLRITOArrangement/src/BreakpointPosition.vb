' A studrail position defined by an insert point only. The public constructor passes no direction,
' while subclasses can supply both through the protected constructor.
Imports SOLRITO.Contracts
Imports SellaVia.Math

<Serializable()>
Public Class BreakpointPosition
  Inherits StudrailPosition
  Implements IBreakpointPosition

#Region "Constructor"
  Protected Sub New(ByVal insertPoint As Vector2D, ByVal direction As Vector2D)
    MyBase.New()

    Me.m_InsertPoint = insertPoint
    Me.m_Direction = direction
  End Sub

  ''' <summary>
  ''' Konstruktor
  ''' </summary>
  Public Sub New(ByVal insertPoint As Vector2D)
    Me.New(insertPoint, Nothing)
  End Sub

#End Region

End Class
