' Change-notifying read-only pair of X and Y doubles.
Imports System.ComponentModel

Public Interface IMomentOptionPair
    Inherits INotifyPropertyChanged

    ReadOnly Property X As Double
    ReadOnly Property Y As Double

End Interface
