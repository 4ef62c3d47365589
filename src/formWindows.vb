' The information windows that formMain opens: each is the grid window formDgv of one kind.
Public Class formEC
    Inherits formDgv
    ''' <summary>
    ''' Each class here only passes its kind to formDgv's constructor. All behaviour comes from
    ''' formDgv, and the kind also picks the formMain button that is enabled again on close.
    ''' </summary>
    Public Sub New()
        MyBase.New(K_EC)
    End Sub
End Class
Public Class formSV
    Inherits formDgv
    Public Sub New()
        MyBase.New(K_SV)
    End Sub
End Class
Public Class formDV
    Inherits formDgv
    Public Sub New()
        MyBase.New(K_DV)
    End Sub
End Class
Public Class formV
    Inherits formDgv
    Public Sub New()
        MyBase.New(K_V)
    End Sub
End Class
''' <summary>
''' Kinds from K_TRACE on are drawn by formDgv's own grid, while the four above use class_dgv_v.
''' </summary>
Public Class formTRACE
    Inherits formDgv
    Public Sub New()
        MyBase.New(K_TRACE)
    End Sub
End Class
Public Class formLIMIT
    Inherits formDgv
    Public Sub New()
        MyBase.New(K_LIMIT)
    End Sub
End Class
Public Class formCE
    Inherits formDgv
    Public Sub New()
        MyBase.New(K_CE)
    End Sub
End Class
Public Class formRP
    Inherits formDgv
    Public Sub New()
        MyBase.New(K_RP)
    End Sub
End Class
Public Class formAL
    Inherits formDgv
    Public Sub New()
        MyBase.New(K_AL)
    End Sub
End Class
Public Class formPP
    Inherits formDgv
    Public Sub New()
        MyBase.New(K_PP)
    End Sub
End Class
Public Class formFPP
    Inherits formDgv
    Public Sub New()
        MyBase.New(K_FPP)
    End Sub
End Class
Public Class formRCP
    Inherits formDgv
    Public Sub New()
        MyBase.New(K_RCP)
    End Sub
End Class
''' <summary>
''' This kind shows a text box instead of a grid, and its send button sends S10F1 with the typed
''' text.
''' </summary>
Public Class formS10F1
    Inherits formDgv
    Public Sub New()
        MyBase.New(K_S10F1)
    End Sub
End Class
''' <summary>
''' Lists three fixed primary messages; sending one sends the selected message.
''' </summary>
Public Class formSendReq
    Inherits formDgv
    Public Sub New()
        MyBase.New(K_SENDREQ)
    End Sub
End Class
Public Class formCAR
    Inherits formDgv
    Public Sub New()
        MyBase.New(K_CAR)
    End Sub
End Class
Public Class formSUBST
    Inherits formDgv
    Public Sub New()
        MyBase.New(K_SUBST)
    End Sub
End Class
Public Class formCJ
    Inherits formDgv
    Public Sub New()
        MyBase.New(K_CJ)
    End Sub
End Class
Public Class formPRJ
    Inherits formDgv
    Public Sub New()
        MyBase.New(K_PRJ)
    End Sub
End Class
''' <summary>
''' Shows one row per spooled stream, and logging any row logs the whole spool.
''' </summary>
Public Class formSPOOL
    Inherits formDgv
    Public Sub New()
        MyBase.New(K_SPOOL)
    End Sub
End Class
