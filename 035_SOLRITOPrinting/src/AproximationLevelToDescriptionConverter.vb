' Formats an approximation level as "level - description" text for WPF bindings. The description
' comes from a map that is filled in the constructor with three resource strings under the keys
' "1", "2" and "3". Conversion works in one direction only.
Imports System.Collections.Specialized
Imports System.Globalization
Imports System.Windows.Data


Public Class AproximationLevelToDescriptionConverter
    Implements IValueConverter

    Private m_DescriptionMap As NameValueCollection

    Public Sub New()
        DescriptionMap = New NameValueCollection()
        DescriptionMap.Add("1", My.Resources.InputRessource.PreDimensioning)
        DescriptionMap.Add("2", My.Resources.InputRessource.StandardDimensioning)
        DescriptionMap.Add("3", My.Resources.InputRessource.PostDimensioning)
    End Sub

    Protected Property DescriptionMap As NameValueCollection
        Get
            Return m_DescriptionMap
        End Get
        Set(value As NameValueCollection)
            m_DescriptionMap = value
        End Set
    End Property

#Region "IValueConverter Members"

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' The lookup uses the value's string form, so the integer 2 finds key "2". A value with no
        ' entry, such as 4, gives Nothing from Get and the result is "4 - ". A Nothing value fails
        ' at ToString.
        Return String.Format("{0} - {1}", value, DescriptionMap.Get(value.ToString))
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return New NotImplementedException
    End Function

#End Region
End Class
