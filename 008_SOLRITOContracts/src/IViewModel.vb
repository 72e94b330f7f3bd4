''' <summary>A view model that a page takes as its DataContext.</summary>
Public Interface IViewModel
End Interface
