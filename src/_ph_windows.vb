' Temporary placeholder declarations, replaced by the real classes; deleted once empty.
Public Class formEC
End Class
Public Class formSV
End Class
Public Class formDV
End Class
Public Class formV
End Class
Public Class formTRACE
End Class
Public Class formLIMIT
End Class
Public Class formCE
End Class
Public Class formRP
End Class
Public Class formAL
End Class
Public Class formPP
End Class
Public Class formFPP
End Class
Public Class formRCP
End Class
Public Class formS10F1
End Class
Public Class formSendReq
End Class
Public Class formCAR
End Class
Public Class formSUBST
End Class
Public Class formCJ
End Class
Public Class formPRJ
End Class
Public Class formSPOOL
End Class
Public Class formDgv
End Class
