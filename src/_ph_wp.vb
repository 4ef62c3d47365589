' Temporary placeholder declarations, replaced by the real classes; deleted once empty.
Public Class DshWpInfo
End Class
Public Class WpLoad
End Class
Public Class WpProc
End Class
Public Class WpUnload
End Class
Public Class formMonitor
End Class
