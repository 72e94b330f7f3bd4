' Marks a class as a material option for one or more design codes, passing an order value to
' ConditionAttribute.
Option Strict On
Option Explicit On
Option Infer Off

Imports SOLRITO.Contracts
Imports SellaVia.Common.Attributes

<AttributeUsage(AttributeTargets.Class, Inherited:=False, AllowMultiple:=True)>
Public Class HDBMaterialOptionAttribute
  Inherits ConditionAttribute

  Public Property DesignCodes As String()

  Public Sub New(order As Integer, designCode As String, ParamArray designCodes() As String)
    MyBase.New(order)
    ' Union drops duplicate codes and keeps the first-given code first.
    Me.DesignCodes = {designCode}.Union(designCodes).ToArray()
  End Sub

  Public Overrides Function IsValid(ParamArray parameters() As Object) As Boolean
    Return True
  End Function
End Class
