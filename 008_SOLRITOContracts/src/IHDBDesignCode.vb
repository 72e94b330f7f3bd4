Imports SellaVia.Common

''' <summary>
''' Adds only a writable Enabled flag to the shared IDesignCode contract.
''' </summary>
Public Interface IHDBDesignCode
    Inherits IDesignCode

    ''' <summary>
    ''' Indicates the enabled of current design code.
    ''' </summary>
    ''' <value>
    ''' Is <c>True</c> if current design code is enabled, else <c>False</c>.
    ''' </value>
    Property Enabled As Boolean

End Interface
