' Temporary placeholder declarations, replaced by the real classes; deleted once empty.
Namespace DshDgvLib
Public Class DshDgv
End Class
End Namespace
