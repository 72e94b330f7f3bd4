' Declares an AnchorAreasCut class with no members in the HDBS namespace.
Namespace HDBS
Public Class AnchorAreasCut

End Class
End Namespace
