' Database access contract. A disposable connection reads either SQL text or a prepared OLE DB
' command into a DataTable with the given name. The service adds a lookup of an article number by
' HDB type string.
Imports SellaVia.Common

Public Interface IDatabaseConnection
    Inherits IDisposable

    Function readDataTable(ByVal sql As String, ByVal tableName As String) As DataTable
    Function readDataTable(ByVal command As OleDb.OleDbCommand, ByVal tableName As String) As DataTable

End Interface

Public Interface IDatabaseService
    Inherits IService
    Inherits IDatabaseConnection

#Region "Methods"
	
	Function GetArticleNumber(ByVal hdbType As String) As String

#End Region
End Interface
