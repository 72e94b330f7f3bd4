Imports System.Reflection
Imports SellaVia.Data

''' <summary>
''' A material option of a design code that a slab carries.
''' </summary>
Public Interface IMaterialOption
    Inherits IDataXMLValues
End Interface

''' <summary>
''' Makes the material options of a design code: one of every class of this assembly whose
''' HDBMaterialOption attribute names the code, in the attribute's order.
''' </summary>
Public NotInheritable Class HDBMatreialOptionFactory

    Private Sub New()
    End Sub

    Public Shared Function FillList(designCode As String, geometryCase As Integer, [dynamic] As Boolean) As CloneList(Of IMaterialOption)
        Dim list As New CloneList(Of IMaterialOption)
        Dim found = From t In GetType(IMaterialOption).Assembly.GetTypes()
                    Where GetType(IMaterialOption).IsAssignableFrom(t) AndAlso Not t.IsAbstract
                    From a In t.GetCustomAttributes(Of HDBMaterialOptionAttribute)(False)
                    Where a.DesignCodes.Contains(designCode) AndAlso a.IsValid(geometryCase, [dynamic])
                    Order By a.Order
                    Select t
        For Each optionType As Type In found.Distinct()
            list.Add(DirectCast(Activator.CreateInstance(optionType), IMaterialOption))
        Next
        Return list
    End Function

End Class

''' <summary>
''' Names the text (a resource key) that stands for an enum member.
''' </summary>
<AttributeUsage(AttributeTargets.Field)>
Public Class DescriptionAttribute
    Inherits System.ComponentModel.DescriptionAttribute

    Public Sub New(key As String)
        MyBase.New(key)
    End Sub

End Class
