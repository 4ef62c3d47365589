' Temporary placeholder declarations, replaced by the real classes; deleted once empty.
Public Class TS14F19_INFO
End Class
Public Class TGSV_PARA
End Class
