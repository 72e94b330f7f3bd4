Imports SellaVia.Common
Imports System.ComponentModel

''' <summary>
''' Expands in a property grid. Its only operation is Show, with an untyped parameter.
''' </summary>
<TypeConverter(GetType(ExpandableObjectConverter))>
Public Interface IPARTcommunityExportService
    Inherits IService

#Region "Methods"

	''' <summary>
	''' Shows the export wizard for the active parts list.
	''' </summary>
	''' <param name="parameter">The parameter to send to export.</param>
	Sub Show(ByVal parameter As Object)

#End Region

End Interface
