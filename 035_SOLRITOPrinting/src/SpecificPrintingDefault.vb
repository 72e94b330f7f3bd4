' Concrete printing class that adds no members, relying entirely on SpecificPrintingBase.
Imports ASFrame.Printing.Table
Imports SOLRITO.Project
Imports SellaVia
Imports SellaVia.Common
Imports SellaVia.Data
Imports SellaVia.ViewGraphic

Public Class SpecificPrintingDefault
    Inherits SpecificPrintingBase

End Class
