' Temporary placeholder declarations, replaced by the real classes; deleted once empty.
Namespace DshEngClass
Public Class DshAlarm
End Class
End Namespace
